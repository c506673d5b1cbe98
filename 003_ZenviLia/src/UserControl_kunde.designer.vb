<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserControl_kunde
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserControl_kunde))
        Me.Label_ID = New System.Windows.Forms.Label()
        Me.Label_kundennummer = New System.Windows.Forms.Label()
        Me.Label_Name = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button_delete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_ID
        '
        Me.Label_ID.AutoSize = True
        Me.Label_ID.Location = New System.Drawing.Point(3, 9)
        Me.Label_ID.Name = "Label_ID"
        Me.Label_ID.Size = New System.Drawing.Size(37, 13)
        Me.Label_ID.TabIndex = 0
        Me.Label_ID.Text = "12345"
        '
        'Label_kundennummer
        '
        Me.Label_kundennummer.AutoSize = True
        Me.Label_kundennummer.Location = New System.Drawing.Point(68, 9)
        Me.Label_kundennummer.Name = "Label_kundennummer"
        Me.Label_kundennummer.Size = New System.Drawing.Size(68, 13)
        Me.Label_kundennummer.TabIndex = 1
        Me.Label_kundennummer.Text = "K123456979"
        '
        'Label_Name
        '
        Me.Label_Name.AutoSize = True
        Me.Label_Name.Location = New System.Drawing.Point(157, 9)
        Me.Label_Name.Name = "Label_Name"
        Me.Label_Name.Size = New System.Drawing.Size(219, 13)
        Me.Label_Name.TabIndex = 2
        Me.Label_Name.Text = "Dravivex Test file GMBH und CO KG als AG"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(442, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "(123)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_delete
        '
        Me.Button_delete.BackgroundImage = CType(resources.GetObject("Button_delete.BackgroundImage"), System.Drawing.Image)
        Me.Button_delete.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Button_delete.Location = New System.Drawing.Point(406, -1)
        Me.Button_delete.Name = "Button_delete"
        Me.Button_delete.Size = New System.Drawing.Size(30, 32)
        Me.Button_delete.TabIndex = 4
        Me.Button_delete.UseVisualStyleBackColor = True
        '
        'UserControl_kunde
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button_delete)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label_Name)
        Me.Controls.Add(Me.Label_kundennummer)
        Me.Controls.Add(Me.Label_ID)
        Me.Name = "UserControl_kunde"
        Me.Size = New System.Drawing.Size(473, 32)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_ID As System.Windows.Forms.Label
    Friend WithEvents Label_kundennummer As System.Windows.Forms.Label
    Friend WithEvents Label_Name As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button_delete As System.Windows.Forms.Button

End Class
