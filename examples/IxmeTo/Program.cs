// A form whose texts follow the language chosen with the flag (LanguageFiles beside the program).
using System;
using System.Drawing;
using System.Windows.Forms;
using IxmeTo;

/// <summary>
/// Form key "Beispiel" gives lookup keys such as "Beispiel.Title", "Beispiel.Gruss.Text" and
/// "Beispiel.Knopf.Text".
/// </summary>
static class Program
{
    [STAThread]
    static void Main()
    {
        var form = new Form { Text = "Beispiel", ClientSize = new Size(260, 120) };
        var auswahl = new UserControl_LanguageSelector { Location = new Point(10, 10) };
        var gruss = new Label { Name = "Gruss", Text = "Gruss", Location = new Point(80, 20), AutoSize = true };
        var knopf = new Button { Name = "Knopf", Text = "Knopf", Location = new Point(80, 70) };
        knopf.Click += (s, e) => form.Close();
        form.Controls.AddRange(new Control[] { auswahl, gruss, knopf });
        LanguageHelper.ApplyLanguageToForm(form, "Beispiel");
        // The texts are reapplied on every change. Since the current title serves as the default,
        // a key missing in the new language keeps the previous language's text.
        LanguageManager.Instance.LanguageChanged += (s, e) => LanguageHelper.ApplyLanguageToForm(form, "Beispiel");
        Application.Run(form);
    }
}
