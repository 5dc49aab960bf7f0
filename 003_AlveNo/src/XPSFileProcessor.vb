Imports System.IO
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Xps.Packaging
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' Writes a report's FlowDocument as XPS or PDF, paginated through DocumentPaginatorWrapper so
''' that header, footer and logo come along.
''' </summary>
Public Class XPSFileProcessor
    ''' <summary>
    ''' Render resolution of each page. WPF units are 1/96 inch, so an A4 page of 793.7 × 1122.5
    ''' units gives 1240 × 1754 pixels.
    ''' </summary>
    Private Const PDF_DPI As Double = 150

    Private Shared Function paginator(flowDocument As FlowDocument) As DocumentPaginator
        ' Both save methods paginate through here, so XPS and PDF output get the same pages.
        Return New DocumentPaginatorWrapper(CType(flowDocument, IDocumentPaginatorSource).DocumentPaginator)
    End Function

    Public Shared Sub SaveAsXps(flowDocument As FlowDocument, fileName As String)
        ' Deleting first makes the writer start from an empty package instead of one left behind
        ' under that name.
        If File.Exists(fileName) Then File.Delete(fileName)
        Using xps As New XpsDocument(fileName, FileAccess.ReadWrite)
            XpsDocument.CreateXpsDocumentWriter(xps).Write(paginator(flowDocument))
        End Using
    End Sub

    ''' <summary>
    ''' Renders every page to an image and hands them to PDFsharp, one PDF page each. Returns 0 on
    ''' success, 1 after showing the error.
    ''' </summary>
    Public Shared Function SaveAsPdf(flowDocument As FlowDocument, fileName As String) As Integer
        Try
            Dim pages = paginator(flowDocument)
            ' Paginates synchronously so that PageCount is final before the loop reads it.
            pages.ComputePageCount()
            Using pdf As New PdfDocument
                For i = 0 To pages.PageCount - 1
                    Dim page = pages.GetPage(i)
                    ' Pixel size = units × 150 / 96, rounded by CInt: 793.7 becomes 1240.2, which
                    ' rounds to 1240.
                    Dim bitmap As New RenderTargetBitmap(CInt(page.Size.Width * PDF_DPI / 96), CInt(page.Size.Height * PDF_DPI / 96), PDF_DPI, PDF_DPI, PixelFormats.Pbgra32)
                    bitmap.Render(page.Visual)
                    Dim encoder As New PngBitmapEncoder
                    encoder.Frames.Add(BitmapFrame.Create(bitmap))
                    Using png As New MemoryStream
                        encoder.Save(png)
                        ' encoder.Save leaves the stream at its end. Rewinding lets
                        ' XImage.FromStream read the PNG from its start.
                        png.Position = 0
                        Dim pdfPage = pdf.AddPage
                        ' PDF points are 1/72 inch: 793.7 units × 72 / 96 = 595.3 pt, so the page
                        ' keeps its physical size.
                        pdfPage.Width = XUnit.FromPoint(page.Size.Width * 72 / 96)
                        pdfPage.Height = XUnit.FromPoint(page.Size.Height * 72 / 96)
                        Using gfx = XGraphics.FromPdfPage(pdfPage), image = XImage.FromStream(png)
                            ' The bitmap is stretched over the whole page, so every PDF page is
                            ' one image with no selectable text.
                            gfx.DrawImage(image, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point)
                        End Using
                    End Using
                Next
                pdf.Save(fileName)
            End Using
            Return 0
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "PDF-Datei nicht erstellt")
            Return 1
        End Try
    End Function
End Class
