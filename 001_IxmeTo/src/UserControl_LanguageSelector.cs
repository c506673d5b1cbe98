/*
 * Shows the current language as a flag picture that fills the control. A click on the flag reveals
 * a hidden drop-down list at the same spot, and each item in it is drawn with its own flag and
 * name. Picking an item calls LanguageManager.ChangeLanguage. The manager's LanguageChanged event
 * then redraws the flag, and Dispose removes that subscription again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace IxmeTo;

public class UserControl_LanguageSelector : UserControl
{
	
	private IContainer components;

	private ComboBox _comboBox;

	private PictureBox _currentFlagPictureBox;

	public UserControl_LanguageSelector()
	{
		InitializeComponent();
		InitializeLanguageSelector();
	}

	/// <summary>
	/// The combo box sits at the same location as the flag and stays hidden until the flag is
	/// clicked.
	/// </summary>
	private void InitializeLanguageSelector()
	{
		_currentFlagPictureBox = new PictureBox();
		_currentFlagPictureBox.Size = new Size(50, 35);
		_currentFlagPictureBox.SizeMode = PictureBoxSizeMode.Zoom;
		_currentFlagPictureBox.Location = new Point(5, 5);
		_currentFlagPictureBox.Cursor = Cursors.Hand;
		_currentFlagPictureBox.Click += OnFlagClick;
		Controls.Add(_currentFlagPictureBox);
		
		_comboBox = new ComboBox();
		_comboBox.DropDownStyle = ComboBoxStyle.DropDownList;
		_comboBox.DrawMode = DrawMode.OwnerDrawFixed;
		_comboBox.ItemHeight = 40;
		_comboBox.Location = new Point(5, 5);
		_comboBox.Size = new Size(200, 40);
		_comboBox.Visible = false;
		_comboBox.DrawItem += OnDrawItem;
		_comboBox.SelectedIndexChanged += OnLanguageSelected;
		_comboBox.DropDownClosed += OnDropDownClosed;
		Controls.Add(_comboBox);
		
		// Setting SelectedIndex inside LoadLanguages raises SelectedIndexChanged.
		// OnLanguageSelected then calls ChangeLanguage with the code that is already active, which
		// fires LanguageChanged once for other subscribers. This control is not yet subscribed at
		// that point.
		LoadLanguages();
		UpdateCurrentFlag();
		
		LanguageManager.Instance.LanguageChanged += OnLanguageChanged;
	}

	private void LoadLanguages()
	{
		_comboBox.Items.Clear();
		List<LanguageData> availableLanguages = LanguageManager.Instance.GetAvailableLanguages();

		foreach (LanguageData lang in availableLanguages)
		{
			_comboBox.Items.Add(lang);
		}
		
		if (LanguageManager.Instance.CurrentLanguage != null)
		{
			for (int i = 0; i < _comboBox.Items.Count; i++)
			{
				if (((LanguageData)_comboBox.Items[i]).LanguageCode == LanguageManager.Instance.CurrentLanguage.LanguageCode)
				{
					_comboBox.SelectedIndex = i;
					break;
				}
			}
		}
	}

	private void UpdateCurrentFlag()
	{
		// The old image is disposed only once a new bitmap has decoded. A missing or invalid flag
		// leaves the previous image on show.
		string base64Flag = LanguageManager.Instance.GetCurrentFlag();
		if (!string.IsNullOrEmpty(base64Flag))
		{
			Bitmap bitmap = LanguageManager.Base64ToImage(base64Flag);
			if (bitmap != null)
			{
				_currentFlagPictureBox.Image?.Dispose();
				_currentFlagPictureBox.Image = bitmap;
			}
		}
	}

	private void OnFlagClick(object sender, EventArgs e)
	{
		_comboBox.Visible = true;
		_comboBox.DroppedDown = true;
		_comboBox.Focus();
	}

	/// <summary>
	/// Every draw decodes the flag from Base64 again, and the using disposes it afterwards. For
	/// example, a 40-pixel item gets a 50x30 flag at a 5-pixel inset, and the name starts at 65
	/// pixels.
	/// </summary>
	private void OnDrawItem(object sender, DrawItemEventArgs e)
	{
		if (e.Index >= 0)
		{
			e.DrawBackground();
			var language = (LanguageData)_comboBox.Items[e.Index];
			using Bitmap flag = LanguageManager.Base64ToImage(language.FlagBase64);

			// Base64ToImage returns null for an empty or invalid flag. That item then shows only
			// its name.
			if (flag != null)
			{
				Rectangle dstRect = new Rectangle(e.Bounds.Left + 5, e.Bounds.Top + 5, 50, 30);
				e.Graphics.DrawImage(flag, dstRect);
			}
			
			Rectangle textRect =
				new Rectangle(e.Bounds.Left + 65, e.Bounds.Top, e.Bounds.Width - 65, e.Bounds.Height);
			Brush textBrush = (e.State & DrawItemState.Selected) == DrawItemState.Selected
				? SystemBrushes.HighlightText
				: SystemBrushes.ControlText;
			e.Graphics.DrawString(language.LanguageName, e.Font, textBrush, textRect, StringFormat.GenericDefault);
			e.DrawFocusRectangle();
		}
	}

	/// <summary>
	/// This also runs when SelectedIndex is set in code, not only when the user picks an item.
	/// </summary>
	private void OnLanguageSelected(object sender, EventArgs e)
	{
		if (_comboBox.SelectedItem != null)
		{
			var langCode = ((LanguageData)_comboBox.SelectedItem).LanguageCode;
			LanguageManager.Instance.ChangeLanguage(langCode);
		}
	}

	/// <summary>
	/// Closing the list, whether or not a choice was made, hides it again so only the flag shows.
	/// </summary>
	private void OnDropDownClosed(object sender, EventArgs e)
	{
		_comboBox.Visible = false;
	}

	private void OnLanguageChanged(object sender, EventArgs e)
	{
		UpdateCurrentFlag();
	}

	/// <summary>
	/// The null check is needed because setting Size in InitializeComponent can resize the control
	/// before the picture box exists. With the default 60x45 size, the flag becomes 50x35.
	/// </summary>
	protected override void OnResize(EventArgs e)
	{
		base.OnResize(e);
		
		if (_currentFlagPictureBox != null)
		{
			_currentFlagPictureBox.Size = new Size(this.Width - 10, this.Height - 10);
		}
	}

	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		try
		{
			if (disposing)
			{
				// The singleton's event holds a reference to this control. Without this line, a
				// later language change would call UpdateCurrentFlag on a disposed control.
				LanguageManager.Instance.LanguageChanged -= OnLanguageChanged;
			}
			if (disposing && components != null)
			{
				components.Dispose();
			}
		}
		finally
		{
			base.Dispose(disposing);
		}
	}

	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		SuspendLayout();
		base.AutoScaleDimensions = new SizeF(8f, 16f);
		base.AutoScaleMode = AutoScaleMode.Font;
		Name = "UserControl_LanguageSelector";
		base.Size = new Size(60, 45);
		ResumeLayout(false);
	}
}
