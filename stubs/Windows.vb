' Stands in for Windows' own runtime classes (Windows.Storage, Windows.Data.Pdf, Windows.Storage.Streams)
' with the members that toIMG calls; the PDF work is handed on to Debian's poppler-utils.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Windows.Storage
    Public Class StorageFile
        Friend ReadOnly Path As String

        Private Sub New(path As String)
            Me.Path = path
        End Sub

        Public Shared Function GetFileFromPathAsync(path As String) As Task(Of StorageFile)
            If Not File.Exists(path) Then Throw New FileNotFoundException("File not found.", path)
            Return Task.FromResult(New StorageFile(path))
        End Function
    End Class
End Namespace

Namespace Windows.Storage.Streams
    Public Class InMemoryRandomAccessStream
        Implements IDisposable
        Friend ReadOnly Data As New MemoryStream()

        Public Function AsStream() As Stream
            Data.Position = 0
            Return Data
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Data.Dispose()
        End Sub
    End Class
End Namespace

Namespace Windows.Foundation
    Public Structure Size
        ''' <summary>
        ''' This stub keeps only Height, while Windows.Foundation.Size also carries Width.
        ''' </summary>
        Public Height As Double
    End Structure
End Namespace

Namespace Windows.Data.Pdf
    Public Class PdfDocument
        Private ReadOnly Path As String
        Public ReadOnly Property PageCount As UInteger

        Private Sub New(path As String, pageCount As UInteger)
            Me.Path = path
            Me.PageCount = pageCount
        End Sub

        Public Shared Function LoadFromFileAsync(file As Storage.StorageFile) As Task(Of PdfDocument)
            Return Task.Run(Function() New PdfDocument(file.Path, Poppler.Info(file.Path, "^Pages:\s+(\d+)")))
        End Function

        Public Function GetPage(index As UInteger) As PdfPage
            Dim number = index + 1UI
            Return New PdfPage(Path, number, Poppler.Info(Path, "^Page\s+\d+ size:\s+[\d.]+ x ([\d.]+)", "-f " & number & " -l " & number & " "))
        End Function
    End Class

    Public Class PdfPageRenderOptions
        Public Property DestinationHeight As UInteger
    End Class

    Public Class PdfPage
        Implements IDisposable
        Private ReadOnly Path As String
        Private ReadOnly Number As UInteger
        Public ReadOnly Size As Foundation.Size

        Friend Sub New(path As String, number As UInteger, height As Double)
            Me.Path = path
            Me.Number = number
            Size.Height = height
        End Sub

        Public Function RenderToStreamAsync(stream As Storage.Streams.InMemoryRandomAccessStream, options As PdfPageRenderOptions) As Task
            Return Task.Run(Sub() Poppler.Run("pdftoppm", "-png -singlefile -f " & Number & " -l " & Number & " -scale-to-x -1 -scale-to-y " & options.DestinationHeight & " """ & Path & """", stream.Data))
        End Function

        ''' <summary>
        ''' Disposing does nothing in this stub, whereas the Windows PdfPage releases the page when
        ''' disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Module Poppler
        ' Runs a poppler-utils program, copying what it prints to output; a failed run throws.
        Sub Run(program As String, arguments As String, output As Stream)
            Dim start As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using process = Diagnostics.Process.Start(start)
                process.StandardOutput.BaseStream.CopyTo(output)
                process.WaitForExit()
                If process.ExitCode <> 0 Then Throw New IOException(program & " failed on " & arguments)
            End Using
        End Sub

        ' Reads one number from what pdfinfo prints about the file.
        Function Info(path As String, pattern As String, Optional pages As String = "") As Double
            Dim output As New MemoryStream()
            Run("pdfinfo", pages & """" & path & """", output)
            Dim printed = Text.Encoding.UTF8.GetString(output.ToArray())
            Return Double.Parse(Regex.Match(printed, pattern, RegexOptions.Multiline).Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
