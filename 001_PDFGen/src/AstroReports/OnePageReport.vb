' Builds a single-page horoscope summary as a flow document, combining chart image, user details,
' houses, antara dasa and planets in one bordered table. The constructor copies the caller's data
' objects and image stream into inherited fields, and DefineBody then adds a spacer paragraph and
' the table built by getpdftableonepagereport. That builder stacks five rows: heading with report
' date, a "Chart Information" caption, the image beside the user-info table, a nested house/antara
' dasa table, and the planets table. Its section tables come from inherited helpers that read the
' same fields, so the constructor has to run first.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media


Namespace AstroReports
Public Class OnePageReport
    Inherits AstroReportBase

    Private Antaradt As New System.Data.DataTable
    Private bgcolor As Color = Colors.White
    Private Headercolor As Color = Color.FromRgb(255, 228, 196)
    Private rowcolor As Color = Color.FromRgb(255, 228, 196)
    Private altcolor As Color = Color.FromRgb(255, 228, 196)

    ''' <summary>
    ''' Every data argument is stored unchanged, and ImplementedReportType is read from the
    ''' ReportType entry of the first user-info item, so that item must exist when the object is
    ''' constructed.
    ''' </summary>
    Sub New(_Userinfodt As Object, _houseinfodt As Object, _planetinfodt As Object, _dbainfodt As Object, _rpinfodt As Object, _img64 As MemoryStream)

        userInfoObj = _Userinfodt
        HousesObj = _houseinfodt
        PlanetObj = _planetinfodt
        DbainfoObj = _dbainfodt
        RPinfoObj = _rpinfodt
        img64 = _img64
        ImplementedReportType = userInfoObj(0)("ReportType")

    End Sub


#Region "OnePageTemplate"


    ''' <summary>
    ''' Builds the whole page body as one table whose first column is 570 wide and whose second
    ''' column is pgwidth - 700 wide; for a page width of 1000 that gives 570 + 300 = 870.
    ''' </summary>
    Function getpdftableonepagereport(pgwidth As Integer, Headingtext As String) As Table
        ' return the table which conatains chart and userInfo
        Dim tbl As New Table()
        Dim col As New TableColumn()
        col.Width = New GridLength(570)
        tbl.Columns.Add(col)
        col = New TableColumn()
        col.Width = New GridLength(pgwidth - 700)
        tbl.Columns.Add(col)
        tbl.RowGroups.Add(New TableRowGroup())
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.BorderThickness = New Thickness(1)
        tbl.Padding = New Thickness(2, 1, 2, 1)
        tbl.Margin = New Thickness(2, 1, 2, 1)
        Dim tblRowGroup As TableRowGroup = tbl.RowGroups(0)
        Dim ChartnameRow As TableRow = New TableRow()

        Dim chartnamepara As New Paragraph(New Run(Headingtext))
        chartnamepara.FontSize = 20
        chartnamepara.Padding = New Thickness(5)
        chartnamepara.Margin = New Thickness(2)
        Dim chartnamecell As New TableCell(chartnamepara)
        chartnamecell.BorderBrush = New SolidColorBrush(Colors.Black)
        chartnamecell.BorderThickness = New Thickness(0, 0, 0, 1)
        ChartnameRow.Cells.Add(chartnamecell)

        ' The report date sits in the second column, right-aligned, under the same bottom rule as
        ' the heading.
        chartnamepara = New Paragraph(New Run("Report Date " + Date.Now.ToString("dd-MMM-yyyy")))
        chartnamepara.TextAlignment = TextAlignment.Right
        chartnamepara.Padding = New Thickness(2, 1, 2, 1)
        chartnamepara.Margin = New Thickness(1)
        chartnamecell = New TableCell(chartnamepara)
        chartnamecell.BorderBrush = New SolidColorBrush(Colors.Black)
        chartnamecell.BorderThickness = New Thickness(0, 0, 0, 1)
        ChartnameRow.Cells.Add(chartnamecell)


        tblRowGroup.Rows.Add(ChartnameRow)


        ' creating First Row
        Dim Firstrow As New TableRow()
        ' The empty first cell keeps the caption in the second column, directly above the
        ' user-info table.
        chartnamepara = New Paragraph(New Run(" "))
        chartnamepara.TextAlignment = TextAlignment.Center
        chartnamepara.FontFamily = New FontFamily("Tahoma")
        chartnamepara.Padding = New Thickness(2)
        chartnamepara.FontSize = 16
        Dim Firstrowcol1 As New TableCell(chartnamepara)
        Firstrowcol1.BorderBrush = New SolidColorBrush(Colors.Black)
        Firstrowcol1.BorderThickness = New Thickness(0)
        Firstrow.Cells.Add(Firstrowcol1)

        chartnamepara = New Paragraph(New Run(" Chart Information  "))
        chartnamepara.TextAlignment = TextAlignment.Center
        chartnamepara.FontFamily = New FontFamily("Tahoma")
        chartnamepara.FontSize = 20
        chartnamepara.Padding = New Thickness(2)
        Dim Firstrowcol2 As New TableCell(chartnamepara)
        Firstrowcol2.BorderBrush = New SolidColorBrush(Colors.Black)
        Firstrowcol2.BorderThickness = New Thickness(0)
        Firstrow.Cells.Add(Firstrowcol2)
        tblRowGroup.Rows.Add(Firstrow)

        ''''' Adding the new Row with the Image
        Dim Secondrow As TableRow
        Dim chartImage As New System.Windows.Controls.Image()  ''' this way i can set the center and dimension of the image
        Dim src As New System.Windows.Media.Imaging.BitmapImage()
        src.BeginInit()
        ' BitmapImage reads from the stream's current position, so rewinding lets the image decode
        ' from its first byte even if earlier writes or reads left the position at the end.
        img64.Seek(0, SeekOrigin.Begin) ' move to the begingin of the stream
        src.StreamSource = img64
        src.EndInit()
        chartImage.Source = src
        ' A fixed 550 by 420 size with Stretch.Fill fills that box regardless of the image's own
        ' aspect ratio, and it fits inside the 570 first column.
        chartImage.Width = 550
        chartImage.Height = 420
        chartImage.Stretch = Stretch.Fill
        chartImage.Margin = New Thickness(0, 5, 5, 0)
        Dim chartBlock As New BlockUIContainer()
        chartBlock.Child = chartImage
        Dim Imgcell As New TableCell(chartBlock)
        Imgcell.BorderBrush = New SolidColorBrush(Colors.Black)
        Imgcell.Padding = New Thickness(0, 0, 0, 0)
        Secondrow = New TableRow()
        Secondrow.Cells.Add(Imgcell)

        ''''''' Creating First Column for User Infos
        Dim tblUserinfo As Table = getpdftable_Userinfo(pgwidth - 700)
        tblUserinfo.BorderThickness = New Thickness(0)
        tblUserinfo.BorderBrush = New SolidColorBrush(Colors.Black)
        Dim userInfoCell As New TableCell(tblUserinfo)  '' this contains userinf, only
        userInfoCell.Padding = New Thickness(2)
        Secondrow.Cells.Add(userInfoCell)
        tblRowGroup.Rows.Add(Secondrow)

        '''''''''''''''''''''''Creating we table for House and Antara dasa

        Secondrow = New TableRow()
        Dim houseDasaTable As New Table()
        houseDasaTable.RowGroups.Add(New TableRowGroup())
        Dim col1 As New TableColumn()
        col1.Width = New GridLength(620)
        houseDasaTable.Columns.Add(col1)
        col1 = New TableColumn()
        ' The nested columns total pgwidth - 130, the same as the outer table (1000 gives 620 +
        ' 250 = 870), so the nested table lines up with the outer border when it spans both
        ' columns.
        col1.Width = New GridLength(pgwidth - 750)
        houseDasaTable.Columns.Add(col1)
        houseDasaTable.Padding = New Thickness(0)
        houseDasaTable.Margin = New Thickness(0)
        Dim HTR As TableRowGroup = houseDasaTable.RowGroups(0)
        houseDasaTable.BorderThickness = New Thickness(0)
        houseDasaTable.BorderBrush = New SolidColorBrush(Colors.Black)
        Dim headerCell As New TableCell(getpdftable_House(610))
        headerCell.Padding = New Thickness(2, 0, 2, 2)
        Secondrow.Cells.Add(headerCell)
        ' The antara dasa table is built from DbainfoObj, the Dasaupto value of the first
        ' user-info item, and a width of 365.
        Dim headerCell2 As New TableCell(Getpdftable_AntarDasa(DbainfoObj, userInfoObj(0)("Dasaupto"), 365))
        headerCell2.Padding = New Thickness(2, 0, 2, 2)

        Secondrow.Cells.Add(headerCell2)
        HTR.Rows.Add(Secondrow)

        headerCell = New TableCell(houseDasaTable)   '' this table contains House Table and Antara dasa
        Dim RowHolder2 As New TableRow()
        RowHolder2.Cells.Add(headerCell)
        ' Spanning both outer columns lets the house and dasa pair use the full table width.
        headerCell.ColumnSpan = 2

        tblRowGroup.Rows.Add(RowHolder2)

        ''' Adding the new Row with the getplanetTables
        Secondrow = New TableRow()

        ' The planets table spans both columns as the last row of the page table.
        Dim Plntcell As New TableCell(getpdftable_Planets)
        Plntcell.ColumnSpan = 2
        Plntcell.Padding = New Thickness(2, 0, 2, 2)
        Secondrow.Cells.Add(Plntcell)
        tblRowGroup.Rows.Add(Secondrow)
        Return tbl

    End Function

#End Region

    Protected Overrides Sub DefineBody()
        Dim txt As String
        Dim parah As Paragraph

        txt = "  "
        parah = New Paragraph(New Run(txt))
        parah.Padding = New Thickness(4)
        parah.Margin = New Thickness(2)
        parah.Foreground = New SolidColorBrush(Colors.Black)
        parah.FontFamily = New FontFamily("Tahoma")
        parah.TextAlignment = TextAlignment.Left
        parah.FontSize = 14
        fdoc.Blocks.Add(parah)

        ' IIf evaluates both arguments, so chartYear is read for every report type. The heading
        ' becomes "Annual Horoscope For " plus that year only when ReportType equals "Annual
        ' Horoscope"; otherwise the ReportType text is used as the heading.
        fdoc.Blocks.Add(getpdftableonepagereport(fdoc.PageWidth, IIf(ReportType = "Annual Horoscope", "Annual Horoscope For " + userInfoObj(0)("chartYear").ToString, ReportType)))  ''single view

    End Sub

End Class
End Namespace
