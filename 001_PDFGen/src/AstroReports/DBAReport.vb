' Builds a WPF flow-document report of Dasa, Bhukti, Antara and Sukshma periods from row
' collections passed to the constructor. DefineBody, called through the base report class, adds a
' spacer paragraph to fdoc and then the table from getpdftableDBAreport. That method lays out a
' bordered two-column outer table with three rows: a title, a full-width grid of Dasa/Bhukti
' blocks, and the Antara table beside the Sukshma table. The builders read the stored collections
' by row position and then by column name, and the Antara header and each Dasa block header also
' read fields from the first row of userInfoObj.
Imports PDFGen.AstroReports
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace AstroReports
Public Class DBAReport
    Inherits AstroReportBase

    ''' <summary>
    ''' Late-bound collection of Dasa/Bhukti rows, read by position, column name and Length. The
    ''' block grouping in Getpdftable_DasaBhukti relies on all rows of one Dasha being next to each
    ''' other.
    ''' </summary>
    Private DasaBhukti_dt
    ''' <summary>
    ''' Antara rows, read through the columns Antara, DStartDt, EndDt and Period.
    ''' </summary>
    Private antara_dt
    ''' <summary>
    ''' Sukshma rows: the first row supplies the running Dasha, Bhukti and Antara names, and the
    ''' last row supplies the Upto date.
    ''' </summary>
    Private sukshma_dt
    Private bgcolor As System.Windows.Media.Color = System.Windows.Media.Colors.White
    Private mylogo_Stringarray() As String = {"♈", "♉", "♊", "♋", "♌", "♍", "♎", "♏", "♐", "♑", "♒", "♓"}
    ''' <summary>
    ''' The parameters are untyped, so every later access to them is late-bound. userInfoObj needs
    ''' at least one row with "dasa" and "Dasaupto" columns, because both are read while the tables
    ''' are built.
    ''' </summary>
    Sub New(ByVal _Userinfodt, _DasaBhukti_dt, _antara_dt, _sukshma_dt)
        MyBase.New()
        ImplementedReportType = "DBA Report"
        userInfoObj = _Userinfodt
        DasaBhukti_dt = _DasaBhukti_dt
        antara_dt = _antara_dt
        sukshma_dt = _sukshma_dt
    End Sub

    ''' <summary>
    ''' With pgwidth 1000, each outer column is 500 wide. The Dasa/Bhukti builder receives CInt(940
    ''' / 3) = 313, and the Antara and Sukshma builders each receive CInt(950 / 2) = 475.
    ''' </summary>
    Public Function getpdftableDBAreport(ByVal pgwidth As Double) As Table

        Dim mainTable As New Table

        Dim col As TableColumn
        col = New TableColumn
        col.Width = New GridLength(pgwidth / 2)
        mainTable.Columns.Add(col)

        col = New TableColumn
        col.Width = New GridLength(pgwidth / 2)
        mainTable.Columns.Add(col)

        ' All rows go into this one row group in the order they are added: title, Dasa/Bhukti
        ' grid, then Antara and Sukshma side by side.
        mainTable.RowGroups.Add(New TableRowGroup())
        mainTable.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        mainTable.BorderThickness = New Thickness(1.0F)
        Dim RG As TableRowGroup = mainTable.RowGroups(0)

        Dim TRow As TableRow

        TRow = New TableRow

        Dim title_para As Paragraph
        title_para = New Paragraph(New Run(" Dasa Bhukti Antara Report"))
        title_para.TextAlignment = TextAlignment.Left
        Dim titlecell = New TableCell(title_para)
        titlecell.ColumnSpan = 2
        titlecell.Padding = New Thickness(5)
        TRow.Cells.Add(titlecell)
        RG.Rows.Add(TRow)

        TRow = New TableRow
        ' The width passed in is a third because each row of the Dasa/Bhukti grid holds three
        ' blocks.
        Dim DasabhuktiCell = New TableCell(Getpdftable_DasaBhukti(DasaBhukti_dt, CInt((pgwidth - 60) / 3)))
        DasabhuktiCell.ColumnSpan = 2
        DasabhuktiCell.Padding = New Thickness(5)
        TRow.Cells.Add(DasabhuktiCell)
        RG.Rows.Add(TRow)

        TRow = New TableRow
        ' The running-period text under this table's heading comes from the Dasaupto field of the
        ' first user-info row, not from the antara rows.
        Dim antarcell = New TableCell(Getdbapdftable_AntarDasa(antara_dt, userInfoObj(0)("Dasaupto"), CInt((pgwidth - 50) / 2)))
        antarcell.ColumnSpan = 1
        antarcell.Padding = New Thickness(5)
        TRow.Cells.Add(antarcell)

        ' This cell keeps the default span of one, so it fills the second outer column next to the
        ' Antara cell.
        Dim sukshmacell = New TableCell(Getpdftable_SukshmaDasa(sukshma_dt, CInt((pgwidth - 50) / 2)))
        sukshmacell.Padding = New Thickness(5)
        TRow.Cells.Add(sukshmacell)
        RG.Rows.Add(TRow)

        Return mainTable

    End Function

    ''' <summary>
    ''' Produces a centred header, a headings row, one row per entry, and then blank rows that bring
    ''' data plus filler to ten rows whenever there are fewer than ten entries. Five columns are
    ''' added, but only the first four get a width, each a quarter of pgwidth (475 gives 118.75).
    ''' </summary>
    Private Function Getpdftable_SukshmaDasa(ByVal sukshmadt As Object, ByVal pgwidth As Integer) As Table
        Dim sukshmatable As New Table

        sukshmatable.RowGroups.Add(New TableRowGroup())
        sukshmatable.Padding = New Thickness(0)
        sukshmatable.Margin = New Thickness(0)

        sukshmatable.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        sukshmatable.BorderThickness = New Thickness(1.0F)
        Dim RG As TableRowGroup = sukshmatable.RowGroups(0)
        Dim heading_arr() As String = {"Dasa", "Bhukti", "Antara", "Sukshma", "From", "To", "Period"}
        sukshmatable.Columns.Add(New TableColumn)
        sukshmatable.Columns.Add(New TableColumn)
        sukshmatable.Columns.Add(New TableColumn)
        sukshmatable.Columns.Add(New TableColumn)
        sukshmatable.Columns.Add(New TableColumn)
        sukshmatable.Columns(0).Width = New GridLength((pgwidth * 25) / 100)
        sukshmatable.Columns(1).Width = New GridLength((pgwidth * 25) / 100)
        sukshmatable.Columns(2).Width = New GridLength((pgwidth * 25) / 100)
        sukshmatable.Columns(3).Width = New GridLength((pgwidth * 25) / 100)

        Dim TRow As TableRow
        TRow = New TableRow

        ' Reads both the first and the last element, so the collection must hold at least one row.
        Dim upToString As String = sukshmadt(0)("Dasha") + " : " + sukshmadt(0)("Bhukti") + " : " + sukshmadt(0)("Antara") + vbTab + " Upto: " & sukshmadt(sukshmadt.length - 1)("EndDt").ToString
        Dim para = New Paragraph(New Run("Running Dasa / Bhukti / Antara : " & vbCrLf & upToString))
        para.TextAlignment = TextAlignment.Center
        para.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        para.FontSize = 16
        para.Padding = New Thickness(0)
        para.Margin = New Thickness(0)
        Dim cell = New TableCell(para)
        cell.ColumnSpan = 4
        cell.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        cell.BorderThickness = New Thickness(0, 0, 0, 1.0F)

        TRow.Cells.Add(cell)
        RG.Rows.Add(TRow)

        TRow = New TableRow
        ' Starting at index 3 skips Dasa, Bhukti and Antara, which the header shows once, leaving
        ' Sukshma, From, To and Period.
        For j As Integer = 3 To heading_arr.Length - 1
            Dim txt As String = heading_arr(j)
            Dim para1 = New Paragraph(New Run(txt))
            para1.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            para1.FontSize = 16
            para1.FontWeight = FontWeights.Bold
            para1.Padding = New Thickness(2, 2, 2, 2)
            Dim cell1 = New TableCell(para1)
            TRow.Cells.Add(cell1)
        Next
        RG.Rows.Add(TRow)

        Dim sukshmadt_arr() As String = {"Dasha", "Bhukti", "Antara", "Sukshma", "StartDt", "EndDt", "Period"}

        For i As Integer = 0 To sukshmadt.Length - 1
            TRow = New TableRow
            ' Uses the same index range as the headings; here the From and To columns read StartDt
            ' and EndDt.
            For j As Integer = 3 To sukshmadt_arr.Length - 1
                Dim txt As String = sukshmadt(i)(sukshmadt_arr(j)).ToString
                Dim para1 = New Paragraph(New Run(txt))
                para1.Padding = New Thickness(2, 2, 2, 0)
                Dim cell1 = New TableCell(para1)
                TRow.Cells.Add(cell1)
            Next
            RG.Rows.Add(TRow)
        Next

        ' Runs 10 - Length times: with 7 rows, i goes from 0 to 2 and adds 3 blank rows. With 10
        ' or more rows the upper bound is below zero and nothing is added. Because the Antara
        ' table pads the same way, both side-by-side tables reach the same row count when both are
        ' short.
        For i As Integer = 0 To 9 - sukshmadt.Length
            TRow = New TableRow
            Dim para1 = New Paragraph(New Run("  "))
            para1.Padding = New Thickness(2, 2, 2, 0)
            TRow.Cells.Add(New TableCell(para1))
            RG.Rows.Add(TRow)
        Next

        Return sukshmatable
    End Function

    ''' <summary>
    ''' Same layout as the Sukshma table but with one fewer leading key. balanceperiod is shown
    ''' verbatim under the heading.
    ''' </summary>
    Private Function Getdbapdftable_AntarDasa(ByVal antaradt As Object, ByVal balanceperiod As String, ByVal pgwidth As Integer) As Table
        Dim antaratable As New Table

        antaratable.RowGroups.Add(New TableRowGroup())
        antaratable.Padding = New Thickness(0)
        antaratable.Margin = New Thickness(0)

        antaratable.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        antaratable.BorderThickness = New Thickness(1.0F)
        Dim RG As TableRowGroup = antaratable.RowGroups(0)
        Dim heading_arr() As String = {"Dasa", "Bhukti", "Antara", "From", "To", "Period"}
        antaratable.Columns.Add(New TableColumn)
        antaratable.Columns.Add(New TableColumn)
        antaratable.Columns.Add(New TableColumn)
        antaratable.Columns.Add(New TableColumn)
        antaratable.Columns(0).Width = New GridLength((pgwidth * 25) / 100)
        antaratable.Columns(1).Width = New GridLength((pgwidth * 25) / 100)
        antaratable.Columns(2).Width = New GridLength((pgwidth * 25) / 100)
        antaratable.Columns(3).Width = New GridLength((pgwidth * 25) / 100)

        Dim TRow As TableRow
        TRow = New TableRow

        Dim para = New Paragraph(New Run("Running Dasa / Bhukti" & vbCrLf & balanceperiod))

        para.TextAlignment = TextAlignment.Center
        para.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        para.FontSize = 16
        para.Padding = New Thickness(0)
        para.Margin = New Thickness(0)
        Dim cell = New TableCell(para)
        cell.ColumnSpan = 4
        cell.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        cell.BorderThickness = New Thickness(0, 0, 0, 1.0F)

        TRow.Cells.Add(cell)
        RG.Rows.Add(TRow)

        TRow = New TableRow
        ' Starting at index 2 leaves Antara, From, To and Period as the four headings.
        For j As Integer = 2 To heading_arr.Length - 1
            Dim txt As String = heading_arr(j)
            Dim para1 = New Paragraph(New Run(txt))
            para1.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            para1.FontWeight = FontWeights.Bold
            para1.FontSize = 16
            para1.Padding = New Thickness(2, 2, 2, 2)
            Dim cell1 = New TableCell(para1)
            TRow.Cells.Add(cell1)
        Next
        RG.Rows.Add(TRow)

        ' Antara rows name their start column DStartDt, unlike StartDt in the sukshma rows.
        Dim antaradt_arr() As String = {"Dasha", "Bhukti", "Antara", "DStartDt", "EndDt", "Period"}

        For i As Integer = 0 To antaradt.Length - 1
            TRow = New TableRow
            For j As Integer = 2 To antaradt_arr.Length - 1
                Dim txt As String = antaradt(i)(antaradt_arr(j)).ToString
                Dim para1 = New Paragraph(New Run(txt))
                para1.Padding = New Thickness(2, 2, 2, 0)
                Dim cell1 = New TableCell(para1)
                TRow.Cells.Add(cell1)
            Next
            RG.Rows.Add(TRow)
        Next

        ' Pads to ten rows exactly as the Sukshma table does.
        For i As Integer = 0 To 9 - antaradt.length
            TRow = New TableRow
            Dim para1 = New Paragraph(New Run("  "))
            para1.Padding = New Thickness(2, 2, 2, 0)
            TRow.Cells.Add(New TableCell(para1))
            RG.Rows.Add(TRow)
        Next

        Return antaratable

    End Function

    ''' <summary>
    ''' Lays out at most 4 rows of 3 blocks, one block per Dasha. Each block is an inner table with
    ''' a header line, a headings row and nine body rows. rowindex marks the first data row of the
    ''' current block and cellindex its last. The first block's end is found by scanning for a
    ''' change of Dasha, and each later block is taken to be nine rows. No return type is declared,
    ''' so the result is typed Object, and the caller hands it to TableCell late-bound.
    ''' </summary>
    Private Function Getpdftable_DasaBhukti(ByVal DasaBhuktidt As Object, ByVal pagewidth As Integer)

        'table
        Dim DasaBhuktitable As New Table
        DasaBhuktitable.RowGroups.Add(New TableRowGroup())
        ' Any exception is caught and ignored, and the table built so far is returned. For
        ' example, the scan below indexes past the end when a collection shorter than ten rows
        ' holds only one Dasha.
        Try

            DasaBhuktitable.Padding = New Thickness(2)
            DasaBhuktitable.Margin = New Thickness(2)
            Dim DasaBhuktiRG As TableRowGroup = DasaBhuktitable.RowGroups(0)

            Dim DasaBhuktiTR As TableRow

            Dim r1 As String
            Dim rowindex As Integer = 0
            Dim cellindex As Integer = 0

            r1 = DasaBhuktidt(0)("Dasha").ToString
            cellindex = 0

            ' Example: if rows 0–3 share the first Dasha and row 4 differs, cellindex becomes 3,
            ' so the first block covers rows 0 to 3. If all ten scanned rows match, cellindex
            ' stays 0.
            For i As Integer = 0 To 9
                Dim r2 As String = DasaBhuktidt(i)("Dasha").ToString
                If r1 <> r2 Then
                    cellindex = i - 1
                    Exit For
                End If
            Next
            ' Both loops stop as soon as rowindex passes the last data row, so trailing grid rows
            ' and cells are simply not created.
            For j As Integer = 0 To 3
                If rowindex >= DasaBhuktidt.Length Then
                    Exit For
                End If
                DasaBhuktiTR = New TableRow
                For i As Integer = 0 To 2
                    If (rowindex >= DasaBhuktidt.Length) Then
                        Exit For
                    End If
                    Dim DasaBhukti_inner_table As New Table
                    DasaBhukti_inner_table.RowGroups.Add(New TableRowGroup())
                    DasaBhukti_inner_table.Padding = New Thickness(0)
                    DasaBhukti_inner_table.Margin = New Thickness(0)
                    DasaBhukti_inner_table.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    DasaBhukti_inner_table.BorderThickness = New Thickness(1, 1, 1, 1)
                    Dim heading_dasa_arr() As String = {"Bhukti", "From", "To", "Period"}
                    Dim DasaBhuktiRG1 As TableRowGroup = DasaBhukti_inner_table.RowGroups(0)
                    ' Six columns are added, and the first four each get a quarter of pagewidth
                    ' (313 gives 78.25).
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns.Add(New TableColumn)
                    DasaBhukti_inner_table.Columns(0).Width = New GridLength((pagewidth * 25) / 100)
                    DasaBhukti_inner_table.Columns(1).Width = New GridLength((pagewidth * 25) / 100)
                    DasaBhukti_inner_table.Columns(2).Width = New GridLength((pagewidth * 25) / 100)
                    DasaBhukti_inner_table.Columns(3).Width = New GridLength((pagewidth * 25) / 100)

                    Dim DasaBhuktiTR1 = New TableRow
                    ' The block header begins with the "dasa" field of the first user-info row,
                    ' followed by this block's Dasha name in bold.
                    Dim textdasa As String = " " + userInfoObj(0)("dasa") + " : "
                    Dim para As Paragraph
                    para = New Paragraph(New Run(textdasa))
                    para.TextAlignment = TextAlignment.Center
                    Dim cell_dasa1 = New TableCell(para)
                    cell_dasa1.ColumnSpan = 1
                    cell_dasa1.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    cell_dasa1.BorderThickness = New Thickness(0, 0, 0, 1)
                    DasaBhuktiTR1.Cells.Add(cell_dasa1)

                    textdasa = DasaBhuktidt(rowindex)("Dasha").ToString()
                    para = New Paragraph(New Run(textdasa))
                    para.FontWeight = FontWeights.Bold
                    cell_dasa1 = New TableCell(para)
                    cell_dasa1.ColumnSpan = 1
                    cell_dasa1.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    cell_dasa1.BorderThickness = New Thickness(0, 0, 0, 1)
                    DasaBhuktiTR1.Cells.Add(cell_dasa1)

                    ' The end date comes from row cellindex, clamped to the last row. As a result,
                    ' a final block that runs out of data still shows an existing End Date.
                    cell_dasa1 = New TableCell(New Paragraph(New Run(" Upto: " _
                                                            & DasaBhuktidt(IIf(DasaBhuktidt.Length - 1 > cellindex, cellindex, DasaBhuktidt.Length - 1))("End Date").ToString())))
                    cell_dasa1.ColumnSpan = 3
                    cell_dasa1.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    cell_dasa1.BorderThickness = New Thickness(0, 0, 0, 1)
                    DasaBhuktiTR1.Cells.Add(cell_dasa1)

                    DasaBhuktiRG1.Rows.Add(DasaBhuktiTR1)

                    DasaBhuktiTR1 = New TableRow

                    For k As Integer = 0 To heading_dasa_arr.Length - 1
                        Dim txt As String = heading_dasa_arr(k)
                        Dim para1 = New Paragraph(New Run(txt))
                        para1.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
                        para1.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                        para1.FontSize = 16
                        para1.FontWeight = FontWeights.Bold
                        para1.Padding = New Thickness(2)
                        Dim headcell = New TableCell(para1)
                        DasaBhuktiTR1.Cells.Add(headcell)
                    Next

                    DasaBhuktiRG1.Rows.Add(DasaBhuktiTR1)

                    Dim DasaBhuktidt_arr() As String = {"dasa_bhukti_ID", "status", "Dasha", "Bhukti", "Start Date", "End Date", "Period"}

                    ' Each data row shows keys 3 to 6, that is Bhukti, Start Date, End Date and
                    ' Period.
                    For k As Integer = rowindex To cellindex
                        ' Data that ends partway through the last dasa ends the block at its last
                        ' row; the block is then padded and added like the others.
                        If k = DasaBhuktidt.Length() Then
                            cellindex = k - 1
                            Exit For
                        End If
                        Dim DasaBhuktiDataTR = New TableRow
                        For m As Integer = 3 To DasaBhuktidt_arr.Length - 1
                            Dim txt_dt As String = DasaBhuktidt(k)(DasaBhuktidt_arr(m)).ToString
                            Dim para2 As Paragraph
                            para2 = New Paragraph(New Run(txt_dt))
                            para2.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                            para2.FontSize = 12
                            para2.Padding = New Thickness(2)
                            Dim cell As New TableCell(para2)
                            DasaBhuktiDataTR.Cells.Add(cell)
                        Next
                        DasaBhuktiRG1.Rows.Add(DasaBhuktiDataTR)
                    Next

                    ' Pads every block to nine body rows. Rows 0–3 give 8 - 3 + 0 = 5 filler rows,
                    ' and 4 + 5 = 9. A full block such as rows 4–12 gives 12 - 4 = 8 and gets no
                    ' filler.
                    If cellindex - rowindex < 8 Then
                        Dim extrarow As Integer = 8 - cellindex + rowindex
                        For k As Integer = 1 To extrarow
                            Dim DasaBhuktiTR2 = New TableRow
                            Dim dasacell_extra As TableCell = New TableCell(New Paragraph(New Run(" ")))
                            DasaBhuktiTR2.Cells.Add(dasacell_extra)
                            DasaBhuktiRG1.Rows.Add(DasaBhuktiTR2)
                        Next
                    End If

                    ' The next block starts right after this one and is assumed to span nine rows:
                    ' after rows 0–3, rowindex becomes 4 and cellindex becomes 12.
                    rowindex = cellindex + 1
                    cellindex += 9
                    Dim cell1 = New TableCell(DasaBhukti_inner_table)
                    DasaBhuktiTR.Cells.Add(cell1)
                Next
                DasaBhuktiRG.Rows.Add(DasaBhuktiTR)
            Next

        Catch ex As Exception

        End Try

        Return DasaBhuktitable

    End Function

    ''' <summary>
    ''' Passes a constant width of 1000, which drives every column width computed in the builders.
    ''' The leading paragraph holds only a space and acts as a spacer above the table.
    ''' </summary>
    Protected Overrides Sub DefineBody()
        Dim TText As String = " "
        Dim p = New Paragraph(New Run(TText))
        p.Padding = New Thickness(2)
        p.Margin = New Thickness(2)
        p.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
        p.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        p.TextAlignment = TextAlignment.Left
        p.FontSize = 14
        fdoc.Blocks.Add(p)
        fdoc.Blocks.Add(getpdftableDBAreport(1000))

    End Sub
End Class
End Namespace
