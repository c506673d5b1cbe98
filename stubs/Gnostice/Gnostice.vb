' Stand-in for the document viewer and printer that Form_Dokument uses (a renderer that
' is not rebuilt here). It holds only the types and members that Form_Dokument and its
' designer file name: the viewer is a plain control that keeps the loaded stream, the
' printer reads the stream it is asked to print from its start and keeps it. Its types lie
' in the root namespace Gnostice.
Imports System.IO
Imports System.Windows.Forms

Namespace Core.Viewer
    Public Enum ScrollBarVisibility
        Auto
    End Enum
    Public Enum Visibility
        Collapsed
    End Enum
    Public Enum ViewerOrientation
        Vertical
    End Enum
    Public Enum PageLayoutMode
        SinglePage
    End Enum
    Public Enum ScrollMode
        Vertical
    End Enum
    Public Enum RotationAngle
        Normal
    End Enum
    Public Enum ZoomMode
        FitToSize
    End Enum

    Public Class PageLayout
        Public Property Columns As Integer
        Public Property HorizontalSpacing As Double
        Public Property VerticalSpacing As Double
        Public Property LayoutMode As PageLayoutMode
        Public Property ScrollMode As ScrollMode
        Public Property ShowCoverPage As Boolean
    End Class

    Public Class Zoom
        Public Property InternalZoomMode As ZoomMode
        Public Property InternalZoomPercent As Double
        Public Property ZoomMode As ZoomMode
        Public Property ZoomPercent As Double
    End Class

    Public Class ViewerSettings
        Public Property AllowInteractivity As Boolean
        Public Property LowestRenderingDPI As Single
        Public Property MouseMode As DOM.CursorPreferences
        Public Property Orientation As ViewerOrientation
        Public Property PageBreakWidth As Single
        Public Property PageLayout As PageLayout
        Public Property Rotation As RotationAngle
        Public Property Zoom As Zoom
    End Class
End Namespace

Namespace Core.DOM
    Public Enum CursorPreferences
        Selection
    End Enum
    Public Enum FormattingMode
        WYSIWYG
    End Enum
End Namespace

Namespace Core.Graphics
    Public Enum Orientation
        Portrait
    End Enum
    Public Enum InterpolationMode
        High
    End Enum
    Public Enum ResolutionMode
        Auto
    End Enum
    Public Enum CompositingMode
        SourceOver
    End Enum
    Public Enum CompositingQuality
        HighSpeed
    End Enum
    Public Enum PixelOffsetMode
        [Default]
    End Enum
    Public Enum SmoothingMode
        High
    End Enum
    Public Enum TextRenderingHint
        ClearType
    End Enum
    Public Enum MeasurementUnit
        Inch
    End Enum

    Public Class ImageRenderingSettings
        Public Property InterpolationMode As InterpolationMode
    End Class
    Public Class ResolutionSettings
        Public Property DpiX As Single
        Public Property DpiY As Single
        Public Property ResolutionMode As ResolutionMode
    End Class
    Public Class ShapeRenderingSettings
        Public Property CompositingMode As CompositingMode
        Public Property CompositingQuality As CompositingQuality
        Public Property PixelOffsetMode As PixelOffsetMode
        Public Property SmoothingMode As SmoothingMode
    End Class
    Public Class TextRenderingSettings
        Public Property TextContrast As Integer
        Public Property TextRenderingHint As TextRenderingHint
    End Class
    Public Class RenderingSettings
        Public Property Image As ImageRenderingSettings
        Public Property Resolution As ResolutionSettings
        Public Property Shape As ShapeRenderingSettings
        Public Property Text As TextRenderingSettings
    End Class
End Namespace

Namespace Core.Printer
    Public Enum HPagePosition
        MarginCenter
    End Enum
    Public Enum VPagePosition
        MarginMiddle
    End Enum
    Public Enum PageScalingOptions
        None
        Custom
    End Enum
    Public Enum PageSelectionType
        All
    End Enum
End Namespace

Namespace Documents
    Public Enum PageSize
        A4
    End Enum

    Public Class Margins
        Public Property Bottom As Single
        Public Property Footer As Single
        Public Property Header As Single
        Public Property Left As Single
        Public Property Right As Single
        Public Property Top As Single
    End Class
    Public Class PageSettings
        Public Property Height As Single
        Public Property Width As Single
        Public Property Margin As Margins
        Public Property Orientation As Core.Graphics.Orientation
        Public Property PageSize As PageSize
    End Class
    Public Class TXTFormatterSettings
        Public Property PageSettings As PageSettings
    End Class
    Public Class FormatterSettings
        Public Property SpreadSheet As Spreadsheet.SpreadSheetFormatterSettings
        Public Property TXT As TXTFormatterSettings
    End Class
    Public Class PrinterPreferences
        Public Property FormatterSettings As FormatterSettings
        Public Property RenderingSettings As Core.Graphics.RenderingSettings
        Public Property Units As Core.Graphics.MeasurementUnit
    End Class
End Namespace

Namespace Documents.Spreadsheet
    Public Class SheetOptions
        Public Property Print As Boolean
        Public Property View As Boolean
    End Class
    Public Class SpreadSheetFormatterSettings
        Public Property FormattingMode As Core.DOM.FormattingMode
        Public Property PageSettings As Documents.PageSettings
        Public Property ShowGridlines As SheetOptions
        Public Property ShowHeadings As SheetOptions
    End Class
End Namespace

Namespace Controls.WinForms
    Public Class ScrollBarSettings
        Public Property Enabled As Boolean
        Public Property LargeChange As Single
        Public Property Maximum As Single
        Public Property Minimum As Single
        Public Property SmallChange As Single
        Public Property Value As Single
        Public Property Visibility As Core.Viewer.ScrollBarVisibility
        Public Property Visible As Boolean
    End Class
    Public Class NavigationPaneSettings
        Public Property BackColor As System.Drawing.Color
        Public Property Visibility As Core.Viewer.Visibility
        Public Property WidthPercentage As Integer
    End Class
    Public Class ViewerPreferences
        Public Property FormatterSettings As Documents.FormatterSettings
        Public Property KeyNavigation As Boolean
        Public Property RenderingSettings As Core.Graphics.RenderingSettings
        Public Property Units As Core.Graphics.MeasurementUnit
        Public Property ViewerSettings As Core.Viewer.ViewerSettings
    End Class

    Public Class DocumentViewer
        Inherits Control
        Public Property AllowInteractivity As Boolean
        Public Property BorderWidth As Single
        Public ReadOnly Property HScrollBar As New ScrollBarSettings
        Public ReadOnly Property VScrollBar As New ScrollBarSettings
        Public Property MouseMode As Core.DOM.CursorPreferences
        Public ReadOnly Property NavigationPane As New NavigationPaneSettings
        Public Property Orientation As Core.Viewer.ViewerOrientation
        Public Property PageBreakWidth As Single
        Public Property PageLayout As Core.Viewer.PageLayout
        Public Property PageRotation As Core.Viewer.RotationAngle
        Public ReadOnly Property Preferences As New ViewerPreferences
        ''' <summary>The stream last passed to LoadDocument.</summary>
        Public ReadOnly Property Document As Stream

        ''' <summary>
        ''' Only keeps the stream and ignores the password, and nothing is rendered or drawn. The
        ''' library's viewer instead opens the document, using the password for protected files, and
        ''' renders its pages into the control.
        ''' </summary>
        Public Sub LoadDocument(document As Stream, password As String)
            _Document = document
        End Sub
    End Class
End Namespace

Namespace Printer
    Public Class PagePositioningSettings
        Public Property Horizontal As Core.Printer.HPagePosition
        Public Property Vertical As Core.Printer.VPagePosition
    End Class
    Public Class PageSelectionSettings
        Public Property CurrentPageNumber As Integer
        Public Property CustomRange As String
        Public Property SelectionType As Core.Printer.PageSelectionType
    End Class

    Public Class DocumentPrinter
        Public Property AutoRotate As Boolean
        Public Property OffsetHardMargins As Boolean
        Public ReadOnly Property PagePositioning As New PagePositioningSettings
        Public Property PageScaling As Core.Printer.PageScalingOptions
        Public ReadOnly Property PageSelection As New PageSelectionSettings
        Public ReadOnly Property PrintDocument As New System.Drawing.Printing.PrintDocument
        ''' <summary>The stream last passed to Print.</summary>
        Public ReadOnly Property Document As Stream

        ''' <summary>
        ''' Sends nothing to a printer. It reads the stream to its end and keeps it, ignoring the
        ''' password, PrintDocument and every page setting. The library's printer instead lays out
        ''' the document's pages and prints them.
        ''' </summary>
        Public Sub Print(document As Stream, password As String)
            ' A missing or unreadable stream fails here, as it fails a printer.
            document.Position = 0
            document.CopyTo(Stream.Null)
            _Document = document
        End Sub
    End Class
End Namespace
