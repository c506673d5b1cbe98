<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Dokument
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
        Dim PageLayout2 As Gnostice.Core.Viewer.PageLayout = New Gnostice.Core.Viewer.PageLayout()
        Dim FormatterSettings2 As Gnostice.Documents.FormatterSettings = New Gnostice.Documents.FormatterSettings()
        Dim SpreadSheetFormatterSettings2 As Gnostice.Documents.Spreadsheet.SpreadSheetFormatterSettings = New Gnostice.Documents.Spreadsheet.SpreadSheetFormatterSettings()
        Dim PageSettings8 As Gnostice.Documents.PageSettings = New Gnostice.Documents.PageSettings()
        Dim Margins8 As Gnostice.Documents.Margins = New Gnostice.Documents.Margins()
        Dim SheetOptions2 As Gnostice.Documents.Spreadsheet.SheetOptions = New Gnostice.Documents.Spreadsheet.SheetOptions()
        Dim SheetOptions4 As Gnostice.Documents.Spreadsheet.SheetOptions = New Gnostice.Documents.Spreadsheet.SheetOptions()
        Dim TXTFormatterSettings2 As Gnostice.Documents.TXTFormatterSettings = New Gnostice.Documents.TXTFormatterSettings()
        Dim PageSettings7 As Gnostice.Documents.PageSettings = New Gnostice.Documents.PageSettings()
        Dim Margins7 As Gnostice.Documents.Margins = New Gnostice.Documents.Margins()
        Dim RenderingSettings2 As Gnostice.Core.Graphics.RenderingSettings = New Gnostice.Core.Graphics.RenderingSettings()
        Dim ImageRenderingSettings2 As Gnostice.Core.Graphics.ImageRenderingSettings = New Gnostice.Core.Graphics.ImageRenderingSettings()
        Dim ResolutionSettings2 As Gnostice.Core.Graphics.ResolutionSettings = New Gnostice.Core.Graphics.ResolutionSettings()
        Dim ShapeRenderingSettings2 As Gnostice.Core.Graphics.ShapeRenderingSettings = New Gnostice.Core.Graphics.ShapeRenderingSettings()
        Dim TextRenderingSettings2 As Gnostice.Core.Graphics.TextRenderingSettings = New Gnostice.Core.Graphics.TextRenderingSettings()
        Dim ViewerSettings4 As Gnostice.Core.Viewer.ViewerSettings = New Gnostice.Core.Viewer.ViewerSettings()
        Dim Zoom2 As Gnostice.Core.Viewer.Zoom = New Gnostice.Core.Viewer.Zoom()
        Dim PrinterPreferences1 As Gnostice.Documents.PrinterPreferences = New Gnostice.Documents.PrinterPreferences()
        Dim FormatterSettings3 As Gnostice.Documents.FormatterSettings = New Gnostice.Documents.FormatterSettings()
        Dim SpreadSheetFormatterSettings3 As Gnostice.Documents.Spreadsheet.SpreadSheetFormatterSettings = New Gnostice.Documents.Spreadsheet.SpreadSheetFormatterSettings()
        Dim PageSettings9 As Gnostice.Documents.PageSettings = New Gnostice.Documents.PageSettings()
        Dim Margins9 As Gnostice.Documents.Margins = New Gnostice.Documents.Margins()
        Dim SheetOptions6 As Gnostice.Documents.Spreadsheet.SheetOptions = New Gnostice.Documents.Spreadsheet.SheetOptions()
        Dim SheetOptions8 As Gnostice.Documents.Spreadsheet.SheetOptions = New Gnostice.Documents.Spreadsheet.SheetOptions()
        Dim TXTFormatterSettings3 As Gnostice.Documents.TXTFormatterSettings = New Gnostice.Documents.TXTFormatterSettings()
        Dim PageSettings10 As Gnostice.Documents.PageSettings = New Gnostice.Documents.PageSettings()
        Dim Margins10 As Gnostice.Documents.Margins = New Gnostice.Documents.Margins()
        Dim RenderingSettings3 As Gnostice.Core.Graphics.RenderingSettings = New Gnostice.Core.Graphics.RenderingSettings()
        Dim ImageRenderingSettings3 As Gnostice.Core.Graphics.ImageRenderingSettings = New Gnostice.Core.Graphics.ImageRenderingSettings()
        Dim ResolutionSettings3 As Gnostice.Core.Graphics.ResolutionSettings = New Gnostice.Core.Graphics.ResolutionSettings()
        Dim ShapeRenderingSettings3 As Gnostice.Core.Graphics.ShapeRenderingSettings = New Gnostice.Core.Graphics.ShapeRenderingSettings()
        Dim TextRenderingSettings3 As Gnostice.Core.Graphics.TextRenderingSettings = New Gnostice.Core.Graphics.TextRenderingSettings()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Dokument))
        Me.DocumentViewer1 = New Gnostice.Controls.WinForms.DocumentViewer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox_Drucken = New System.Windows.Forms.PictureBox()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.DocumentPrinter1 = New Gnostice.Printer.DocumentPrinter()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox_Drucken, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DocumentViewer1
        '
        Me.DocumentViewer1.AllowInteractivity = False
        Me.DocumentViewer1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.DocumentViewer1.BorderWidth = 0!
        Me.DocumentViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentViewer1.HScrollBar.Enabled = False
        Me.DocumentViewer1.HScrollBar.LargeChange = 40!
        Me.DocumentViewer1.HScrollBar.Maximum = 0!
        Me.DocumentViewer1.HScrollBar.Minimum = 0!
        Me.DocumentViewer1.HScrollBar.SmallChange = 20!
        Me.DocumentViewer1.HScrollBar.Value = 0!
        Me.DocumentViewer1.HScrollBar.Visibility = Gnostice.Core.Viewer.ScrollBarVisibility.Auto
        Me.DocumentViewer1.HScrollBar.Visible = False
        Me.DocumentViewer1.Location = New System.Drawing.Point(0, 73)
        Me.DocumentViewer1.MouseMode = Gnostice.Core.DOM.CursorPreferences.Selection
        Me.DocumentViewer1.Name = "DocumentViewer1"
        Me.DocumentViewer1.NavigationPane.BackColor = System.Drawing.SystemColors.Control
        Me.DocumentViewer1.NavigationPane.Visibility = Gnostice.Core.Viewer.Visibility.Collapsed
        Me.DocumentViewer1.NavigationPane.WidthPercentage = 20
        Me.DocumentViewer1.Orientation = Gnostice.Core.Viewer.ViewerOrientation.Vertical
        Me.DocumentViewer1.PageBreakWidth = 10!
        PageLayout2.Columns = 1
        PageLayout2.HorizontalSpacing = 5.0R
        PageLayout2.LayoutMode = Gnostice.Core.Viewer.PageLayoutMode.SinglePage
        PageLayout2.ScrollMode = Gnostice.Core.Viewer.ScrollMode.Vertical
        PageLayout2.ShowCoverPage = False
        PageLayout2.VerticalSpacing = 5.0R
        Me.DocumentViewer1.PageLayout = PageLayout2
        Me.DocumentViewer1.PageRotation = Gnostice.Core.Viewer.RotationAngle.Normal
        SpreadSheetFormatterSettings2.FormattingMode = Gnostice.Core.DOM.FormattingMode.WYSIWYG
        PageSettings8.Height = 11.6929!
        Margins8.Bottom = 1.0!
        Margins8.Footer = 0.0!
        Margins8.Header = 0.0!
        Margins8.Left = 1.0!
        Margins8.Right = 1.0!
        Margins8.Top = 1.0!
        PageSettings8.Margin = Margins8
        PageSettings8.Orientation = Gnostice.Core.Graphics.Orientation.Portrait
        PageSettings8.PageSize = Gnostice.Documents.PageSize.A4
        PageSettings8.Width = 8.2677!
        SpreadSheetFormatterSettings2.PageSettings = PageSettings8
        SheetOptions2.Print = False
        SheetOptions2.View = True
        SpreadSheetFormatterSettings2.ShowGridlines = SheetOptions2
        SheetOptions4.Print = False
        SheetOptions4.View = True
        SpreadSheetFormatterSettings2.ShowHeadings = SheetOptions4
        FormatterSettings2.SpreadSheet = SpreadSheetFormatterSettings2
        PageSettings7.Height = 11.6929!
        Margins7.Bottom = 1.0!
        Margins7.Footer = 0.0!
        Margins7.Header = 0.0!
        Margins7.Left = 1.0!
        Margins7.Right = 1.0!
        Margins7.Top = 1.0!
        PageSettings7.Margin = Margins7
        PageSettings7.Orientation = Gnostice.Core.Graphics.Orientation.Portrait
        PageSettings7.PageSize = Gnostice.Documents.PageSize.A4
        PageSettings7.Width = 8.2677!
        TXTFormatterSettings2.PageSettings = PageSettings7
        FormatterSettings2.TXT = TXTFormatterSettings2
        Me.DocumentViewer1.Preferences.FormatterSettings = FormatterSettings2
        Me.DocumentViewer1.Preferences.KeyNavigation = True
        ImageRenderingSettings2.InterpolationMode = Gnostice.Core.Graphics.InterpolationMode.High
        RenderingSettings2.Image = ImageRenderingSettings2
        ResolutionSettings2.DpiX = 96.0!
        ResolutionSettings2.DpiY = 96.0!
        ResolutionSettings2.ResolutionMode = Gnostice.Core.Graphics.ResolutionMode.Auto
        RenderingSettings2.Resolution = ResolutionSettings2
        ShapeRenderingSettings2.CompositingMode = Gnostice.Core.Graphics.CompositingMode.SourceOver
        ShapeRenderingSettings2.CompositingQuality = Gnostice.Core.Graphics.CompositingQuality.HighSpeed
        ShapeRenderingSettings2.PixelOffsetMode = Gnostice.Core.Graphics.PixelOffsetMode.Default
        ShapeRenderingSettings2.SmoothingMode = Gnostice.Core.Graphics.SmoothingMode.High
        RenderingSettings2.Shape = ShapeRenderingSettings2
        TextRenderingSettings2.TextContrast = 4
        TextRenderingSettings2.TextRenderingHint = Gnostice.Core.Graphics.TextRenderingHint.ClearType
        RenderingSettings2.Text = TextRenderingSettings2
        Me.DocumentViewer1.Preferences.RenderingSettings = RenderingSettings2
        Me.DocumentViewer1.Preferences.Units = Gnostice.Core.Graphics.MeasurementUnit.Inch
        ViewerSettings4.AllowInteractivity = False
        ViewerSettings4.LowestRenderingDPI = 0!
        ViewerSettings4.MouseMode = Gnostice.Core.DOM.CursorPreferences.Selection
        ViewerSettings4.Orientation = Gnostice.Core.Viewer.ViewerOrientation.Vertical
        ViewerSettings4.PageBreakWidth = 10!
        ViewerSettings4.PageLayout = PageLayout2
        ViewerSettings4.Rotation = Gnostice.Core.Viewer.RotationAngle.Normal
        Zoom2.InternalZoomMode = Gnostice.Core.Viewer.ZoomMode.FitToSize
        Zoom2.InternalZoomPercent = 100.0R
        Zoom2.ZoomMode = Gnostice.Core.Viewer.ZoomMode.FitToSize
        Zoom2.ZoomPercent = 100.0R
        ViewerSettings4.Zoom = Zoom2
        Me.DocumentViewer1.Preferences.ViewerSettings = ViewerSettings4
        Me.DocumentViewer1.Size = New System.Drawing.Size(1211, 822)
        Me.DocumentViewer1.TabIndex = 0
        Me.DocumentViewer1.VScrollBar.Enabled = False
        Me.DocumentViewer1.VScrollBar.LargeChange = 40!
        Me.DocumentViewer1.VScrollBar.Maximum = 0!
        Me.DocumentViewer1.VScrollBar.Minimum = 0!
        Me.DocumentViewer1.VScrollBar.SmallChange = 20!
        Me.DocumentViewer1.VScrollBar.Value = 0!
        Me.DocumentViewer1.VScrollBar.Visibility = Gnostice.Core.Viewer.ScrollBarVisibility.Auto
        Me.DocumentViewer1.VScrollBar.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox_Drucken)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1211, 73)
        Me.Panel1.TabIndex = 1
        '
        'PictureBox_Drucken
        '
        Me.PictureBox_Drucken.Image = My.Resources.Resources.print
        Me.PictureBox_Drucken.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox_Drucken.Name = "PictureBox_Drucken"
        Me.PictureBox_Drucken.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox_Drucken.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Drucken.TabIndex = 0
        Me.PictureBox_Drucken.TabStop = False
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'DocumentPrinter1
        '
        Me.DocumentPrinter1.AutoRotate = True
        Me.DocumentPrinter1.OffsetHardMargins = False
        Me.DocumentPrinter1.PagePositioning.Horizontal = Gnostice.Core.Printer.HPagePosition.MarginCenter
        Me.DocumentPrinter1.PagePositioning.Vertical = Gnostice.Core.Printer.VPagePosition.MarginMiddle
        Me.DocumentPrinter1.PageScaling = Gnostice.Core.Printer.PageScalingOptions.None
        Me.DocumentPrinter1.PageSelection.CurrentPageNumber = 1
        Me.DocumentPrinter1.PageSelection.CustomRange = ""
        Me.DocumentPrinter1.PageSelection.SelectionType = Gnostice.Core.Printer.PageSelectionType.All
        SpreadSheetFormatterSettings3.FormattingMode = Gnostice.Core.DOM.FormattingMode.WYSIWYG
        PageSettings9.Height = 11.6929!
        Margins9.Bottom = 1.0!
        Margins9.Footer = 0.0!
        Margins9.Header = 0.0!
        Margins9.Left = 1.0!
        Margins9.Right = 1.0!
        Margins9.Top = 1.0!
        PageSettings9.Margin = Margins9
        PageSettings9.Orientation = Gnostice.Core.Graphics.Orientation.Portrait
        PageSettings9.PageSize = Gnostice.Documents.PageSize.A4
        PageSettings9.Width = 8.2677!
        SpreadSheetFormatterSettings3.PageSettings = PageSettings9
        SheetOptions6.Print = False
        SheetOptions6.View = True
        SpreadSheetFormatterSettings3.ShowGridlines = SheetOptions6
        SheetOptions8.Print = False
        SheetOptions8.View = True
        SpreadSheetFormatterSettings3.ShowHeadings = SheetOptions8
        FormatterSettings3.SpreadSheet = SpreadSheetFormatterSettings3
        PageSettings10.Height = 11.6929!
        Margins10.Bottom = 1.0!
        Margins10.Footer = 0.0!
        Margins10.Header = 0.0!
        Margins10.Left = 1.0!
        Margins10.Right = 1.0!
        Margins10.Top = 1.0!
        PageSettings10.Margin = Margins10
        PageSettings10.Orientation = Gnostice.Core.Graphics.Orientation.Portrait
        PageSettings10.PageSize = Gnostice.Documents.PageSize.A4
        PageSettings10.Width = 8.2677!
        TXTFormatterSettings3.PageSettings = PageSettings10
        FormatterSettings3.TXT = TXTFormatterSettings3
        PrinterPreferences1.FormatterSettings = FormatterSettings3
        ImageRenderingSettings3.InterpolationMode = Gnostice.Core.Graphics.InterpolationMode.High
        RenderingSettings3.Image = ImageRenderingSettings3
        ResolutionSettings3.DpiX = 96.0!
        ResolutionSettings3.DpiY = 96.0!
        ResolutionSettings3.ResolutionMode = Gnostice.Core.Graphics.ResolutionMode.Auto
        RenderingSettings3.Resolution = ResolutionSettings3
        ShapeRenderingSettings3.CompositingMode = Gnostice.Core.Graphics.CompositingMode.SourceOver
        ShapeRenderingSettings3.CompositingQuality = Gnostice.Core.Graphics.CompositingQuality.HighSpeed
        ShapeRenderingSettings3.PixelOffsetMode = Gnostice.Core.Graphics.PixelOffsetMode.Default
        ShapeRenderingSettings3.SmoothingMode = Gnostice.Core.Graphics.SmoothingMode.High
        RenderingSettings3.Shape = ShapeRenderingSettings3
        TextRenderingSettings3.TextContrast = 4
        TextRenderingSettings3.TextRenderingHint = Gnostice.Core.Graphics.TextRenderingHint.ClearType
        RenderingSettings3.Text = TextRenderingSettings3
        PrinterPreferences1.RenderingSettings = RenderingSettings3
        PrinterPreferences1.Units = Gnostice.Core.Graphics.MeasurementUnit.Inch
        '
        'Form_Dokument
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1211, 895)
        Me.Controls.Add(Me.DocumentViewer1)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form_Dokument"
        Me.Text = "Documents"
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox_Drucken, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DocumentViewer1 As Gnostice.Controls.WinForms.DocumentViewer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox_Drucken As System.Windows.Forms.PictureBox
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents DocumentPrinter1 As Gnostice.Printer.DocumentPrinter
End Class
