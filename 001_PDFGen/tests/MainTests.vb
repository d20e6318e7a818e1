Imports System.IO
Imports Xunit

''' <summary>
''' Part 001's Main: the data file is removed after the run, and an error is shown, not thrown.
''' </summary>
Public Class MainTests
    <Fact>
    Public Sub DataFileIsRemovedAfterTheRun()
        Dim dataFile As String = Path.GetTempFileName()
        File.WriteAllText(dataFile, "{}")

        ' An unknown report type makes nothing and raises nothing.
        PDFGen.Module1.Main({"UnknownReport", dataFile})

        Assert.False(File.Exists(dataFile))
    End Sub

    <Fact>
    Public Sub NoArgumentsEndsAfterTheTraceIsShown()
        ' Answers the wait for Enter after the stack trace.
        Console.SetIn(New StringReader(vbLf))

        PDFGen.Module1.Main({})
    End Sub
End Class
