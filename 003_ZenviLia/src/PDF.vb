Imports System.IO
Imports iTextSharp.text.pdf

Public Class PDF

    ''' <summary>
    ''' Draws the text plus the current time on every page and returns the result as a new
    ''' MemoryStream, or Nothing if anything fails; the Using block disposes the input stream either
    ''' way.
    ''' </summary>
    Public Function InfoPDFErstellen(pdfdaten As Stream, ByRef stempeltext As String) As Stream
        Try
            Using mypdf = pdfdaten
                Dim ms As New MemoryStream()
                Dim pdfReader As New PdfReader(mypdf)
                Dim pdfstempler As New PdfStamper(pdfReader, ms)
                ' Keeps ms open when the stamper closes, so it can still be returned.
                pdfstempler.Writer.CloseStream = False

                Dim zählerReader As Integer = 0
                ' Pages are numbered from 1, so the counter is raised before use and covers 1
                ' through NumberOfPages.
                While zählerReader < pdfReader.NumberOfPages
                    zählerReader += 1

                    Dim PDFWidth As Single = pdfReader.GetPageSize(zählerReader).Width
                    Dim PDFHeight As Single = pdfReader.GetPageSize(zählerReader).Height
                    ' On a 595 by 842 point page the text starts near x 198.3, y 280.7.
                    Dim PDFNeuWidth As Single = PDFWidth / 3
                    Dim PDFNeuHeight As Single = PDFHeight / 3
                    Dim Text As iTextSharp.text.pdf.PdfContentByte

                    Text = pdfstempler.GetOverContent(zählerReader)
                    Dim baseFont As BaseFont = BaseFont.CreateFont

                    Text.SaveState()
                    Text.BeginText()
                    Text.SetFontAndSize(baseFont, 16.0F)
                    ' The stamp starts a third of the page in from the left and up from the bottom.
                    Text.SetTextMatrix(PDFNeuWidth, PDFNeuHeight)

                    Text.ShowText(stempeltext + Date.Now.ToString(" dd.MM.yyyy HH:mm:ss"))
                    Text.EndText()
                    Text.RestoreState()

                End While

                pdfstempler.Close()
                pdfReader.Close()
                ' Position is left at the end of the written PDF.
                Return ms
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
