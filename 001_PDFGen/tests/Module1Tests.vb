Imports System.IO
Imports Xunit

''' <summary>
''' What each part runs under Mono before a report class: the data file's image segments. Part
''' 002's test project compiles this file too, against its own Module1.
''' </summary>
Public Class Module1Tests
    Private ReadOnly firstImage As Byte() = {137, 80, 78, 71}
    Private ReadOnly secondImage As Byte() = {1, 2, 3}

    <Fact>
    Public Sub ImageSegmentsComeBackDecodedInFileOrder()
        ' Split the way Module1 splits a data file: on each character of its doubled delimiter.
        Dim segments As String() = ("{""UserInfo"":""[]""}ѬѬ" & Convert.ToBase64String(firstImage) & "ѬѬ" & Convert.ToBase64String(secondImage)).Split("ѬѬ")

        Dim images As List(Of MemoryStream) = PDFGen.Module1.Base64StringToMemoryStreamList(segments)

        Assert.Equal(2, images.Count)
        Assert.Equal(firstImage, images(0).ToArray())
        Assert.Equal(secondImage, images(1).ToArray())
    End Sub

    <Fact>
    Public Sub TextThatIsNotBase64IsAFormatError()
        Assert.Throws(Of FormatException)(Function() PDFGen.Module1.Base64StringToMemoryStream("not an image!"))
    End Sub
End Class
