' Produces a prediction report. The body first appends the one-page chart report, built from the
' same user, house, planet and other data objects. It then adds a Section holding an empty
' bordered two-column table, followed by the prediction table. DefineBody creates a second
' PredictionReport from this instance's fields and has it write into this instance's fdoc.
Imports PDFGen.AstroReports
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.IO

Namespace AstroReports
Public Class PredictionReport
    Inherits AstroReportBase

    Private PredictionObj As Object
    ''' <summary>
    ''' Writes into the document passed in rather than its own, so one instance can fill another's
    ''' page. headingtxt becomes the one-page report's heading, and CInt rounds the page width to a
    ''' whole number for that call.
    ''' </summary>
    Private Sub getPrediction(fdoc As FlowDocument, headingtxt As String)
        Dim opr As New OnePageReport(userInfoObj, HousesObj, PlanetObj, DbainfoObj, RPinfoObj, img64)
        fdoc.Blocks.Add(opr.getpdftableonepagereport(CInt(fdoc.PageWidth), headingtxt))


        Dim table As New Table
        Dim tablecolumn As New TableColumn
        tablecolumn.Width = New GridLength(620)
        table.Columns.Add(tablecolumn)

        tablecolumn = New TableColumn
        ' Uses the same widths as the personality table: 620 plus PageWidth - 750.
        tablecolumn.Width = New GridLength(fdoc.PageWidth - 750)
        table.Columns.Add(tablecolumn)

        table.RowGroups.Add(New TableRowGroup)
        table.BorderBrush = New SolidColorBrush(Colors.Black)
        table.BorderThickness = New Thickness(1)

        Dim tablerowgroup = table.RowGroups(0)
        Dim tablerow = New TableRow


        Dim s As New Section
        s.Blocks.Add(table)
        fdoc.Blocks.Add(s)

        ' The prediction table goes after the empty table inside the same Section, so both follow
        ' the one-page report in order.
        Dim wtableForPrediction As Table = getpdftable_UserPrediction("prediction", PredictionObj)
        s.Blocks.Add(wtableForPrediction)

    End Sub
    Public Sub New(_Userinfodt As Object, _houseinfodt As Object, _planetinfodt As Object, _dbainfodt As Object, _rpinfodt As Object, _PredictionObj As Object, _img64 As MemoryStream)
        userInfoObj = _Userinfodt
        HousesObj = _houseinfodt
        PlanetObj = _planetinfodt
        DbainfoObj = _dbainfodt
        RPinfoObj = _rpinfodt
        img64 = _img64
        PredictionObj = _PredictionObj
        ' This late-bound lookup still runs, so userInfoObj must allow index 0 and the key
        ' ReportType. The fixed title on the next line is the value that stays.
        ImplementedReportType = userInfoObj(0)("ReportType")
        ImplementedReportType = "Prediction Report"

    End Sub
    Protected Overrides Sub DefineBody()
        Dim htxt As String = "   Prediction Report  "
        Dim tableparagraph As New Paragraph(New Run(htxt))
        tableparagraph.Padding = New Thickness(2)
        tableparagraph.Margin = New Thickness(2)
        tableparagraph.Foreground = New SolidColorBrush(Colors.Black)
        tableparagraph.FontFamily = New FontFamily("Tahoma")
        tableparagraph.TextAlignment = TextAlignment.Left
        tableparagraph.FontSize = 14
        ' The new instance gets this one's object references. It writes into this instance's fdoc
        ' and uses this instance's report type as the heading.
        Dim OpreportObj As New PredictionReport(userInfoObj, HousesObj, PlanetObj, DbainfoObj, RPinfoObj, PredictionObj, img64)
        OpreportObj.getPrediction(fdoc, ImplementedReportType)

    End Sub
End Class
End Namespace
