' Command-line entry point that turns a data file into a report: the first argument names the
' report type and the remaining arguments form the data file path. Main reads the file and
' dispatches on the report name to a routine, with AnnualHoroscope sharing the one-page routine.
' Each routine deserializes the JSON sections it needs, builds the matching AstroReports object
' and passes the result of GenerateReport to ReportsUtil.ViewFile. Some payloads are pure JSON;
' others are JSON followed by base64 images separated by the module delimiter, which the two
' Base64 helpers turn into MemoryStreams.
Imports System.Web.Script.Serialization
Imports System.IO

Public Module Module1
    ''' <summary>
    ''' Separator between the JSON section and the base64 image sections of a payload; every routine
    ''' that splits its payload uses this field, so changing it changes the expected format for all
    ''' of them.
    ''' </summary>
    Dim delimiter As String = "ѬѬ"
    Sub Main(args As String())
        ' Starts empty so that, if anything fails before the path is known, File.Exists in the
        ' Finally block returns False and nothing is deleted.
        Dim dataFile As String = ""
        Try
            ' Clear runs after the background colour is set, so the whole window is painted white
            ' rather than only the text written afterwards.
            Console.BackgroundColor = ConsoleColor.White
            Console.Clear()
            Console.ForegroundColor = ConsoleColor.Blue
            Console.Title = "ASTRO REPORT"
            Console.Write("      Generating Report Please wait ... ")
            Dim lstArgs = args.ToList()
            ' Drops the report name so only the path parts remain; with no arguments at all this
            ' throws, and control goes straight to the Catch block.
            lstArgs.RemoveAt(0)
            ' Rejoins the remaining arguments with single spaces, so a path containing spaces that
            ' arrived split into several arguments is rebuilt, e.g. "OnePageReport C:\My
            ' Data\x.json" gives "C:\My Data\x.json".
            dataFile = String.Join(" ", lstArgs.ToArray()).Trim
            Dim sJsonobj As String = IO.File.ReadAllText(dataFile)

            ' Names are matched exactly and case-sensitively; an unknown name matches no branch,
            ' so no report is made but the data file is still deleted.
            If args(0) = "OnePageReport" Then
                Call1pageReport(sJsonobj)
            ElseIf args(0) = "DBAReport" Then
                callDBAReport(sJsonobj)
            ElseIf args(0) = "PersonalityReport" Then
                CallpersonalityReport(sJsonobj)
            ElseIf args(0) = "PredictionReport" Then
                CallPredictionReport(sJsonobj)
            ElseIf args(0) = "CategoryReport" Then
                CallCategoryReport(sJsonobj)
            ElseIf args(0) = "ClientReport" Then
                CallClientReport(sJsonobj)
            ElseIf args(0) = "FullKPReport" Then
                CallKPfullpageReport(sJsonobj)
            ElseIf args(0) = "FullVedicReport" Then
                CallVedicFullpageReport(sJsonobj)
            ElseIf args(0) = "MatchMakingReport" Then
                CallMatchMakingReport(sJsonobj)
            ElseIf args(0) = "AnnualHoroscope" Then
                ' AnnualHoroscope uses the same one-page routine, so its payload must have the
                ' one-page layout, with a chart at element 2.
                Call1pageReport(sJsonobj)
            ElseIf args(0) = "MuhurthaReport" Then
                callMuhurtham(sJsonobj)
            End If

        Catch ex As Exception
            ' Writing the stack trace and then waiting for Enter keeps the console open so the
            ' failure can be read before the process exits.
            Console.Write(ex.StackTrace)
            Console.ReadLine()
        Finally
            ' The data file is used once: it is removed whether or not the report was made.
            If File.Exists(dataFile) Then File.Delete(dataFile)
        End Try

    End Sub


    Private Sub callMuhurtham(ByVal sJsonobj As String)
        ' The top-level JSON maps section names to strings that are themselves JSON, so each
        ' section is deserialized a second time; JavaScriptSerializer gives dictionaries for
        ' objects and arrays for lists.
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim muhurthainfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("MuhurthaInfo"))
        ' UserInfo must be a list whose first entry holds Eventname, which is passed to the report
        ' separately from the rest of the user data.
        Dim muhurtharpt = New AstroReports.MuhurtamReport(dUserInfo, muhurthainfo, dUserInfo(0)("Eventname"))
        ReportsUtil.ViewFile(muhurtharpt.GenerateReport())
    End Sub

    ''' <summary>
    ''' The whole file is JSON here, with no delimiter and no images, so the content is deserialized
    ''' without splitting.
    ''' </summary>
    Private Sub CallClientReport(ByVal sJsonobj As String)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim ClientInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("ClientInfo"))
        Dim clientrpt = New AstroReports.ClientReport(dUserInfo, ClientInfo)
        ReportsUtil.ViewFile(clientrpt.GenerateReport())
    End Sub
    ''' <summary>
    ''' Like the client report, this reads the whole file as JSON and carries no chart.
    ''' </summary>
    Private Sub CallCategoryReport(ByVal sJsonobj As String)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(sJsonobj)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim categorydata = New JavaScriptSerializer().Deserialize(Of Object)(dobj("CategoryInfo"))
        Dim categoryreport = New AstroReports.CategoryReport(dUserInfo, categorydata)
        ReportsUtil.ViewFile(categoryreport.GenerateReport())
    End Sub

    Private Sub Call1pageReport(ByVal sJsonobj As String)
        ' Element 0 is the JSON and element 2 is the chart image; element 1 is not read, and a
        ' payload with fewer than three parts throws IndexOutOfRange here.
        Dim arrayresponse = sJsonobj.Split(delimiter)
        ' A string that is not valid base64 throws FormatException, which ends in Main's Catch
        ' block.
        Dim chartStream As MemoryStream = Base64StringToMemoryStream(arrayresponse(2))
        Dim jsonstring = arrayresponse(0)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dHouseInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("HouseInfo"))
        Dim dPlanetInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("PlanetInfo"))
        Dim dAntaraDBAInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("AntaraDBAInfo"))
        Dim drpInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("RPInfo"))

        Dim glance As New AstroReports.OnePageReport(dUserInfo, dHouseInfo, dPlanetInfo, dAntaraDBAInfo, drpInfo, chartStream)
        ReportsUtil.ViewFile(glance.GenerateReport())
    End Sub

    Private Sub callDBAReport(ByVal sJsonobj As String)
        ' Only element 0 is used, so any image parts after the delimiter are ignored for this
        ' report.
        Dim arrayresponse = sJsonobj.Split(delimiter)
        Dim jsonstring = arrayresponse(0)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dbainfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Dasa"))
        Dim antarainfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Antara"))
        Dim sukshmainfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Sukshma"))
        Dim dbarpt = New AstroReports.DBAReport(dUserInfo, dbainfo, antarainfo, sukshmainfo)
        ReportsUtil.ViewFile(dbarpt.GenerateReport())
    End Sub
    Private Sub CallpersonalityReport(ByVal sJsonobj As String)
        Dim arrayresponse = sJsonobj.Split(delimiter)
        ' Reads the chart from the same position as the one-page report, so both need the same
        ' payload layout.
        Dim chartStream As MemoryStream = Base64StringToMemoryStream(arrayresponse(2))
        Dim jsonstring = arrayresponse(0)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dPersonalityInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Personality"))
        Dim personalityrpt = New AstroReports.PersonalityReport(dUserInfo, dPersonalityInfo, chartStream)
        ReportsUtil.ViewFile(personalityrpt.GenerateReport())
    End Sub

    Private Sub CallPredictionReport(ByVal sJsonobj As String)
        Dim arrayresponse = sJsonobj.Split(delimiter)
        Dim chartStream As MemoryStream = Base64StringToMemoryStream(arrayresponse(2))
        Dim jsonstring = arrayresponse(0)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dHouseInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("HouseInfo"))
        Dim dPlanetInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("PlanetInfo"))
        Dim dAntaraDBAInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("AntaraDBAInfo"))
        Dim drpInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("RPInfo"))
        Dim dpredInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Prediction"))
        ' Takes the one-page sections plus Prediction and the chart, in the order the constructor
        ' expects them.
        Dim predrpt = New AstroReports.PredictionReport(dUserInfo, dHouseInfo, dPlanetInfo, dAntaraDBAInfo, drpInfo, dpredInfo, chartStream)
        ReportsUtil.ViewFile(predrpt.GenerateReport())
    End Sub

    Private Sub CallKPfullpageReport(ByVal sJsonobj As String)
        Dim arrayresponse = sJsonobj.Split(delimiter)
        Dim jsonstring = arrayresponse(0)
        ' Gets every image after the JSON part, in payload order, so the report receives them in
        ' the order the sender wrote them.
        Dim lstMemorystream = Base64StringToMemoryStreamList(arrayresponse)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dHouseInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("HouseInfo"))
        Dim dPlanetInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("PlanetInfo"))
        Dim dantara = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Antara"))
        Dim drpInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("RPInfo"))
        Dim dpredInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Prediction"))
        Dim dPersonalityInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Personality"))
        Dim ddasa = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Dasa"))
        ' Antara is deserialized a second time into dantra, and the constructor receives both
        ' copies, in the positions of dantara and dantra.
        Dim dantra = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Antara"))
        Dim dsukshma = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Sukshma"))
        Dim kpReport = New AstroReports.FullKPReport(dUserInfo, dHouseInfo, dPlanetInfo, dantara, drpInfo, dpredInfo, dPersonalityInfo, ddasa, dantra, dsukshma, lstMemorystream)
        ReportsUtil.ViewFile(kpReport.GenerateReport())
    End Sub

    Private Sub CallVedicFullpageReport(ByVal sJsonobj As String)
        Dim arrayresponse = sJsonobj.Split(delimiter)
        Dim jsonstring = arrayresponse(0)
        ' Collects all images as in the KP report, and adds Saptaka and Astaka sections to the
        ' same set of sections.
        Dim lstMemorystream = Base64StringToMemoryStreamList(arrayresponse)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)

        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dHouseInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("HouseInfo"))
        Dim dPlanetInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("PlanetInfo"))
        Dim dantara = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Antara"))
        Dim drpInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("RPInfo"))
        Dim dpredInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Prediction"))
        Dim dPersonalityInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Personality"))
        Dim ddasa = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Dasa"))
        Dim dantra = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Antara"))
        Dim dsukshma = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Sukshma"))
        Dim psaptaka = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Saptaka"))
        Dim pastaka = New JavaScriptSerializer().Deserialize(Of Object)(dobj("Astaka"))
        Dim vedicReport = New AstroReports.FullVedicReport(dUserInfo, dHouseInfo, dPlanetInfo, dantara, drpInfo, dpredInfo, dPersonalityInfo, ddasa, dantra, dsukshma, psaptaka, pastaka, lstMemorystream)
        ReportsUtil.ViewFile(vedicReport.GenerateReport())
    End Sub

    Sub CallMatchMakingReport(ByVal sJsonobj As String)
        Dim arrayresponse = sJsonobj.Split(delimiter)
        Dim jsonstring = arrayresponse(0)
        Dim lstMemorystream = Base64StringToMemoryStreamList(arrayresponse)
        Dim dobj = New JavaScriptSerializer().Deserialize(Of Object)(jsonstring)
        Dim dUserInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("UserInfo"))
        Dim dProspectInfo = New JavaScriptSerializer().Deserialize(Of Object)(dobj("ProspectInfo"))
        ' MatchNotes from the first UserInfo entry is joined with spaces into one string before
        ' being passed to the report.
        Dim matchReport = New AstroReports.MatchMakingReport(dUserInfo, dProspectInfo, String.Join(" ", dUserInfo(0)("MatchNotes")), lstMemorystream)
        ReportsUtil.ViewFile(matchReport.GenerateReport())
    End Sub


    Public Function Base64StringToMemoryStream(ByVal base64String As String) As MemoryStream
        ' The decoded bytes back a MemoryStream positioned at 0, so the report can read the image
        ' from the start.
        Dim byteArray As Byte() = Convert.FromBase64String(base64String)
        Return New MemoryStream(byteArray)
    End Function

    ''' <summary>
    ''' Turns a split payload into image streams, skipping element 0 (the JSON) and every empty
    ''' element; e.g. {"json", "", "b64a", "b64b"} yields two streams, for b64a then b64b.
    ''' </summary>
    Public Function Base64StringToMemoryStreamList(ByVal base64String As String()) As List(Of MemoryStream)
        Dim mylist As New List(Of MemoryStream)
        Dim index As Integer = 0
        For Each bstring As String In base64String
            ' The index counts only skipped elements, but since it leaves 0 on the first pass,
            ' only element 0 is skipped by position; later elements are skipped only when empty.
            If index = 0 Or bstring = "" Then
                index += 1
                Continue For
            Else
                mylist.Add(Base64StringToMemoryStream(bstring))
            End If
        Next
        Return mylist
    End Function

End Module
