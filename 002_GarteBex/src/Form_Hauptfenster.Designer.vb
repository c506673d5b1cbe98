<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Hauptfenster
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Hauptfenster))
        Me.Panel_menue = New System.Windows.Forms.Panel()
        Me.Label_tree = New System.Windows.Forms.Label()
        Me.ProgressBar_tree = New System.Windows.Forms.ProgressBar()
        Me.PictureBox_Hilfe = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Impressum = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox_zurück = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Sprache = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Aktuallisieren = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Home = New System.Windows.Forms.PictureBox()
        Me.Panel_ebene = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel_ebene = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel_dokumente = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Timer_cacheupdate = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker_cacheupdate = New System.ComponentModel.BackgroundWorker()
        Me.Label_Admin = New System.Windows.Forms.TextBox()
        Me.Panel_menue.SuspendLayout()
        CType(Me.PictureBox_Hilfe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Impressum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_zurück, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Sprache, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Aktuallisieren, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Home, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_ebene.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel_menue
        '
        Me.Panel_menue.Controls.Add(Me.Label_Admin)
        Me.Panel_menue.Controls.Add(Me.Label_tree)
        Me.Panel_menue.Controls.Add(Me.ProgressBar_tree)
        Me.Panel_menue.Controls.Add(Me.PictureBox_Hilfe)
        Me.Panel_menue.Controls.Add(Me.PictureBox_Impressum)
        Me.Panel_menue.Controls.Add(Me.PictureBox2)
        Me.Panel_menue.Controls.Add(Me.PictureBox_zurück)
        Me.Panel_menue.Controls.Add(Me.PictureBox_Sprache)
        Me.Panel_menue.Controls.Add(Me.PictureBox_Aktuallisieren)
        Me.Panel_menue.Controls.Add(Me.PictureBox_Home)
        Me.Panel_menue.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_menue.Location = New System.Drawing.Point(0, 0)
        Me.Panel_menue.Name = "Panel_menue"
        Me.Panel_menue.Size = New System.Drawing.Size(1264, 63)
        Me.Panel_menue.TabIndex = 1
        '
        'Label_tree
        '
        Me.Label_tree.AutoSize = True
        Me.Label_tree.Location = New System.Drawing.Point(914, 35)
        Me.Label_tree.Name = "Label_tree"
        Me.Label_tree.Size = New System.Drawing.Size(39, 13)
        Me.Label_tree.TabIndex = 11
        Me.Label_tree.Text = "Label1"
        Me.Label_tree.Visible = False
        '
        'ProgressBar_tree
        '
        Me.ProgressBar_tree.Location = New System.Drawing.Point(911, 4)
        Me.ProgressBar_tree.Name = "ProgressBar_tree"
        Me.ProgressBar_tree.Size = New System.Drawing.Size(152, 23)
        Me.ProgressBar_tree.TabIndex = 10
        Me.ProgressBar_tree.Visible = False
        '
        'PictureBox_Hilfe
        '
        Me.PictureBox_Hilfe.Image = Global.GarteBex.My.Resources.Resources.help
        Me.PictureBox_Hilfe.Location = New System.Drawing.Point(362, 7)
        Me.PictureBox_Hilfe.Name = "PictureBox_Hilfe"
        Me.PictureBox_Hilfe.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_Hilfe.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Hilfe.TabIndex = 9
        Me.PictureBox_Hilfe.TabStop = False
        '
        'PictureBox_Impressum
        '
        Me.PictureBox_Impressum.Image = Global.GarteBex.My.Resources.Resources.GH_info
        Me.PictureBox_Impressum.Location = New System.Drawing.Point(292, 7)
        Me.PictureBox_Impressum.Name = "PictureBox_Impressum"
        Me.PictureBox_Impressum.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_Impressum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Impressum.TabIndex = 8
        Me.PictureBox_Impressum.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBox2.Image = Global.GarteBex.My.Resources.Resources.Dravivex_black_RGB_08_18
        Me.PictureBox2.Location = New System.Drawing.Point(1069, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(195, 63)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 5
        Me.PictureBox2.TabStop = False
        '
        'PictureBox_zurück
        '
        Me.PictureBox_zurück.Image = Global.GarteBex.My.Resources.Resources.GH_zurueck
        Me.PictureBox_zurück.Location = New System.Drawing.Point(82, 7)
        Me.PictureBox_zurück.Name = "PictureBox_zurück"
        Me.PictureBox_zurück.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_zurück.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_zurück.TabIndex = 4
        Me.PictureBox_zurück.TabStop = False
        '
        'PictureBox_Sprache
        '
        Me.PictureBox_Sprache.Image = Global.GarteBex.My.Resources.Resources.GH_deutsch
        Me.PictureBox_Sprache.Location = New System.Drawing.Point(222, 7)
        Me.PictureBox_Sprache.Name = "PictureBox_Sprache"
        Me.PictureBox_Sprache.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_Sprache.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Sprache.TabIndex = 3
        Me.PictureBox_Sprache.TabStop = False
        '
        'PictureBox_Aktuallisieren
        '
        Me.PictureBox_Aktuallisieren.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox_Aktuallisieren.Image = Global.GarteBex.My.Resources.Resources.GH_aktuallisieren
        Me.PictureBox_Aktuallisieren.Location = New System.Drawing.Point(152, 7)
        Me.PictureBox_Aktuallisieren.Name = "PictureBox_Aktuallisieren"
        Me.PictureBox_Aktuallisieren.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_Aktuallisieren.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Aktuallisieren.TabIndex = 2
        Me.PictureBox_Aktuallisieren.TabStop = False
        '
        'PictureBox_Home
        '
        Me.PictureBox_Home.Image = Global.GarteBex.My.Resources.Resources.GH_Home
        Me.PictureBox_Home.Location = New System.Drawing.Point(12, 7)
        Me.PictureBox_Home.Name = "PictureBox_Home"
        Me.PictureBox_Home.Size = New System.Drawing.Size(64, 50)
        Me.PictureBox_Home.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Home.TabIndex = 1
        Me.PictureBox_Home.TabStop = False
        '
        'Panel_ebene
        '
        Me.Panel_ebene.AutoScroll = True
        Me.Panel_ebene.Controls.Add(Me.FlowLayoutPanel_ebene)
        Me.Panel_ebene.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_ebene.Location = New System.Drawing.Point(0, 0)
        Me.Panel_ebene.Name = "Panel_ebene"
        Me.Panel_ebene.Size = New System.Drawing.Size(1059, 794)
        Me.Panel_ebene.TabIndex = 2
        '
        'FlowLayoutPanel_ebene
        '
        Me.FlowLayoutPanel_ebene.AutoScroll = True
        Me.FlowLayoutPanel_ebene.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel_ebene.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel_ebene.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.FlowLayoutPanel_ebene.Name = "FlowLayoutPanel_ebene"
        Me.FlowLayoutPanel_ebene.Padding = New System.Windows.Forms.Padding(25, 0, 0, 0)
        Me.FlowLayoutPanel_ebene.Size = New System.Drawing.Size(1059, 794)
        Me.FlowLayoutPanel_ebene.TabIndex = 0
        '
        'Panel_dokumente
        '
        Me.Panel_dokumente.AutoScroll = True
        Me.Panel_dokumente.BackColor = System.Drawing.SystemColors.Control
        Me.Panel_dokumente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_dokumente.Location = New System.Drawing.Point(0, 0)
        Me.Panel_dokumente.Name = "Panel_dokumente"
        Me.Panel_dokumente.Size = New System.Drawing.Size(201, 758)
        Me.Panel_dokumente.TabIndex = 3
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 63)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel_ebene)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1264, 794)
        Me.SplitContainer1.SplitterDistance = 1059
        Me.SplitContainer1.TabIndex = 7
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel_dokumente)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.PictureBox3)
        Me.SplitContainer2.Size = New System.Drawing.Size(201, 794)
        Me.SplitContainer2.SplitterDistance = 758
        Me.SplitContainer2.TabIndex = 4
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox3.Image = Global.GarteBex.My.Resources.Resources.Mission_Box_black_RGB_EN_08_18
        Me.PictureBox3.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(201, 32)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 7
        Me.PictureBox3.TabStop = False
        '
        'Timer_cacheupdate
        '
        Me.Timer_cacheupdate.Interval = 3000
        '
        'BackgroundWorker_cacheupdate
        '
        '
        'Label_Admin
        '
        Me.Label_Admin.Location = New System.Drawing.Point(433, 7)
        Me.Label_Admin.Multiline = True
        Me.Label_Admin.Name = "Label_Admin"
        Me.Label_Admin.Size = New System.Drawing.Size(475, 50)
        Me.Label_Admin.TabIndex = 12
        Me.Label_Admin.Visible = False
        '
        'Form_Hauptfenster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 857)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel_menue)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form_Hauptfenster"
        Me.Text = "Main"
        Me.Panel_menue.ResumeLayout(False)
        Me.Panel_menue.PerformLayout()
        CType(Me.PictureBox_Hilfe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Impressum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_zurück, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Sprache, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Aktuallisieren, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Home, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_ebene.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureBox_Aktuallisieren As PictureBox
    Friend WithEvents PictureBox_Home As PictureBox
    Public WithEvents Panel_menue As Panel
    Public WithEvents Panel_ebene As Panel
    Public WithEvents Panel_dokumente As Panel
    Friend WithEvents PictureBox_Sprache As PictureBox
    Friend WithEvents PictureBox_zurück As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox_Impressum As PictureBox
    Friend WithEvents PictureBox_Hilfe As PictureBox
    Friend WithEvents ProgressBar_tree As ProgressBar
    Friend WithEvents Label_tree As Label
    Friend WithEvents Timer_cacheupdate As Timer
    Friend WithEvents BackgroundWorker_cacheupdate As System.ComponentModel.BackgroundWorker
    Public WithEvents FlowLayoutPanel_ebene As FlowLayoutPanel
    Friend WithEvents Label_Admin As TextBox
End Class
