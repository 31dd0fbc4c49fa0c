' Loads one source PDF through Windows.Data.Pdf: PDFtoImg renders the chosen page through WPF
' imaging into a PNG, and PageNumbers only reads the page count. Both reload the document into the
' shared pdfDoc field and return the count as text, or Nothing when loading fails.
Imports System.IO
Imports System.Windows.Media.Imaging
Imports Windows.Data.Pdf
Imports Windows.Storage
Imports Windows.Storage.Streams


Public Class PdfToPng
    Dim TotalPageNu As Integer
    Dim SrcFileName As String
    Dim PageNumber As Integer
    Dim DstFileName As String
    Dim pdfDoc As PdfDocument
    Dim _zoom As Double = 4.0

    Public Sub New(ByVal Filename As String, ByVal PageNu As Integer, ByVal filePath As String)
        SrcFileName = Filename
        PageNumber = PageNu
        DstFileName = filePath
    End Sub

    Public Async Function PDFtoImg() As Task(Of String)

        ' A missing or unreachable file faults the returned task here, outside the Try.
        Dim file As StorageFile = Await StorageFile.GetFileFromPathAsync(SrcFileName)
        Try
            pdfDoc = Await PdfDocument.LoadFromFileAsync(file)
        Catch
        End Try

        If pdfDoc IsNot Nothing Then

            ' PageNumber is 1-based, GetPage is 0-based.
            Using pdfPage As PdfPage = pdfDoc.GetPage(PageNumber - 1)
                Dim options As New PdfPageRenderOptions()
                ' Only the height is set, so a page 792 units tall renders 3168 pixels high, with
                ' the width following the page proportions.
                options.DestinationHeight = pdfPage.Size.Height * _zoom
                Dim bitmapImage As New BitmapImage()
                Using stream As New InMemoryRandomAccessStream()
                    Await pdfPage.RenderToStreamAsync(stream, options)
                    bitmapImage.BeginInit()
                    ' OnLoad decodes the whole image at EndInit, so the bitmap stays usable after
                    ' the memory stream is disposed below.
                    bitmapImage.CacheOption = BitmapCacheOption.OnLoad
                    bitmapImage.StreamSource = stream.AsStream()
                    bitmapImage.EndInit()
                End Using
                ' FileMode.Create overwrites an existing destination file.
                Using fileStream As New FileStream(DstFileName, FileMode.Create)
                    Dim fileEncoder As New PngBitmapEncoder()
                    fileEncoder.Frames.Add(BitmapFrame.Create(bitmapImage))
                    fileEncoder.Save(fileStream)
                End Using
            End Using

            Return pdfDoc.PageCount.ToString
        End If
    End Function

    Public Async Function PageNumbers() As Task(Of String)

        Dim file As StorageFile = Await StorageFile.GetFileFromPathAsync(SrcFileName)
        Try
            pdfDoc = Await PdfDocument.LoadFromFileAsync(file)
        Catch
        End Try

        If pdfDoc IsNot Nothing Then 'only if 'Try' completed
            Return pdfDoc.PageCount.ToString
        End If
    End Function


End Class
