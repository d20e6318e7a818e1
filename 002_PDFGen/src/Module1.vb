' Command-line entry point that turns one JSON job file into a generated report. Main reads the
' file named by the second argument, picks a routine by the first argument, and deletes the job
' file once that routine returns. Each routine deserializes the outer JSON and then deserializes
' each named section again, because every section value is itself a JSON string. The results go to
' a report class, and the path returned by GenerateReport is passed to ReportsUtil.ViewFile.
' Routines that need chart images split the file text on the module delimiter and decode the
' Base64 segments after the JSON into memory streams.
Imports System.IO
Imports System.Web.Script.Serialization
Imports PDFGen.AstroCalculations
Imports PDFGen.AstroReports

Public Module Module1

    ''' <summary>
    ''' Separates the JSON from the Base64 chart image segments in the job file text. Segment 0 is
    ''' always treated as JSON, and image segments are read only from later positions.
    ''' </summary>
    Dim delimiter As String = "ѬѬ"

    Public Sub Main(args As String())

        Try
            Console.BackgroundColor = ConsoleColor.White
            Console.Clear()
            Console.ForegroundColor = ConsoleColor.Blue
            Console.Title = "ASTRO REPORT"
            Console.Write("      Generating Report Please wait ... ")
            ' args(1) is the job file path. A missing argument throws here and lands in the Catch,
            ' so nothing is generated and nothing is deleted.
            Dim sJson As String = File.ReadAllText(args(1))
            ' An unmatched report name runs no routine but still falls through to the delete
            ' below.
            If args(0) = "OnePageReport" Then
                Call1pageReport(sJson)
            ElseIf args(0) = "DBAReport" Then
                callDBAReport(sJson)
            ElseIf args(0) = "PersonalityReport" Then
                CallpersonalityReport(sJson)
            ElseIf args(0) = "PredictionReport" Then
                CallPredictionReport(sJson)
            ElseIf args(0) = "CategoryReport" Then
                CallCategoryReport(sJson)
            ElseIf args(0) = "ClientReport" Then
                CallClientReport(sJson)
            ElseIf args(0) = "FullKPReport" Then
                CallKPfullpageReport(sJson)
            ElseIf args(0) = "FullVedicReport" Then
                CallVedicFullpageReport(sJson)
            ElseIf args(0) = "MatchMakingReport" Then
                CallMatchMakingReport(sJson)
            ElseIf args(0) = "AnnualHoroscope" Then
                Call1pageReport(sJson)
            ElseIf args(0) = "MuhurthaReport" Then
                callMuhurtham(sJson)
            End If
            ' Reached only when the chosen routine returns without throwing; on any exception the
            ' job file stays on disk.
            System.IO.File.Delete(args(1))

        Catch ex As Exception
            ' Every failure ends here as a message box showing the full exception text. That
            ' includes a bad argument, a missing section key, invalid Base64 or an error inside a
            ' report class.
            MsgBox(ex.ToString())
        End Try

    End Sub

    Private Sub callMuhurtham(sJsonobj As String)
        ' The outer object maps section names to strings, so each section is deserialized a second
        ' time below. Indexing these untyped results relies on late binding.
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)

        ' Each section string is parsed by its own serializer instance. A section name absent from
        ' the outer object throws on lookup.
        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim muhurthaInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("MuhurthaInfo"))

        ' UserInfo must deserialize to an array whose first element carries Eventname; an empty
        ' array throws here.
        Dim report As New MuhurtamReport(userInfo, muhurthaInfo, userInfo(0)("Eventname"))
        ' GenerateReport returns the path of the written file, which is then handed to
        ' ReportsUtil.ViewFile.
        Dim mhrtfilename As String = report.GenerateReport()
        ReportsUtil.ViewFile(mhrtfilename)
    End Sub

    ''' <summary>
    ''' Same two-stage parse as callMuhurtham with no image segments. The parsed ClientInfo section
    ''' goes to ClientReport as is.
    ''' </summary>
    Private Sub CallClientReport(sJsonobj As String)
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim clientInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("ClientInfo"))


        Dim report As New ClientReport(userInfo, clientInfo)
        Dim ClientReportPath As String = report.GenerateReport()
        ReportsUtil.ViewFile(ClientReportPath)
    End Sub

    ''' <summary>
    ''' Same two-stage parse as CallClientReport, using the CategoryInfo section instead.
    ''' </summary>
    Private Sub CallCategoryReport(sJsonobj As String)
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim categoryInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("CategoryInfo"))


        Dim report As New CategoryReport(userInfo, categoryInfo)
        Dim CategoryReportPath As String = report.GenerateReport()
        ReportsUtil.ViewFile(CategoryReportPath)
    End Sub

    Private Sub Call1pageReport(sJsonobj As String)
        ' Segment 0 is parsed as JSON and segment 2 is decoded as the single chart image. Segment
        ' 1 is never read, and a text with fewer than three segments throws here.
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim chartImage As MemoryStream
        chartImage = Base64StringToMemoryStream(strsplit(2))
        Dim sJson As String = strsplit(0)

        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim houseInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("HouseInfo"))
        Dim planetInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("PlanetInfo"))
        Dim antaraDBAInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("AntaraDBAInfo"))
        Dim rpInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("RPInfo"))


        Dim report As New OnePageReport(userInfo, houseInfo, planetInfo,
                                             antaraDBAInfo, rpInfo, chartImage)
        Dim OnepagefilenamePath As String = report.GenerateReport()
        ReportsUtil.ViewFile(OnepagefilenamePath)
    End Sub

    ''' <summary>
    ''' Splits on the delimiter but uses only segment 0, so any image data after the JSON is ignored
    ''' for this report.
    ''' </summary>
    Private Sub callDBAReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim sJson As String = strsplit(0)

        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim dasa = New JavaScriptSerializer().Deserialize(Of Object)(sections("Dasa"))
        Dim antara = New JavaScriptSerializer().Deserialize(Of Object)(sections("Antara"))
        Dim sukshma = New JavaScriptSerializer().Deserialize(Of Object)(sections("Sukshma"))

        Dim report As New DBAReport(userInfo, dasa, antara, sukshma)
        Dim DBAReportFilePath As String = report.GenerateReport()
        ReportsUtil.ViewFile(DBAReportFilePath)
    End Sub

    ''' <summary>
    ''' Reads the chart image from segment 2 like Call1pageReport, and needs only the UserInfo and
    ''' Personality sections.
    ''' </summary>
    Private Sub CallpersonalityReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim chartImage As MemoryStream
        chartImage = Base64StringToMemoryStream(strsplit(2))
        Dim sJson As String = strsplit(0)

        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim personality = New JavaScriptSerializer().Deserialize(Of Object)(sections("Personality"))

        Dim report As New PersonalityReport(userInfo, personality, chartImage)
        Dim PersonalityReportFilePath As String = report.GenerateReport()
        ReportsUtil.ViewFile(PersonalityReportFilePath)
    End Sub

    ''' <summary>
    ''' Takes the same five sections and the same image segment as Call1pageReport, plus the
    ''' Prediction section.
    ''' </summary>
    Private Sub CallPredictionReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim chartImage As MemoryStream
        chartImage = Base64StringToMemoryStream(strsplit(2))
        Dim sJson As String = strsplit(0)

        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim houseInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("HouseInfo"))
        Dim planetInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("PlanetInfo"))
        Dim antaraDBAInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("AntaraDBAInfo"))
        Dim rpInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("RPInfo"))
        Dim prediction = New JavaScriptSerializer().Deserialize(Of Object)(sections("Prediction"))

        Dim report As New PredictionReport(userInfo, houseInfo, planetInfo,
                                             antaraDBAInfo, rpInfo, prediction, chartImage)
        Dim PredictionReportFilePath As String = report.GenerateReport()
        ReportsUtil.ViewFile(PredictionReportFilePath)
    End Sub

    Private Sub CallKPfullpageReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim sJson As String = strsplit(0)
        ' Passes the whole split array to the helper, which drops segment 0 and any empty
        ' segments. Every other segment must therefore be valid Base64.
        Dim ChartImages As List(Of MemoryStream) = Base64StringToMemoryStreamList(strsplit)
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim houseInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("HouseInfo"))
        Dim planetInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("PlanetInfo"))
        ' antaraInfo and antara below are separate objects deserialized from the same Antara
        ' section, and the constructor receives both.
        Dim antaraInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("Antara"))
        Dim rpInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("RPInfo"))

        Dim prediction = New JavaScriptSerializer().Deserialize(Of Object)(sections("Prediction"))
        Dim personality = New JavaScriptSerializer().Deserialize(Of Object)(sections("Personality"))

        Dim dasa = New JavaScriptSerializer().Deserialize(Of Object)(sections("Dasa"))
        Dim antara = New JavaScriptSerializer().Deserialize(Of Object)(sections("Antara"))
        Dim sukshma = New JavaScriptSerializer().Deserialize(Of Object)(sections("Sukshma"))


        Dim KpReport As New FullKPReport(userInfo, houseInfo, planetInfo,
                                         antaraInfo, rpInfo, prediction,
                                         personality, dasa,
                                         antara, sukshma, ChartImages)
        Dim KpReportPath As String = KpReport.GenerateReport()
        ReportsUtil.ViewFile(KpReportPath)
    End Sub

    ''' <summary>
    ''' Same flow as CallKPfullpageReport, with the Saptaka and Astaka sections added before the
    ''' image list.
    ''' </summary>
    Private Sub CallVedicFullpageReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim sJson As String = strsplit(0)
        Dim ChartImages As List(Of MemoryStream) = Base64StringToMemoryStreamList(strsplit)
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim houseInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("HouseInfo"))
        Dim planetInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("PlanetInfo"))
        Dim antaraInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("Antara"))
        Dim rpInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("RPInfo"))

        Dim prediction = New JavaScriptSerializer().Deserialize(Of Object)(sections("Prediction"))
        Dim personality = New JavaScriptSerializer().Deserialize(Of Object)(sections("Personality"))

        Dim dasa = New JavaScriptSerializer().Deserialize(Of Object)(sections("Dasa"))
        Dim antara = New JavaScriptSerializer().Deserialize(Of Object)(sections("Antara"))
        Dim sukshma = New JavaScriptSerializer().Deserialize(Of Object)(sections("Sukshma"))
        Dim saptaka = New JavaScriptSerializer().Deserialize(Of Object)(sections("Saptaka"))
        Dim astaka = New JavaScriptSerializer().Deserialize(Of Object)(sections("Astaka"))

        Dim VedicReport As New FullVedicReport(userInfo, houseInfo, planetInfo,
                                               antaraInfo, rpInfo, prediction,
                                               personality, dasa,
                                               antara, sukshma, saptaka, astaka,
                                               ChartImages)
        Dim VedicReportPath As String = VedicReport.GenerateReport()
        ReportsUtil.ViewFile(VedicReportPath)
    End Sub

    Sub CallMatchMakingReport(sJsonobj As String)
        Dim strsplit As String() = sJsonobj.Split(delimiter)
        Dim sJson As String = strsplit(0)
        ' Images come from every non-empty segment after the JSON, in order, as in the full
        ' reports.
        Dim ChartImages As List(Of MemoryStream) = Base64StringToMemoryStreamList(strsplit)
        Dim sections = New JavaScriptSerializer().Deserialize(Of Object)(sJson)

        Dim userInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("UserInfo"))
        Dim prospectInfo = New JavaScriptSerializer().Deserialize(Of Object)(sections("ProspectInfo"))

        ' MatchNotes from the first UserInfo entry is joined with single spaces, so a list of
        ' notes reaches the report as one string.
        Dim report As New MatchMakingReport(userInfo, prospectInfo, String.Join(" ", userInfo(0)("MatchNotes")), ChartImages)
        Dim MatchReportPath As String = report.GenerateReport()
        ReportsUtil.ViewFile(MatchReportPath)
    End Sub

    ''' <summary>
    ''' Decodes the whole string at once. Invalid Base64 throws a FormatException, which reaches
    ''' Main's Catch. The returned stream wraps the decoded bytes and starts at position 0.
    ''' </summary>
    Public Function Base64StringToMemoryStream(base64String As String) As MemoryStream
        Dim bytes As Byte() = Convert.FromBase64String(base64String)
        Return New MemoryStream(bytes)
    End Function

    ''' <summary>
    ''' Converts each image segment of a split job text into a stream, keeping segment order.
    ''' </summary>
    Public Function Base64StringToMemoryStreamList(base64String As String()) As List(Of MemoryStream)
        Dim memoryStreamList As New List(Of MemoryStream)
        Dim i As Integer = 0
        For Each segment As String In base64String
            ' i only guards the first pass: it becomes 1 after segment 0 is skipped and is never
            ' reset, so later segments are skipped only when empty. Example: segments {json, "",
            ' A, "", B} give two streams, A then B.
            If i = 0 Or segment = "" Then
                i = i + 1
            Else
                memoryStreamList.Add(Base64StringToMemoryStream(segment))
            End If

        Next
        Return memoryStreamList
    End Function
End Module
