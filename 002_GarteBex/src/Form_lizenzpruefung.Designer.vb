<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_lizenzpruefung
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_lizenzpruefung))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ListBox_Lizenzen = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(9, 113)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(182, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Select License"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ListBox_Lizenzen
        '
        Me.ListBox_Lizenzen.FormattingEnabled = True
        Me.ListBox_Lizenzen.Location = New System.Drawing.Point(33, 12)
        Me.ListBox_Lizenzen.Name = "ListBox_Lizenzen"
        Me.ListBox_Lizenzen.Size = New System.Drawing.Size(129, 95)
        Me.ListBox_Lizenzen.TabIndex = 2
        '
        'Form_lizenzpruefung
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(200, 148)
        Me.Controls.Add(Me.ListBox_Lizenzen)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_lizenzpruefung"
        Me.Text = "Select License"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents ListBox_Lizenzen As ListBox
End Class
