' Renders the PDF page named on the command line to tmpPDF.png in the Tmp directory, then writes
' the document's page count to NumPDF.txt there; a failed render jumps past step one so the count
' is still written.
Option Strict Off
Module Module1

    Sub Main()

        '01Create PNG Image

        On Error GoTo SkipPng
        If Command() = Nothing Then
            Exit Sub
        Else
            ' The argument is packed as digit count, page number, path: "3120C:\a.pdf" gives 3
            ' digits, page 120, and the file from position 5.
            Dim PageDigits As Byte = Left(Command(), 1)
            Dim PageNu As Long = Mid(Command(), 2, PageDigits)
            Dim File As String = Mid(Command(), 2 + PageDigits)
            Dim TmpPath As String = Environ("Tmp")
            Dim Instance1 As New PdfToPng(File, PageNu, TmpPath + "\tmpPDF.png")
            Dim dataResult As String = Instance1.PDFtoImg.Result
        End If
SkipPng:
        '02Make Number File

        Dim PageDigits1 As Byte = Left(Command(), 1)
        Dim PageNu1 As Long = Mid(Command(), 2, PageDigits1)
        Dim File1 As String = Mid(Command(), 2 + PageDigits1)
        Dim TmpPath1 As String = Environ("Tmp")
        Dim Instance2 As New PdfToPng(File1, PageNu1, TmpPath1 + "\tmpPDF.png")
        Dim dataResult1 As String = Instance2.PageNumbers.Result

        ' Any failure opening or writing the text file ends Sub without output.
        On Error GoTo ErrTxt
        Dim FF As Integer
        FF = FreeFile() ' Get unused file number.
        ' Open file.
        FileOpen(FF, TmpPath1 + "\NumPDF.txt", OpenMode.Output)
        ' Write variable data to file.
        Print(FF, dataResult1)
        ' Close file.
        FileClose()

ErrTxt:
    End Sub

End Module
