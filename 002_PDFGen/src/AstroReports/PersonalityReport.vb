' Builds the body of a personality report as one bordered WPF flow-document table, which is added
' to the inherited fdoc. The constructor stores the user data, the personality data and the chart
' image stream. DefineBody sets the Tahoma font and passes the page width to the table builder.
' The table has four rows: a title with the date, a chart-information header, the chart image
' beside a user-information table, and the personality content spanning both columns.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Web.Script.Serialization
Imports System.IO
Imports System

Namespace AstroReports
Public Class PersonalityReport
    Inherits AstroReportBase
    ''' <summary>
    ''' Kept as a late-bound Object and passed unchanged to getAllPersonality when the last row is
    ''' built.
    ''' </summary>
    Private PersonalityObj As Object
    Private mylogo_Stringarray() As String = {"♈", "♉", "♊", "♋", "♌", "♍", "♎", "♏", "♐", "♑", "♒", "♓"}

    ''' <summary>
    ''' Fills the inherited fields userInfoObj and img64. The image stream is only decoded later,
    ''' when the table is built, so it must hold a readable picture by then.
    ''' </summary>
    Public Sub New(_userinfoJson As Object, _PersonalityObj As Object, _img64 As MemoryStream)
        userInfoObj = _userinfoJson
        PersonalityObj = _PersonalityObj
        img64 = _img64
        ImplementedReportType = "Personality Report"
    End Sub
    ''' <summary>
    ''' Makes two columns: a fixed 620 for the chart and pgwidth - 750 for the side panel, so the
    ''' table is pgwidth - 130 wide in total. A page width of 1200 gives columns of 620 and 450. A
    ''' page narrower than 750 gives a negative width, which GridLength rejects with an exception.
    ''' </summary>
    Private Function getpdftablePersonalityreport(pgwidth As Double) As Table

        Dim table As New Table
        Dim tablecolumn As New TableColumn
        tablecolumn.Width = New GridLength(620)
        table.Columns.Add(tablecolumn)

        tablecolumn = New TableColumn
        tablecolumn.Width = New GridLength(pgwidth - 750)
        table.Columns.Add(tablecolumn)

        ' Every row goes into this single row group, which is read back below as RowGroups(0).
        table.RowGroups.Add(New TableRowGroup)
        table.BorderBrush = New SolidColorBrush(Colors.Black)
        table.BorderThickness = New Thickness(1)

        Dim tablerowgroup = table.RowGroups(0)
        Dim tablerow = New TableRow
        Dim tableparagraph As New Paragraph(New Run("Personality Report"))
        tableparagraph.Padding = New Thickness(2, 4, 2, 4)
        Dim tablecell As New TableCell(tableparagraph)

        tablerow.Cells.Add(tablecell)

        ' The month abbreviation follows the current culture, because ToString is given no format
        ' provider.
        tableparagraph = New Paragraph(New Run("Report Dt:" + DateTime.Now.ToString("dd-MMM-yyyy")))
        tableparagraph.TextAlignment = TextAlignment.Right
        tableparagraph.Padding = New Thickness(2, 4, 2, 4)
        tablecell = New TableCell(tableparagraph)
        tablerow.Cells.Add(tablecell)

        tablerowgroup.Rows.Add(tablerow)

        tablerow = New TableRow

        ' This empty cell fills the first column, so the header text sits over the right-hand
        ' column.
        tableparagraph = New Paragraph(New Run(""))
        tableparagraph.TextAlignment = TextAlignment.Center
        tableparagraph.Foreground = New SolidColorBrush(Colors.Black)
        tableparagraph.FontFamily = New FontFamily("Tahoma")
        tableparagraph.Padding = New Thickness(5)
        tableparagraph.FontSize = 16
        tablecell = New TableCell(tableparagraph)
        tablecell.BorderBrush = New SolidColorBrush(Colors.Black)
        tablecell.BorderThickness = New Thickness(1, 1, 1, 1)
        tablerow.Cells.Add(tablecell)

        tableparagraph = New Paragraph(New Run(" Chart Information  "))
        tableparagraph.TextAlignment = TextAlignment.Center
        tableparagraph.Foreground = New SolidColorBrush(Colors.Black)
        tableparagraph.FontFamily = New FontFamily("Tahoma")
        tableparagraph.FontSize = 16
        tableparagraph.Padding = New Thickness(5)
        tablecell = New TableCell(tableparagraph)
        tablecell.BorderBrush = New SolidColorBrush(Colors.Black)
        tablecell.BorderThickness = New Thickness(1, 1, 1, 1)
        tablerow.Cells.Add(tablecell)


        tablerowgroup.Rows.Add(tablerow)

        Dim wimage As New Image()
        Dim bitmapimage As New BitmapImage
        bitmapimage.BeginInit()
        ' Rewinds the stream so decoding starts at the first byte. Without this, a stream that was
        ' just written or read would have its position at the end.
        img64.Seek(0, SeekOrigin.Begin)
        bitmapimage.StreamSource = img64
        bitmapimage.EndInit()

        wimage.Source = bitmapimage
        wimage.Width = 550
        wimage.Height = 420
        ' Fill stretches the picture to exactly 550 by 420 and does not keep its own aspect ratio.
        ' The 550 width plus the 5-unit right margin stays inside the 620 column.
        wimage.Stretch = Stretch.Fill

        wimage.Margin = New Thickness(0, 5, 5, 0)

        Dim BlkUI As New BlockUIContainer
        BlkUI.Child = wimage


        tablecell = New TableCell(BlkUI)
        tablecell.BorderBrush = New SolidColorBrush(Colors.Black)
        tablecell.Padding = New Thickness(0, 0, 0, 0)

        tablerow = New TableRow()
        tablerow.Cells.Add(tablecell)


        Dim tableUserinfo As Table
        ' Gets the same width as the second column, so the nested user table lines up with it.
        tableUserinfo = getpdftable_Userinfo(pgwidth - 750)

        tablecell = New TableCell(tableUserinfo)

        tablecell.Padding = New Thickness(2)

        tablerow.Cells.Add(tablecell)
        tablerowgroup.Rows.Add(tablerow)

        '--------------Personality Report-----
        tablerow = New TableRow
        ' The personality content spans both columns, and only a top border separates it from the
        ' chart row.
        tablecell = New TableCell(getAllPersonality(PersonalityObj))
        tablecell.ColumnSpan = 2
        tablecell.Padding = New Thickness(2)

        tablecell.BorderBrush = New SolidColorBrush(Colors.Black)
        tablecell.BorderThickness = New Thickness(0, 1, 0, 0)

        tablerow.Cells.Add(tablecell)
        tablerowgroup.Rows.Add(tablerow)

        Return table

    End Function


    Protected Overrides Sub DefineBody()
        fdoc.FontFamily = New FontFamily("Tahoma")
        Dim tblpg As Table
        ' PageWidth sets both column widths, so it must be at least 750.
        tblpg = getpdftablePersonalityreport(fdoc.PageWidth)
        fdoc.Blocks.Add(tblpg)
    End Sub

End Class
End Namespace
