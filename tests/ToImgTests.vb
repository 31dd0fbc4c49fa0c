Imports System.IO
Imports Xunit

Public Class ToImgTests
    ''' <summary>
    ''' Four levels up from the test output directory, which is the folder that holds both src and
    ''' tests.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..")
    Private Shared ReadOnly Exe As String = Path.Combine(Root, "src", "bin", "Debug", "net48", "toIMG.exe")

    ' Runs toIMG under Mono as its caller does, for page 1 of pdf, and returns what NumPDF.txt holds.
    Private Shared Function NumPdf(pdf As String) As String
        Dim tmp = Directory.CreateTempSubdirectory().FullName
        Dim start As New ProcessStartInfo("mono", {Exe, "11" & pdf})
        ' Each call gets a fresh temporary folder as Tmp, and NumPDF.txt is read back from it, so
        ' one run cannot see another's output.
        start.Environment("Tmp") = tmp
        ' MONO_IOMAP=all has Mono match Windows-style paths despite backslash and letter-case
        ' differences.
        start.Environment("MONO_IOMAP") = "all"
        Process.Start(start).WaitForExit()
        Return File.ReadAllText(Path.Combine(tmp, "NumPDF.txt"))
    End Function

    <Fact>
    Sub WritesThePageCount()
        Assert.Equal("3", NumPdf(Path.GetFullPath(Path.Combine(Root, "tests", "three-pages.pdf"))))
    End Sub

    <Fact>
    Sub LeavesTheCountEmptyForAFileThatIsNotAPdf()
        Dim notPdf = Path.GetTempFileName()
        File.WriteAllText(notPdf, "not a PDF")
        ' The file must still be written, even if empty, because ReadAllText throws if NumPDF.txt
        ' is absent.
        Assert.Equal("", NumPdf(notPdf))
    End Sub

    <Fact>
    Sub EndsCleanlyWithNoArgument()
        Dim run = Process.Start("mono", {Exe})
        run.WaitForExit()
        Assert.Equal(0, run.ExitCode)
    End Sub
End Class
