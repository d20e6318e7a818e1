' Builds a multi-page WPF flow document for a full report on top of a base report class. The
' constructor stores the chart, house, planet, period, prediction and personality data, and
' DefineBody adds a title and then calls getFULLreportKP. That method appends sections in a fixed
' order: a first page with a chart image, user details and personality text, then a one-page
' summary, then a period report shown only for some chart methods, then predictions. Chart images
' come from a list of memory streams, and indexes 0, 1 and 2 are read, so the list must hold at
' least three.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO
Namespace AstroReports
Public Class FullKPReport
    Inherits AstroReportBase

    ''' <summary>
    ''' Period data is kept as untyped objects and handed unchanged to DBAReport; antara_dt is also
    ''' passed to Getpdftable_AntarDasa for the one-page summary.
    ''' </summary>
    Dim _DasaBhukti_dt As New Object
    Dim antara_dt As New Object
    Dim sukshma_dt As New Object
    Dim PredictionInfoobj As New Object

    ''' <summary>
    ''' Encoded chart images. Index 0 goes on the first page, and indexes 1 and 2 go side by side in
    ''' the one-page summary.
    ''' </summary>
    Dim lstbmpimg64 As List(Of MemoryStream)

    Dim personlityobj As New Object
    Dim mylogo_Stringarray As String() = {"♈", "♉", "♊", "♋", "♌", "♍", "♎", "♏", "♐", "♑", "♒", "♓"}

    Public Sub New(ByVal _userinfodt As Object,
                   ByVal _houseinfo As Object,
                   ByVal _planetinfo As Object,
                   ByVal _dbainfo As Object,
                   ByVal _RPinfo As Object,
                   ByVal _PredictionInfo As Object,
                   ByVal _Personlityobj As Object,
                   ByVal _DasaBhuktiinfo As Object,
                   ByVal _antaraInfo As Object,
                   ByVal _sukshmaInfo As Object,
                   ByVal _bmpimg64 As Object)
        MyBase.New()

        userInfoObj = _userinfodt
        PlanetObj = _planetinfo
        HousesObj = _houseinfo
        DbainfoObj = _dbainfo
        RPinfoObj = _RPinfo
        PredictionInfoobj = _PredictionInfo
        ' DirectCast throws InvalidCastException if the argument is some other type. A Nothing
        ' argument is stored as Nothing and fails later, when an image is indexed.
        lstbmpimg64 = DirectCast(_bmpimg64, List(Of MemoryStream))

        _DasaBhukti_dt = _DasaBhuktiinfo
        antara_dt = _antaraInfo
        sukshma_dt = _sukshmaInfo

        personlityobj = _Personlityobj

        ' Report label that the base class can read.
        ImplementedReportType = "Full KP Report"
    End Sub

    ''' <summary>
    ''' Appends the report body to fdoc as sections. Every section after the first sets
    ''' BreakPageBefore, so each part starts on its own page.
    ''' </summary>
    Private Sub getFULLreportKP(ByVal fdoc As Documents.FlowDocument)

        Dim completetabl As New Table
        Dim tc_comptab As New TableColumn
        tc_comptab.Width = New GridLength(620)
        completetabl.Columns.Add(tc_comptab)
        tc_comptab = New TableColumn
        ' The second column takes the page width left after 750 units. For a 1000-unit page it is
        ' 250 wide, and a page narrower than 750 gives a negative GridLength, which WPF rejects.
        tc_comptab.Width = New GridLength(fdoc.PageWidth - 750)
        completetabl.Columns.Add(tc_comptab)

        completetabl.RowGroups.Add(New TableRowGroup)
        completetabl.BorderBrush = New SolidColorBrush(Colors.Black)
        completetabl.BorderThickness = New Thickness(1)
        Dim t1rowgrp_comptab As TableRowGroup = completetabl.RowGroups(0)

        Dim t1row1_comptab As New TableRow
        Dim p_t1r1c1 As New Paragraph(New Run("Personality Report"))
        p_t1r1c1.Padding = New Thickness(2, 4, 2, 4)

        Dim t1r1c1 As New TableCell(p_t1r1c1)
        t1row1_comptab.Cells.Add(t1r1c1)

        ' Stamps the build-time date as day, abbreviated month and four-digit year, with month
        ' names following the current culture.
        p_t1r1c1 = New Paragraph(New Run("Report Dt:" & DateTime.Now.ToString("dd-MMM-yyyy")))
        p_t1r1c1.TextAlignment = TextAlignment.Right
        p_t1r1c1.Padding = New Thickness(2, 4, 2, 4)
        t1r1c1 = New TableCell(p_t1r1c1)
        t1row1_comptab.Cells.Add(t1r1c1)
        t1rowgrp_comptab.Rows.Add(t1row1_comptab)

        t1row1_comptab = New TableRow
        p_t1r1c1 = New Paragraph(New Run(" "))
        p_t1r1c1.TextAlignment = TextAlignment.Center
        p_t1r1c1.Foreground = New SolidColorBrush(Colors.Black)
        p_t1r1c1.FontFamily = New FontFamily("Tahoma")
        p_t1r1c1.Padding = New Thickness(5)
        p_t1r1c1.FontSize = 16
        t1r1c1 = New TableCell(p_t1r1c1)
        t1r1c1.BorderBrush = New SolidColorBrush(Colors.Black)
        ' Thickness is left, top, right, bottom. The left cell leaves out its right edge and the
        ' right cell leaves out its left edge, so the two cells read as one bordered heading band.
        t1r1c1.BorderThickness = New Thickness(1, 1, 0, 1)
        t1row1_comptab.Cells.Add(t1r1c1)

        p_t1r1c1 = New Paragraph(New Run(" Chart Information  "))
        p_t1r1c1.TextAlignment = TextAlignment.Center
        p_t1r1c1.Foreground = New SolidColorBrush(Colors.Black)
        p_t1r1c1.FontFamily = New FontFamily("Tahoma")
        p_t1r1c1.FontSize = 16
        p_t1r1c1.Padding = New Thickness(5)
        t1r1c1 = New TableCell(p_t1r1c1)
        t1r1c1.BorderBrush = New SolidColorBrush(Colors.Black)
        t1r1c1.BorderThickness = New Thickness(0, 1, 1, 1)
        t1row1_comptab.Cells.Add(t1r1c1)
        t1rowgrp_comptab.Rows.Add(t1row1_comptab)


        Dim imagewidth As Integer = 600
        Dim imageheight As Integer = 420
        ' The 600 by 420 chart fits inside the 620-wide first column.
        t1r1c1 = New TableCell(getBlock_IMG(lstbmpimg64(0), imagewidth, imageheight))
        t1r1c1.BorderBrush = New SolidColorBrush(Colors.Black)
        t1r1c1.Padding = New Thickness(0, 0, 0, 0)

        t1row1_comptab = New TableRow
        t1row1_comptab.Cells.Add(t1r1c1)
        ' The user-details table is sized to match the second column's width.
        Dim myobj_tbl As Table = getpdftable_Userinfo(fdoc.PageWidth - 750)

        t1r1c1 = New TableCell(myobj_tbl)
        t1r1c1.Padding = New Thickness(2)
        t1row1_comptab.Cells.Add(t1r1c1)
        t1rowgrp_comptab.Rows.Add(t1row1_comptab)

        t1row1_comptab = New TableRow
        t1r1c1 = New TableCell(getAllPersonality(personlityobj))
        ' Spanning both columns gives the personality block the full table width.
        t1r1c1.ColumnSpan = 2
        t1row1_comptab.Cells.Add(t1r1c1)
        t1rowgrp_comptab.Rows.Add(t1row1_comptab)

        Dim mybl As Block = completetabl
        Dim objSec As New Section
        objSec.Blocks.Add(mybl)
        fdoc.Blocks.Add(objSec)

        ' The summary uses a fixed width of 1000 rather than the page width.
        mybl = Get1pgReporttbl(1000)
        objSec = New Section
        objSec.BreakPageBefore = True

        objSec.Blocks.Add(mybl)


        fdoc.Blocks.Add(objSec)
        ' ChartMethod is read from the first user row through late binding. Or evaluates both
        ' sides, and the period report is added only for "0" or "1".
        If userInfoObj(0)("ChartMethod").ToString() = "1" Or userInfoObj(0)("ChartMethod").ToString() = "0" Then


            Dim DBAReportObj As DBAReport = New DBAReport(userInfoObj, _DasaBhukti_dt, antara_dt, sukshma_dt)

            mybl = DBAReportObj.getpdftableDBAreport(1000)
            objSec = New Section
            objSec.BreakPageBefore = True
            objSec.Blocks.Add(mybl)
            fdoc.Blocks.Add(objSec)
        End If
        mybl = getpdftable_UserPrediction("prediction", PredictionInfoobj)
        objSec = New Section
        objSec.BreakPageBefore = True

        objSec.Blocks.Add(mybl)
        fdoc.Blocks.Add(objSec)

    End Sub

    ''' <summary>
    ''' Wraps one encoded image in a block sized exactly to the given width and height.
    ''' </summary>
    Private Function getBlock_IMG(ByVal ms As MemoryStream, ByVal imagewidth As Integer, ByVal imageheight As Integer) As Block
        Dim ChartObj As Image = New Image()
        Dim bmp As New BitmapImage()
        bmp.BeginInit()
        ' Rewinds the stream first, because a stream already read to the end, for example when the
        ' same image is built twice, would give the decoder nothing. The stream is not disposed
        ' here, since the bitmap reads from it.
        ms.Seek(0, SeekOrigin.Begin)

        bmp.StreamSource = ms
        bmp.EndInit()
        ChartObj.Source = bmp
        ChartObj.Width = imagewidth
        ChartObj.Height = imageheight
        ' Fill stretches the image to the given box and ignores its aspect ratio.
        ChartObj.Stretch = Stretch.Fill
        Return New BlockUIContainer() With {.Child = ChartObj, .Padding = New Thickness(5)}
    End Function

    ''' <summary>
    ''' Builds the one-page summary table: a heading, two chart images, a row holding a house table
    ''' beside the period table, and a planet table. With pgwidth 1000, the table has two 500-wide
    ''' columns.
    ''' </summary>
    Private Function Get1pgReporttbl(ByVal pgwidth As Integer) As Table
        Dim mytbl As New Table
        Dim tclt As New TableColumn
        tclt.Width = New GridLength(pgwidth / 2)
        mytbl.Columns.Add(tclt)
        tclt = New TableColumn
        tclt.Width = New GridLength(pgwidth / 2)
        mytbl.Columns.Add(tclt)
        mytbl.Padding = New Thickness(1, 5, 1, 1)

        mytbl.RowGroups.Add(New TableRowGroup)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        mytbl.BorderThickness = New Thickness(1)
        Dim firstrowgrpmytbl As TableRowGroup = mytbl.RowGroups(0)
        Dim firstrowmytbl As New TableRow
        Dim tclmytbl As New TableCell(New Paragraph(New Run(" One Page Report ")))
        tclmytbl.Padding = New Thickness(0, 1, 1, 1)
        firstrowmytbl.Cells.Add(tclmytbl)
        tclmytbl.ColumnSpan = 2
        firstrowgrpmytbl.Rows.Add(firstrowmytbl)

        ' pgwidth / 2 is Double division, so for 1000 each image is CInt(500 - 20) = 480 wide,
        ' leaving room for the cell padding.
        tclmytbl = New TableCell(getBlock_IMG(lstbmpimg64(1), CInt(pgwidth / 2 - 20), 450))
        tclmytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tclmytbl.Padding = New Thickness(5)
        firstrowmytbl = New TableRow
        firstrowmytbl.Cells.Add(tclmytbl)
        tclmytbl = New TableCell(getBlock_IMG(lstbmpimg64(2), CInt(pgwidth / 2 - 20), 450))
        tclmytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tclmytbl.Padding = New Thickness(5)
        firstrowmytbl.Cells.Add(tclmytbl)
        firstrowgrpmytbl.Rows.Add(firstrowmytbl)

        firstrowmytbl = New TableRow
        Dim singlereportTbl As Table = New Table
        tclt = New TableColumn
        ' The nested columns of 630 and 370 add up to 1000, the width this method is called with.
        ' The house table (620) and the period table (365) each sit a little inside their column.
        tclt.Width = New GridLength(630)
        singlereportTbl.Columns.Add(tclt)
        tclt = New TableColumn
        tclt.Width = New GridLength(370)
        singlereportTbl.Columns.Add(tclt)

        singlereportTbl.RowGroups.Add(New TableRowGroup)
        Dim singlereportTbl_t1_rowsgrp As TableRowGroup = singlereportTbl.RowGroups(0)
        Dim tr_singlereportTbl_t1_rowsgrp As New TableRow

        tclmytbl = New TableCell(getpdftable_House(620))
        tclmytbl.Padding = New Thickness(1, 1, 0, 1)
        tr_singlereportTbl_t1_rowsgrp.Cells.Add(tclmytbl)

        ' The Dasaupto value from the first user row is passed to the period table as a string.
        tclmytbl = New TableCell(Getpdftable_AntarDasa(antara_dt, CStr(userInfoObj(0)("Dasaupto")), 365))
        tclmytbl.Padding = New Thickness(0, 1, 1, 1)
        tr_singlereportTbl_t1_rowsgrp.Cells.Add(tclmytbl)

        singlereportTbl_t1_rowsgrp.Rows.Add(tr_singlereportTbl_t1_rowsgrp)

        tclmytbl = New TableCell(singlereportTbl)

        tclmytbl.ColumnSpan = 2
        firstrowmytbl.Cells.Add(tclmytbl)
        firstrowgrpmytbl.Rows.Add(firstrowmytbl)

        firstrowmytbl = New TableRow
        tclmytbl = New TableCell(getpdftable_Planets)

        tclmytbl.ColumnSpan = 2
        tclmytbl.Padding = New Thickness(2, 0, 2, 2)
        firstrowmytbl.Cells.Add(tclmytbl)
        firstrowgrpmytbl.Rows.Add(firstrowmytbl)

        Return mytbl
    End Function

    ''' <summary>
    ''' Base-class hook that fills the inherited document: the left-aligned Tahoma title paragraph
    ''' goes in first, ahead of every section that getFULLreportKP appends.
    ''' </summary>
    Protected Overrides Sub DefineBody()

        Dim reporttitle As String = "   Full KP Report  "
        Dim paraOrdinary As Paragraph = New Paragraph(New Run(reporttitle))
        paraOrdinary.Padding = New Thickness(2)
        paraOrdinary.Margin = New Thickness(2)
        paraOrdinary.Foreground = New SolidColorBrush(Colors.Black)
        paraOrdinary.FontFamily = New FontFamily("Tahoma")
        paraOrdinary.TextAlignment = TextAlignment.Left

        paraOrdinary.FontSize = 14
        fdoc.Blocks.Add(paraOrdinary)

        getFULLreportKP(fdoc)
    End Sub

End Class
End Namespace
