' Shows a document held in a stream and prints it to a printer chosen in a print dialog; viewing
' and printing both read the same stream, which the caller must set before the form loads.
Imports System.IO

Public Class Form_Dokument

    Friend Property Dokumenteninhalt As IO.Stream

    Private Sub Form_Dokument_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DocumentViewer1.LoadDocument(Dokumenteninhalt, "")

    End Sub

    Private Sub PictureBox_Drucken_Click(sender As Object, e As EventArgs) Handles PictureBox_Drucken.Click
        Try
            ' Any result other than OK, including a cancelled dialog, leaves without printing.
            If PrintDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            DocumentPrinter1.PageScaling = Gnostice.Core.Printer.PageScalingOptions.Custom
            ' Hands the printer the settings chosen in the dialog, so the print goes to that
            ' printer.
            DocumentPrinter1.PrintDocument.PrinterSettings = PrintDialog1.PrinterSettings
            DocumentPrinter1.AutoRotate = True
            DocumentPrinter1.Print(Dokumenteninhalt, "")
        Catch ex As Exception
            ' A failed print is reported, so nobody takes the document for printed.
            MsgBox(String.Format(IxmeTo.LanguageManager.Instance.GetText("Form_Dokument.Message.PrintError", "Fehler beim Drucken:{0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Critical, IxmeTo.LanguageManager.Instance.GetText("Common.Error", "Fehler"))
        End Try
    End Sub

End Class
