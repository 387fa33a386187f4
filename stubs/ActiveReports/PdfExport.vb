' Stand-in PDF export of the report engine: each page's drawing (Page.Draw, as on screen and
' printer) is rendered to an image and placed on a PDF page by PDFsharp.
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace DataDynamics.ActiveReports.Export.Pdf

    Public Class PdfExport
        Public Sub Export(ByVal document As DataDynamics.ActiveReports.Document, ByVal filePath As String)
            Using pdf As New PdfDocument
                For Each pg As DataDynamics.ActiveReports.Page In document.Pages
                    Dim pp As PdfPage = pdf.AddPage()
                    pp.Width = XUnit.FromMillimeter(pg.Width) : pp.Height = XUnit.FromMillimeter(pg.Height)
                    Using bmp As System.Drawing.Bitmap = pg.ToBitmap(200), ms As New MemoryStream
                        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                        ms.Position = 0
                        Using g As XGraphics = XGraphics.FromPdfPage(pp), img As XImage = XImage.FromStream(ms)
                            g.DrawImage(img, 0, 0, pp.Width.Point, pp.Height.Point)
                        End Using
                    End Using
                Next
                pdf.Save(filePath)
            End Using
        End Sub
    End Class

End Namespace
