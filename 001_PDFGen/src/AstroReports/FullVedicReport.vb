' Builds the body of a "Full Vedic Report" as a WPF FlowDocument made of nested Tables, Sections
' and image blocks. The constructor only stores the chart data and the list of chart images.
' DefineBody then writes a title and calls getFULLreportVedic, which lays out the pages in order:
' personality, one-page summary, dasha periods, Ashtakavarga/Saptavarga, and prediction notes. The
' helper functions each return a finished Table or Block for one part of a page. The image list is
' read by fixed position, indexes 0 through 9, so the caller must supply the images in that order.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Xps
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient

Namespace AstroReports
Public Class FullVedicReport
    Inherits AstroReportBase
    ''' <summary>
    ''' Takes every data set as late-bound Object, and the shown code indexes it as arrays of keyed
    ''' records. Nothing is read or checked here. Errors in the data only show up later, when
    ''' DefineBody builds the tables.
    ''' </summary>
    Public Sub New(_userinfodt As Object, _houseinfo As Object, _planetinfo As Object, _dbainfo As Object, _RPinfo As Object,
                   _PredictionInfo As Object, _Personlityobj As Object, _DasaBhuktiinfo As Object, _antaraInfo As Object,
                   _sukshmaInfo As Object, _SaptakaObj As Object, _AstakaObj As Object, _bmpimg64 As Object)
        userInfoObj = _userinfodt
        PlanetObj = _planetinfo
        HousesObj = _houseinfo
        DbainfoObj = _dbainfo
        RPinfoObj = _RPinfo

        PredictionInfoobj = _PredictionInfo
        ' Assigning an Object to the List(Of MemoryStream) field only works under late binding.
        ' Index 0 is the main chart, 1 and 2 are the summary-page charts, 3 is the Ashtakavarga
        ' chart, and 4 through 9 are the six divisional charts.
        lstbmpimg64 = _bmpimg64
        _DasaBhukti_dt = _DasaBhuktiinfo
        antara_dt = _antaraInfo
        sukshma_dt = _sukshmaInfo
        personlityobj = _Personlityobj
        SaptakaObj = _SaptakaObj
        AstakaObj = _AstakaObj
        ImplementedReportType = "Full Vedic Report"
    End Sub
    Dim _DasaBhukti_dt = New Object
    Dim antara_dt = New Object
    Dim sukshma_dt = New Object
    Dim PredictionInfoobj = New Object
    Dim lstbmpimg64 As List(Of MemoryStream)
    Dim personlityobj = New Object
    Dim SaptakaObj = New Object
    Dim AstakaObj = New Object
    ''' <summary>
    ''' The twelve zodiac sign glyphs, in order from Aries to Pisces.
    ''' </summary>
    Dim mylogo_Stringarray() As String = {"♈", "♉", "♊", "♋", "♌", "♍", "♎", "♏", "♐", "♑", "♒", "♓"}
    ''' <summary>
    ''' Adds the report's blocks to myfdoc in a fixed order. The first table holds the title, the
    ''' chart image with user details, and the personality text. After it, each Section with
    ''' BreakPageBefore starts on a new page. The prediction Section has no break, so it follows its
    ''' header paragraph directly.
    ''' </summary>
    Private Sub getFULLreportVedic(pgwidth As Integer, ByVal myfdoc As FlowDocument)
        Dim CurrentTable = New Table
        Dim col1 As New TableColumn With {.Width = New GridLength(620)}
        CurrentTable.Columns.Add(col1)
        ' The second column gets whatever width is left after a 750 allowance. For example, a
        ' pgwidth of 1100 gives 350, and the same pgwidth - 750 is passed to the user-info table
        ' below so that it fits this column.
        col1 = New TableColumn With {.Width = New GridLength(pgwidth - 750)}
        CurrentTable.Columns.Add(col1)
        CurrentTable.RowGroups.Add(New TableRowGroup)
        CurrentTable.BorderBrush = New SolidColorBrush(Colors.Black)
        CurrentTable.BorderThickness = New Thickness(1)
        Dim mytrg As TableRowGroup = CurrentTable.RowGroups(0)

        'row for personality title & report dt
        Dim myTr As New TableRow

        Dim myparagraph As New Paragraph(New Run("Personality Report"))
        myparagraph.Padding = New Thickness(2, 4, 2, 4)

        Dim myTc As New TableCell(myparagraph)

        myTr.Cells.Add(myTc)
        ' The report date is the moment of generation, not a value from the data.
        myparagraph = New Paragraph(New Run("Report Dt:" & DateTime.Now.ToString("dd-MMM-yyyy")))
        myparagraph.TextAlignment = TextAlignment.Right
        myparagraph.Padding = New Thickness(2, 4, 2, 4)
        myTc = New TableCell(myparagraph)
        myTr.Cells.Add(myTc)
        mytrg.Rows.Add(myTr)

        myTr = New TableRow
        ' This cell is a header over the chart image. Its left and right borders are split between
        ' this cell and the next one (1,1,0,1 and 0,1,1,1), so the two headers look like a single
        ' bordered band.
        myparagraph = New Paragraph(New Run(" ")) 'Chart  image ph  & user_info
        myparagraph.TextAlignment = TextAlignment.Center
        myparagraph.Foreground = New SolidColorBrush(Colors.Black)
        myparagraph.FontFamily = New FontFamily("Tahoma")
        myparagraph.Padding = New Thickness(5, 5, 5, 5)
        myparagraph.FontSize = 16
        myTc = New TableCell(myparagraph)
        myTc.BorderBrush = New SolidColorBrush(Colors.Black)
        myTc.BorderThickness = New Thickness(1, 1, 0, 1)
        myTr.Cells.Add(myTc)
        myparagraph = New Paragraph(New Run(" Chart Information  "))
        myparagraph.TextAlignment = TextAlignment.Center
        myparagraph.Foreground = New SolidColorBrush(Colors.Black)
        myparagraph.FontFamily = New FontFamily("Tahoma")
        myparagraph.FontSize = 16
        myparagraph.Padding = New Thickness(5, 5, 5, 5)
        myTc = New TableCell(myparagraph)
        myTc.BorderBrush = New SolidColorBrush(Colors.Black)
        myTc.BorderThickness = New Thickness(0, 1, 1, 1)
        myTr.Cells.Add(myTc)
        mytrg.Rows.Add(myTr)

        Dim imgwidth As Integer = 600
        Dim imgHeight As Integer = 420
        ' Image 0 is drawn at a fixed 600x420 inside the 620-wide first column. If the stream
        ' cannot be decoded, getBlock_IMG leaves an empty cell.
        myTc = New TableCell(getBlock_IMG(lstbmpimg64(0), imgwidth, imgHeight))
        myTc.BorderBrush = New SolidColorBrush(Colors.Black)
        myTc.Padding = New Thickness(0, 0, 0, 0)
        myTr = New TableRow
        myTr.Cells.Add(myTc)
        Dim UserinfoTable = getpdftable_Userinfo(pgwidth - 750)
        myTc = New TableCell(UserinfoTable)
        myTc.Padding = New Thickness(2)
        myTr.Cells.Add(myTc)

        mytrg.Rows.Add(myTr)

        'personlity
        myTc = New TableCell(getAllPersonality(personlityobj))
        ' Spans both columns so the personality text uses the full table width.
        myTc.ColumnSpan = 2
        myTr = New TableRow
        myTr.Cells.Add(myTc)
        mytrg.Rows.Add(myTr)

        myfdoc.Blocks.Add(CurrentTable)
        ' Get1pgReporttbl reads images 1 and 2 and the house, antar dasa and planet data, all on
        ' its own page.
        Dim mynewsec As Block = Get1pgReporttbl(pgwidth)
        Dim sec As New Section
        sec.BreakPageBefore = True
        sec.Blocks.Add(mynewsec)
        myfdoc.Blocks.Add(sec)

        'DBA report
        Dim DBAReportObj As DBAReport = New DBAReport(userInfoObj, _DasaBhukti_dt, antara_dt, sukshma_dt)
        ' The dasha/bhukti page comes from DBAReport, which is given the same user data plus the
        ' three period data sets, at a fixed width of 1000.
        mynewsec = DBAReportObj.getpdftableDBAreport(1000)

        sec = New Section
        sec.BreakPageBefore = True
        sec.Blocks.Add(mynewsec)
        myfdoc.Blocks.Add(sec)

        'Ashtaka  & saptaka
        mynewsec = GetAshtakaSaptakatbl(1000, SaptakaObj, AstakaObj)
        sec = New Section
        sec.BreakPageBefore = True
        sec.Blocks.Add(mynewsec)
        myfdoc.Blocks.Add(sec)

        Dim myHeader As New Paragraph(New Run(" Prediction Notes "))
        myfdoc.Blocks.Add(myHeader)
        mynewsec = getpdftable_UserPrediction("prediction", PredictionInfoobj)
        sec = New Section
        sec.Blocks.Add(mynewsec)
        myfdoc.Blocks.Add(sec)

    End Sub
    ''' <summary>
    ''' Turns a stored image stream into a fixed-size block. Stretch.Fill forces the given width and
    ''' height, so the aspect ratio is not kept. Any exception returns an empty BlockUIContainer, so
    ''' one bad image blanks its cell instead of stopping the whole report.
    ''' </summary>
    Private Function getBlock_IMG(ms As MemoryStream, imagewidth As Integer, imageheight As Integer) As Block
        Try
            Dim myImg = New Image
            Dim MyBitmapImage As New BitmapImage
            MyBitmapImage.BeginInit()
            ' Rewinds the stream first, because BitmapImage reads from the current position and
            ' the stream may already have been written or read.
            ms.Seek(0, SeekOrigin.Begin)
            MyBitmapImage.StreamSource = ms
            MyBitmapImage.EndInit()
            myImg.Source = MyBitmapImage
            myImg.Width = imagewidth
            myImg.Height = imageheight
            myImg.Stretch = Stretch.Fill
            Dim myblock = New BlockUIContainer With {.Child = myImg, .Padding = New Thickness(5)}
            Return myblock
        Catch ex As Exception
            Return New BlockUIContainer()
        End Try

    End Function
    ''' <summary>
    ''' Lays out the summary page in three rows. The first has images 1 and 2 side by side, each
    ''' pgwidth/2 - 100 wide; for example, 1100 gives 450. The second has a nested table with houses
    ''' at 610 and antar dasa at 370, spanning both columns. The third has the planets table across
    ''' the full width.
    ''' </summary>
    Private Function Get1pgReporttbl(pgwidth As Integer) As Table
        Dim mytbl As New Table
        mytbl.RowGroups.Add(New TableRowGroup)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        mytbl.BorderThickness = New Thickness(1)
        Dim mytrg As TableRowGroup = mytbl.RowGroups(0)

        Dim mytc As TableCell = New TableCell(getBlock_IMG(lstbmpimg64(1), pgwidth / 2 - 100, 400))
        mytc.BorderBrush = New SolidColorBrush(Colors.Black)
        mytc.Padding = New Thickness(5)
        Dim myTR As New TableRow
        myTR.Cells.Add(mytc)
        mytc = New TableCell(getBlock_IMG(lstbmpimg64(2), pgwidth / 2 - 100, 400))
        mytc.BorderBrush = New SolidColorBrush(Colors.Black)
        mytc.Padding = New Thickness(5)
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)

        myTR = New TableRow

        Dim FrstCol As New Table
        Dim myTableColumn As TableColumn = New TableColumn With {.Width = New GridLength(610)}
        FrstCol.Columns.Add(myTableColumn)

        myTableColumn = New TableColumn With {.Width = New GridLength(370)}
        FrstCol.Columns.Add(myTableColumn)
        FrstCol.RowGroups.Add(New TableRowGroup)
        Dim FrstColrg As TableRowGroup = FrstCol.RowGroups(0)
        Dim FrstColtr As New TableRow
        'houses  & antar dasa
        Dim DBAtc = New TableCell(getpdftable_House(600))
        DBAtc.Padding = New Thickness(1, 1, 0, 1)
        FrstColtr.Cells.Add(DBAtc)

        ' The antar dasa table is cut off at the "Dasaupto" value taken from the first user
        ' record, so userInfoObj must hold at least one row with that key.
        DBAtc = New TableCell(Getpdftable_AntarDasa(antara_dt, userInfoObj(0)("Dasaupto"), 365))
        DBAtc.Padding = New Thickness(0, 1, 1, 1)
        FrstColtr.Cells.Add(DBAtc)
        FrstColrg.Rows.Add(FrstColtr)


        'instead make second colum with this table
        mytc = New TableCell(FrstCol)

        mytc.ColumnSpan = 2
        myTR.Cells.Add(mytc)

        mytrg.Rows.Add(myTR)

        myTR = New TableRow
        mytc = New TableCell(getpdftable_Planets)
        mytc.ColumnSpan = 2
        mytc.Padding = New Thickness(2, 0, 2, 2)
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)


        Return mytbl
    End Function
    ''' <summary>
    ''' Builds the Ashtakavarga/Saptavarga page in three rows. The first is a nested table with a
    ''' title row, then image 3 beside the Saptaka table. The second is the Ashtakavarga point
    ''' table. The third is the grid of six divisional charts. The Saptaka table is built from the
    ''' SaptakaObj field rather than the saptakadt argument, which goes on to the chart grid.
    ''' </summary>
    Private Function GetAshtakaSaptakatbl(pgwidth As Integer, saptakadt As Object, AshtakaDt As Object) As Table
        Dim mytbl As New Table
        mytbl.RowGroups.Add(New TableRowGroup)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        mytbl.BorderThickness = New Thickness(1)
        Dim mytrg As TableRowGroup = mytbl.RowGroups(0)

        Dim FrstCol As New Table
        Dim myTableColumn As TableColumn = New TableColumn With {.Width = New GridLength(370)}
        FrstCol.Columns.Add(myTableColumn)

        myTableColumn = New TableColumn With {.Width = New GridLength(630)}
        FrstCol.Columns.Add(myTableColumn)
        FrstCol.RowGroups.Add(New TableRowGroup)
        Dim FrstColrg As TableRowGroup = FrstCol.RowGroups(0)
        Dim myParagraph As New Paragraph(New Run(" Astakavarga Report "))
        myParagraph.TextAlignment = TextAlignment.Left
        myParagraph.FontSize = 18
        myParagraph.FontWeight = FontWeights.Bold
        Dim mytc As TableCell = New TableCell(myParagraph)

        Dim myitr = New TableRow
        myitr.Cells.Add(mytc)
        FrstColrg.Rows.Add(myitr)

        ' Image 3 sits at 450x360 inside the 370-wide first column of the nested table.
        mytc = New TableCell(getBlock_IMG(lstbmpimg64(3), 450, 360))
        mytc.Padding = New Thickness(1, 1, 0, 1)
        Dim myitr2 = New TableRow
        myitr2.Cells.Add(mytc)

        mytc = New TableCell(getpdftable_Saptaka(610))
        mytc.Padding = New Thickness(0, 1, 1, 1)
        myitr2.Cells.Add(mytc)

        FrstColrg.Rows.Add(myitr2)


        Dim myTR As New TableRow
        mytc = New TableCell(FrstCol)
        mytc.ColumnSpan = 2
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)

        myTR = New TableRow
        Dim Ashtakatbl = getpdftable_Ashtaka(AshtakaDt)
        mytc = New TableCell(Ashtakatbl)

        mytc.ColumnSpan = 2
        mytc.Padding = New Thickness(2, 0, 2, 2)
        myTR.Cells.Add(mytc)

        mytrg.Rows.Add(myTR)

        myTR = New TableRow
        Dim saptakatbl = getPdfTable_Vedicchart(saptakadt, 1000)
        mytc = New TableCell(saptakatbl)
        mytc.ColumnSpan = 2
        mytc.Padding = New Thickness(2, 0, 2, 2)
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)

        Return mytbl
    End Function
    ''' <summary>
    ''' Makes a two-column grid of six divisional charts, images 4 through 9, as three pairs of
    ''' rows: a title row, then an image row. With pgwidth 1000, each column is (1000 - 2) / 2 =
    ''' 499. Every row is added to RowGroups(0).
    ''' </summary>
    Private Function getPdfTable_Vedicchart(saptakadt As Object, pgwidth As Integer) As Table
        Dim mytbl As New Table
        mytbl.RowGroups.Add(New TableRowGroup)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        mytbl.BorderThickness = New Thickness(1)

        Dim mytrg As TableRowGroup = mytbl.RowGroups(0)

        Dim myitr = New TableRow

        Dim myTableColumn As TableColumn = New TableColumn With {.Width = New GridLength((pgwidth - 2) / 2)}
        mytbl.Columns.Add(myTableColumn)
        myTableColumn = New TableColumn With {.Width = New GridLength((pgwidth - 2) / 2)}
        mytbl.Columns.Add(myTableColumn)
        'two charts as left right
        mytbl.RowGroups.Add(New TableRowGroup)
        Dim mysubttrg As TableRowGroup = mytbl.RowGroups(0)

        myitr = New TableRow
        Dim myitm As TableCell = New TableCell(New Paragraph(New Run("Drekkana  CHART")))

        myitr.Cells.Add(myitm)

        myitm = New TableCell(New Paragraph(New Run("Saptamsha  Chart")))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        myitr = New TableRow

        myitm = New TableCell(getBlock_IMG(lstbmpimg64(4), 450, 360))

        myitr.Cells.Add(myitm)
        myitm = New TableCell(getBlock_IMG(lstbmpimg64(5), 450, 360))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        'Navamsha ,Dashamsha chart
        myitr = New TableRow
        myitm = New TableCell(New Paragraph(New Run("Navamsha  Chart")))

        myitr.Cells.Add(myitm)

        myitm = New TableCell(New Paragraph(New Run("Dashamsha  Chart")))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        myitr = New TableRow

        myitm = New TableCell(getBlock_IMG(lstbmpimg64(6), 450, 360))

        myitr.Cells.Add(myitm)
        myitm = New TableCell(getBlock_IMG(lstbmpimg64(7), 450, 360))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        'Dwadashamsha , Shodashamsha
        myitr = New TableRow
        myitm = New TableCell(New Paragraph(New Run("Dwadashamsha  Chart")))

        myitr.Cells.Add(myitm)

        myitm = New TableCell(New Paragraph(New Run("Shodashamsha  Chart")))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        myitr = New TableRow

        myitm = New TableCell(getBlock_IMG(lstbmpimg64(8), 450, 360))

        myitr.Cells.Add(myitm)
        myitm = New TableCell(getBlock_IMG(lstbmpimg64(9), 450, 360))

        myitr.Cells.Add(myitm)
        mysubttrg.Rows.Add(myitr)

        Return mytbl

    End Function
    ''' <summary>
    ''' Builds the Saptavarga table from the SaptakaObj field, with one row per record. Seven
    ''' percentage widths always add up to 100 of mytblwidth - 10. With the default 610, that gives
    ''' 600, so the columns are 60, 78 and 90 wide, and so on. When ChartMethod is "1", the 23% slot
    ''' moves from column 3 to column 6.
    ''' </summary>
    Private Function getpdftable_Saptaka(Optional mytblwidth As Integer = 610) As Table
        Dim mytbl As New Table
        mytbl.Padding = New Thickness(0, 0, 0, 8)
        mytbl.Margin = New Thickness(0, 0, 0, 5)
        mytbl.RowGroups.Add(New TableRowGroup)
        Dim mytrg As TableRowGroup = mytbl.RowGroups(0)

        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytbl.Columns.Add(New TableColumn)
        mytblwidth = mytblwidth - 10
        mytbl.Columns(0).Width = New GridLength((mytblwidth * 10) / 100)
        mytbl.Columns(1).Width = New GridLength((mytblwidth * 13) / 100)
        mytbl.Columns(2).Width = New GridLength((mytblwidth * 15) / 100)
        ' The ChartMethod comparison is made on the first user record. IIf evaluates both
        ' branches, which is harmless here because both are constants.
        mytbl.Columns(3).Width = New GridLength((mytblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 13, 23)) / 100)
        mytbl.Columns(4).Width = New GridLength((mytblwidth * 13) / 100)
        mytbl.Columns(5).Width = New GridLength((mytblwidth * 13) / 100)
        mytbl.Columns(6).Width = New GridLength((mytblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 23, 13)) / 100)


        mytbl.BorderThickness = New Thickness(1)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        Dim myTR As New TableRow
        Dim paragraph As New Paragraph(New Run("SaptakaVarga  Information"))
        paragraph.TextAlignment = TextAlignment.Center
        paragraph.FontFamily = New FontFamily("Tahoma")
        paragraph.Padding = New Thickness(5, 8, 5, 8)
        paragraph.FontSize = 20
        Dim mytc As TableCell = New TableCell(paragraph)
        ' The title spans all seven columns, and its bottom border separates it from the header
        ' row.
        mytc.ColumnSpan = 7
        mytc.BorderBrush = New SolidColorBrush(Colors.Black)
        mytc.BorderThickness = New Thickness(0, 0, 0, 1)
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)

        myTR = New TableRow
        ' The header row and every data row create one cell per name. Each name is also used as
        ' the key when looking up a value in each record, so every record must have all of these
        ' keys.
        Dim fieldNames = New String() {"Planet", "Rasi", "Drekkana", "Saptam", "Navam", "Dasham", "Dwadash", "Shodasha"}
        For i = 0 To fieldNames.Count - 1
            Dim myitm As Paragraph = New Paragraph(New Run(fieldNames(i)))
            myitm.Foreground = New SolidColorBrush(Colors.Black)
            myitm.FontFamily = New FontFamily("Tahoma")
            myitm.FontSize = 14
            myitm.FontWeight = FontWeights.Bold
            myitm.Padding = New Thickness(2, 2, 2, 0)
            Dim mycell As TableCell = New TableCell(myitm)
            myTR.Cells.Add(mycell)
        Next
        mytrg.Rows.Add(myTR)
        ' SaptakaObj.length is resolved at run time, so the object must be an array or something
        ' else with a length member. If it is empty, only the title and header rows are produced.
        For posnumdt = 0 To SaptakaObj.length - 1
            myTR = New TableRow
            For j = 0 To fieldNames.Length - 1
                Dim myValue As String = SaptakaObj(posnumdt)(fieldNames(j)).ToString
                Dim myitm As Paragraph = New Paragraph(New Run(myValue))
                myitm.Padding = New Thickness(2, 2, 2, 0)
                Dim mycell As TableCell = New TableCell(myitm)
                mycell.BorderBrush = New SolidColorBrush(Colors.Black)
                myTR.Cells.Add(mycell)
            Next
            mytrg.Rows.Add(myTR)
        Next
        Return mytbl
    End Function
    ''' <summary>
    ''' Builds the Ashtakavarga point table with one row per record in sourcedt. Each row has a
    ''' "Name" cell followed by twelve values read from keys c1 through c12. The title spans 13
    ''' cells, one for each entry in fieldNames.
    ''' </summary>
    Private Function getpdftable_Ashtaka(sourcedt As Object) As Table
        Dim mytbl As New Table
        mytbl.BorderThickness = New Thickness(1)
        mytbl.BorderBrush = New SolidColorBrush(Colors.Black)
        Dim ContentTotlwidth = 959
        mytbl.RowGroups.Add(New TableRowGroup)
        Dim mytrg As TableRowGroup = mytbl.RowGroups(0)

        Dim myTR As New TableRow
        Dim paragraph As New Paragraph(New Run("Ashtakavarga  Information"))
        paragraph.TextAlignment = TextAlignment.Center
        paragraph.FontFamily = New FontFamily("Tahoma")
        paragraph.Padding = New Thickness(5)
        paragraph.FontSize = 20
        Dim mytc As TableCell = New TableCell(paragraph)
        mytc.ColumnSpan = 13
        mytc.BorderBrush = New SolidColorBrush(Colors.Black)
        mytc.BorderThickness = New Thickness(0, 0, 0, 1)
        myTR.Cells.Add(mytc)
        mytrg.Rows.Add(myTR)

        myTR = New TableRow
        Dim fieldNames = New String() {"Name", "c1", "c2", "c3", "c4", "c5", "c6", "c7", "c8", "c9", "c10", "c11", "c12"}
        For i = 0 To fieldNames.Length - 1
            mytbl.Columns.Add(New TableColumn)
            ' Only column 0 is sized, and it is set to the same value on every pass: 959 * 13 /
            ' 100 = 124.67. The other columns are left at their default width.
            mytbl.Columns(0).Width = New GridLength((ContentTotlwidth * fieldNames.Length) / 100)
            ' The header shows "Name" and then the plain numbers 1 to 12, while the data cells are
            ' looked up with the c-prefixed keys. IIf is safe here because i.ToString cannot fail.
            Dim stitmvalue As String = IIf(i = 0, fieldNames(i), i.ToString)
            Dim myitm As Paragraph = New Paragraph(New Run(stitmvalue))
            myitm.Foreground = New SolidColorBrush(Colors.Black)
            myitm.FontFamily = New FontFamily("Tahoma")
            myitm.FontSize = 14
            myitm.FontWeight = FontWeights.Bold
            myitm.Padding = New Thickness(5)
            Dim mycell As TableCell = New TableCell(myitm)
            myTR.Cells.Add(mycell)

        Next
        mytrg.Rows.Add(myTR)
        ' sourcedt must expose length and string-keyed records. A missing key or a Nothing value
        ' fails on ToString, and nothing in this method catches it.
        For posnumdt = 0 To sourcedt.length - 1
            myTR = New TableRow
            For j = 0 To fieldNames.Length - 1

                Dim myValue As String = sourcedt(posnumdt)(fieldNames(j)).ToString

                Dim myitm As Paragraph = New Paragraph(New Run(myValue))
                myitm.FontSize = 16
                myitm.Padding = New Thickness(2)
                Dim mycell As TableCell = New TableCell(myitm)
                myTR.Cells.Add(mycell)

            Next
            mytrg.Rows.Add(myTR)
        Next

        Return mytbl
    End Function

    ''' <summary>
    ''' Fills the inherited fdoc: first a small left-aligned title paragraph, then every report
    ''' section. fdoc.PageWidth is a Double and is converted to Integer when passed as pgwidth, so
    ''' every width derived from it uses that rounded value.
    ''' </summary>
    Protected Overrides Sub DefineBody()
        Dim paragraph As New Paragraph(New Run("   Full Vedic Report  "))
        paragraph.Padding = New Thickness(2)
        paragraph.Margin = New Thickness(2)
        paragraph.Foreground = New SolidColorBrush(Colors.Black)
        paragraph.FontFamily = New FontFamily("Tahoma")
        paragraph.TextAlignment = TextAlignment.Left
        paragraph.FontSize = 14
        fdoc.Blocks.Add(paragraph)
        getFULLreportVedic(fdoc.PageWidth, fdoc)

    End Sub
End Class
End Namespace
