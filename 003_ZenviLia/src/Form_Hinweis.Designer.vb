<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Hinweis
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.PictureBox_deutsch = New System.Windows.Forms.PictureBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button_akzeptieren = New System.Windows.Forms.Button()
        Me.PictureBox_englisch = New System.Windows.Forms.PictureBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox_deutsch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_englisch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(13, 12)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(885, 368)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        '
        'PictureBox_deutsch
        '
        Me.PictureBox_deutsch.Image = My.Resources.Resources.GH_deutsch
        Me.PictureBox_deutsch.Location = New System.Drawing.Point(13, 388)
        Me.PictureBox_deutsch.Name = "PictureBox_deutsch"
        Me.PictureBox_deutsch.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_deutsch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_deutsch.TabIndex = 4
        Me.PictureBox_deutsch.TabStop = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(145, 386)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(47, 17)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "zeile"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button_akzeptieren
        '
        Me.Button_akzeptieren.Enabled = False
        Me.Button_akzeptieren.Location = New System.Drawing.Point(706, 386)
        Me.Button_akzeptieren.Name = "Button_akzeptieren"
        Me.Button_akzeptieren.Size = New System.Drawing.Size(192, 54)
        Me.Button_akzeptieren.TabIndex = 6
        Me.Button_akzeptieren.Text = "Ich habe den Hinweis gelesen und Akzeptiere diese"
        Me.Button_akzeptieren.UseVisualStyleBackColor = True
        '
        'PictureBox_englisch
        '
        Me.PictureBox_englisch.Image = My.Resources.Resources.GH_englisch
        Me.PictureBox_englisch.Location = New System.Drawing.Point(78, 388)
        Me.PictureBox_englisch.Name = "PictureBox_englisch"
        Me.PictureBox_englisch.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_englisch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_englisch.TabIndex = 7
        Me.PictureBox_englisch.TabStop = False
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(145, 410)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(49, 30)
        Me.CheckBox2.TabIndex = 8
        Me.CheckBox2.Text = "Zeile" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Zeile"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Form_Hinweis
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(910, 450)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.PictureBox_englisch)
        Me.Controls.Add(Me.Button_akzeptieren)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.PictureBox_deutsch)
        Me.Controls.Add(Me.RichTextBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Hinweis"
        Me.ShowIcon = False
        CType(Me.PictureBox_deutsch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_englisch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents PictureBox_deutsch As PictureBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents PictureBox_englisch As PictureBox
    Friend WithEvents CheckBox2 As CheckBox
    Public WithEvents Button_akzeptieren As Button
End Class
