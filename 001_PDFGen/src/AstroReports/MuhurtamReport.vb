' Builds a muhurtam report as a flow document for PDF output, combining the inherited user details
' with a list of key/value results for one named event. DefineBody drives the whole layout: a
' blank spacer paragraph, a right-aligned report date, a four-column header table with birth
' details, and then a bordered outer table. The outer table's title row shows Eventname, and its
' single body row holds the key/value table built from sourcedt. The constructor must fill
' userInfoObj, sourcedt and Eventname before DefineBody runs, because every table builder reads
' those fields directly.
Imports PDFGen.PDFHelperFunctions
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace AstroReports
Public Class MuhurtamReport
    Inherits AstroReportBase

#Region "RegularDasa Template"
    ''' <summary>
    ''' Late-bound result rows for the report body; getpdftable_Muhurtam needs it to expose Length,
    ''' to be indexable by position, and for each item to be indexable by the strings "DataKey" and
    ''' "Values".
    ''' </summary>
    Public sourcedt As Object
    Public Eventname As String

    ''' <summary>
    ''' The user info is stored in the inherited userInfoObj, whose first item must supply the
    ''' Chartdate, Placename, Charttime and nak_NameFullmoon values read by the header table.
    ''' </summary>
    Sub New(_userinfo As Object, _sourcedt As Object, _Eventname As String)
        Me.userInfoObj = _userinfo
        Me.sourcedt = _sourcedt
        Me.Eventname = _Eventname
    End Sub

    ''' <summary>
    ''' Wraps the muhurtam rows in a bordered two-column table, with the event name as the title row
    ''' and the key/value table in a body cell spanning both columns.
    ''' </summary>
    Private Function getpdftableMuhurtamreport(pgwidth As Integer) As Table
        Dim tbl As New Table()
        Dim col As New TableColumn()
        col.Width = New GridLength(620)
        tbl.Columns.Add(col)
        col = New TableColumn()
        ' The two columns total pgwidth - 130, so a page width of 1000 gives 620 + 250 = 870.
        col.Width = New GridLength(pgwidth - 750)
        tbl.Columns.Add(col)
        tbl.RowGroups.Add(New TableRowGroup())
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.BorderThickness = New Thickness(1)
        tbl.Padding = New Thickness(2, 1, 2, 1)
        tbl.Margin = New Thickness(2, 1, 2, 1)
        Dim tblRowGroup As TableRowGroup = tbl.RowGroups(0)
        Dim ChartnameRow As TableRow = New TableRow()

        Dim chartnamepara As New Paragraph(New Run(Eventname))
        chartnamepara.FontSize = 20
        chartnamepara.Padding = New Thickness(5)
        chartnamepara.Margin = New Thickness(2)
        Dim chartnamecell As New TableCell(chartnamepara)
        chartnamecell.BorderBrush = New SolidColorBrush(Colors.Black)
        chartnamecell.BorderThickness = New Thickness(0, 0, 0, 1)
        ChartnameRow.Cells.Add(chartnamecell)

        ' A blank, right-aligned second cell carries the same bottom border as the title cell, so
        ' the rule under the title runs across the full table width.
        chartnamepara = New Paragraph(New Run(" "))
        chartnamepara.TextAlignment = TextAlignment.Right
        chartnamepara.Padding = New Thickness(2, 1, 2, 1)
        chartnamepara.Margin = New Thickness(1)
        chartnamecell = New TableCell(chartnamepara)
        chartnamecell.BorderBrush = New SolidColorBrush(Colors.Black)
        chartnamecell.BorderThickness = New Thickness(0, 0, 0, 1)
        ChartnameRow.Cells.Add(chartnamecell)

        tblRowGroup.Rows.Add(ChartnameRow)
        Dim reportrow As New TableRow()
        Dim reportcell As New TableCell(getpdftable_Muhurtam(sourcedt))
        ' Spanning both columns lets the nested key/value table use the whole width instead of
        ' only the 620 first column.
        reportcell.ColumnSpan = 2
        reportcell.Padding = New Thickness(2, 0, 2, 2)
        reportrow.Cells.Add(reportcell)
        tblRowGroup.Rows.Add(reportrow)

        Return tbl
    End Function

    ''' <summary>
    ''' Lays out the birth details as two rows of label/value pairs: Birth Date and Place of Birth,
    ''' then Time and Janma Nakshatra, with each value prefixed by ": ".
    ''' </summary>
    Private Function getpdftable_headerMuhurtha()
        ' Creating the table header which contains the Basic User INofs
        Dim tbl As New Table()
        Dim tblwidth As Integer = 965
        tbl.BorderThickness = New Thickness(0)
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())

        ' VB "/" is floating-point division, so with 965 the columns are 144.75, 241.25, 193 and
        ' 386 wide, which add back up to 965.
        tbl.Columns(0).Width = New GridLength(tblwidth * 15 / 100)
        tbl.Columns(1).Width = New GridLength(tblwidth * 25 / 100)
        tbl.Columns(2).Width = New GridLength(tblwidth * 20 / 100)
        tbl.Columns(3).Width = New GridLength(tblwidth * 40 / 100)
        tbl.RowGroups.Add(New TableRowGroup())
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.BorderThickness = New Thickness(0)
        tbl.Padding = New Thickness(2, 1, 2, 0)
        tbl.Margin = New Thickness(2, 1, 2, 0)
        Dim GeneralprofileHead As TableRowGroup = tbl.RowGroups(0)
        Dim tblrow As New TableRow
        ' Birth Date
        Dim txt As String = "Birth Date"
        Dim parag As Paragraph = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        Dim cell As TableCell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        txt = ": " + userInfoObj(0)("Chartdate")
        parag = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        ' Place of Birth
        txt = "Place of Birth "
        parag = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        txt = userInfoObj(0)("Placename")
        parag = New Paragraph(New Run(": " + txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        GeneralprofileHead.Rows.Add(tblrow)


        tblrow = New TableRow
        ' Time
        txt = "Time "
        parag = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        txt = ": " + userInfoObj(0)("Charttime")
        parag = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        ' Janma Nakshatra
        txt = "Janma Nakshatra "
        parag = New Paragraph(New Run(txt))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        ' The Janma Nakshatra value is taken from the nak_NameFullmoon entry of the first
        ' user-info item.
        Dim nakstr As String = userInfoObj(0)("nak_NameFullmoon")
        parag = New Paragraph(New Run(": " + nakstr))
        parag.FontSize = 16
        parag.Padding = New Thickness(0)
        cell = New TableCell(parag)
        cell.Padding = New Thickness(0)
        tblrow.Cells.Add(cell)

        GeneralprofileHead.Rows.Add(tblrow)


        Return tbl
    End Function
    ''' <summary>
    ''' Produces one row per result item, with the DataKey text in a narrow column and the Values
    ''' text in a wide one.
    ''' </summary>
    Private Function getpdftable_Muhurtam(DisplayTable_Muhurtam) As Table
        Dim tblwidth As Integer = 965
        Dim tbl As New Table()
        Dim tblrow As TableRow
        tbl.BorderThickness = New Thickness(0)
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())

        ' 20% and 80% of 965 give columns of 193 and 772.
        tbl.Columns(0).Width = New GridLength(tblwidth * 20 / 100)
        tbl.Columns(1).Width = New GridLength(tblwidth * 80 / 100)
        tbl.RowGroups.Add(New TableRowGroup())
        Dim generalTG As TableRowGroup = tbl.RowGroups(0)
        tblrow = New TableRow
        Dim hdr() As String = {"DataKey", "Values"}
        ' The parameter is untyped, so Length and both indexers are resolved at run time; an empty
        ' array yields a table with no rows.
        For i As Integer = 0 To DisplayTable_Muhurtam.Length - 1
            tblrow = New TableRow
            For j = 0 To hdr.Length - 1
                Dim txt As String
                ' The column order follows hdr, so the key always goes in the first cell and the
                ' value in the second.
                txt = DisplayTable_Muhurtam(i)(hdr(j)).ToString()
                Dim parag As New Paragraph(New Run(txt))
                parag.FontSize = 16
                parag.Padding = New Thickness(0)
                Dim cell As TableCell = New TableCell(parag)
                cell.Padding = New Thickness(0)
                tblrow.Cells.Add(cell)
            Next
            ' Items 0, 3, 8 and 10 each get a blank full-width row, and because that row is added
            ' before the item's own row, the spacer appears above them and splits the list into
            ' groups.
            If (i = 0 Or i = 3 Or i = 8 Or i = 10) Then
                Dim tblrow2 As New TableRow
                Dim fullcolpara As New Paragraph(New Run(" "))
                fullcolpara.TextAlignment = TextAlignment.Right
                Dim fullcolcell As New TableCell(fullcolpara)
                fullcolcell.BorderBrush = New SolidColorBrush(Colors.Black)
                fullcolcell.BorderThickness = New Thickness(0)
                fullcolcell.ColumnSpan = 2

                tblrow2.Cells.Add(fullcolcell)
                generalTG.Rows.Add(tblrow2)
            End If

            ' Added after any spacer row so that the spacer comes first.
            generalTG.Rows.Add(tblrow)
        Next
        Return tbl
    End Function

    ''' <summary>
    ''' The blocks are appended in order, so the spacer, date, header and report table appear top to
    ''' bottom as written here.
    ''' </summary>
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

        ' The date is written as a two-digit day, an abbreviated month name and a four-digit year,
        ' separated by hyphens.
        txt = "Report Date: " + Date.Now.ToString("dd-MMM-yyyy")
        parah = New Paragraph(New Run(txt))
        parah.TextAlignment = TextAlignment.Right
        parah.FontSize = 16
        parah.Padding = New Thickness(0)
        fdoc.Blocks.Add(parah)

        fdoc.Blocks.Add(getpdftable_headerMuhurtha())  ''Table HEader

        ' PageWidth is a Double and is implicitly converted to the Integer parameter, which sets
        ' the width of the second column.
        fdoc.Blocks.Add(getpdftableMuhurtamreport(fdoc.PageWidth)) ' Table Body


    End Sub


#End Region


End Class
End Namespace
