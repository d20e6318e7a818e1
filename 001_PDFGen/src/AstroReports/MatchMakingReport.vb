' Builds a two-person match report as a WPF flow-document table and adds it to the document body
' that the base report class exposes as fdoc. The constructor stores two chart sources, a notes
' string and a list of image streams; nothing is rendered until DefineBody runs. DefineBody adds a
' spacer paragraph and then the table from getpdftable_Matchreport. That table places each
' person's chart image beside a details table that getpdftable_matchinfo fills from row 0 of that
' person's source. Stream 0 goes with the match-for person and stream 1 with the prospect, so the
' list must hold at least two streams.
#Region "Imports "
Imports System.Windows.Documents
Imports System.IO
Imports System.Windows.Xps.XpsDocumentWriter
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Markup
Imports System.Windows.Xps.Serialization
Imports System.Windows
Imports System.Windows.Media
Imports System.Drawing
#End Region

#Region " PDF Converter and PDF Background Worker Classes "
Namespace AstroReports
Public Class MatchMakingReport
    Inherits AstroReportBase
    ''' <summary>
    ''' Declared without a type, so both are Object and every (0).Item("...") access on them is
    ''' late-bound; each source must expose a first row with the column names read below.
    ''' </summary>
    Dim MatchforDT, ProspectDT ' As DataTable
    ''' <summary>
    ''' Read by position only: item 0 is the match-for chart image and item 1 is the prospect's; any
    ''' further items are ignored.
    ''' </summary>
    Dim lstbmpimg64 As List(Of MemoryStream)
    Dim matchnotes As String

    ''' <summary>
    ''' Parameters are untyped, so any object can be passed; a wrong shape only fails later, when
    ''' the report body is built.
    ''' </summary>
    Public Sub New(ByVal _MatchforDT, ByVal _ProspectDT, ByVal _matchnotes, ByVal _lstbmpimg64)
        Me.ImplementedReportType = "Match Report"
        Me.MatchforDT = _MatchforDT
        ' The match-for source doubles as the base class's user-info object, so the same row data
        ' also feeds whatever the base reads from userInfoObj.
        Me.userInfoObj = _MatchforDT
        Me.ProspectDT = _ProspectDT
        Me.matchnotes = _matchnotes
        Me.lstbmpimg64 = _lstbmpimg64
    End Sub

    ''' <summary>
    ''' Returns a two-column outer table with these rows in order: title and date; match-for
    ''' heading; match-for image and details; prospect heading; prospect image and details; notes
    ''' heading; notes text; and an extra spacer row only when the notes are empty.
    ''' </summary>
    Private Function getpdftable_Matchreport(ByVal pgwidth As Integer) As Table
        Dim table As New Table

        'add columns

        '.............................. 
        Dim newcolumn As New _
        TableColumn
        ' The fixed 620-unit left column fits the 600-wide images plus their 5-unit right margin.
        newcolumn.Width = New GridLength(620)
        table.Columns.Add(newcolumn)

        newcolumn = New _
        TableColumn
        ' The right column takes what remains after 750 is reserved, e.g. pgwidth 1200 gives 450;
        ' a page narrower than 750 would give a negative width.
        newcolumn.Width = New GridLength(pgwidth - 750)
        table.Columns.Add(newcolumn)

        '-------------------------------------------------------------
        '   Create and add header and body to table
        '-------------------------------------------------------------
        table.RowGroups.Add(
        New TableRowGroup())

        table.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        table.BorderThickness = New Thickness(1)
        table.Padding = New Thickness(2, 1, 2, 1)
        table.Margin = New Thickness(2, 1, 2, 1)

        ' Every row of the report goes into this single row group.
        Dim hdrrowgrp As TableRowGroup = table.RowGroups(0)

        Dim hdrrow As TableRow
        Dim hdrpara As Paragraph
        Dim hdrcell As TableCell


        hdrrow = New TableRow

        ' Add values to cells - left cell
        hdrpara = New Paragraph(New Run("Match Report"))
        hdrpara.FontSize = 20
        hdrpara.Padding = New Thickness(5)
        hdrpara.Margin = New Thickness(2)

        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0, 0, 0, 1)
        hdrrow.Cells.Add(hdrcell)

        ' Add values to cells - right cell
        hdrpara = New Paragraph(New Run("Report Date " & date.Now.ToString("dd-MMM-yyyy")))

        ' The right header cell shows today's date in dd-MMM-yyyy form, with the month
        ' abbreviation taken from the current culture.
        hdrpara.TextAlignment = TextAlignment.Right
        hdrpara.Padding = New Thickness(2, 1, 2, 1)
        hdrpara.Margin = New Thickness(1)

        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0, 0, 0, 1)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)


        '-----------------------------------------------------------------
        ' End Header and add table data body
        '-----------------------------------------------------------------
        hdrrow = New TableRow

        ' Add values to cells -

        hdrpara = New Paragraph(New Run("Match For: " + MatchforDT(0).Item("ClientName")))
        ' The name comes from row 0's ClientName; an empty source has no guard and fails at index
        ' 0.
        hdrpara.TextAlignment = TextAlignment.Center
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.Padding = New Thickness(2)
        hdrpara.FontSize = 16
        hdrpara.FontWeight = FontWeights.Bold


        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(" Chart Information  "))

        hdrpara.TextAlignment = TextAlignment.Center
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.FontSize = 20
        hdrpara.Padding = New Thickness(2)

        hdrcell = New TableCell(hdrpara)
        ' Set after the paragraph is wrapped in the cell, yet still applied, because the cell
        ' holds this same Paragraph object.
        hdrpara.FontWeight = FontWeights.Bold

        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        ' The first stream becomes the match-for image; this block is repeated below for the
        ' prospect using index 1.
        Dim img As New Controls.Image
        Dim bmpimg2 As New Media.Imaging.BitmapImage
        Dim ms = lstbmpimg64.Item(0)
        bmpimg2.BeginInit()
        ' BitmapImage reads from the stream's current position, so rewinding lets a stream that
        ' was already written or read be decoded from its start.
        ms.Seek(0, IO.SeekOrigin.Begin)
        bmpimg2.StreamSource = ms
        bmpimg2.EndInit()
        img.Source = bmpimg2
        ' Fill stretches to exactly 600x420 and ignores the source's aspect ratio.
        img.Width = 600
        img.Height = 420
        img.Stretch = Media.Stretch.Fill
        img.Margin = New Thickness(0, 5, 5, 0)

        Dim tbcont As New BlockUIContainer
        tbcont.Child = img

        hdrcell = New TableCell(tbcont)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.Padding = New Thickness(0, 0, 0, 0)


        ' This row pairs the image cell on the left with the details table on the right, matching
        ' the two outer columns.
        hdrrow = New TableRow
        hdrrow.Cells.Add(hdrcell)


        ' Sized with the same pgwidth - 750 as the right column, so the nested table's two columns
        ' add up to that cell's width.
        Dim sourcetbl As Table = getpdftable_matchinfo(pgwidth - 750, MatchforDT)
        sourcetbl.BorderThickness = New Thickness(0)
        sourcetbl.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)

        hdrcell = New TableCell(sourcetbl)
        hdrcell.Padding = New Thickness(2, 0, 2, 2)

        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Prospect : " + ProspectDT(0).Item("ClientName")))
        hdrpara.TextAlignment = TextAlignment.Center
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.Padding = New Thickness(2)
        hdrpara.FontSize = 16
        hdrpara.FontWeight = FontWeights.Bold


        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(" Chart Information  "))

        hdrpara.TextAlignment = TextAlignment.Center
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.FontSize = 20
        hdrpara.Padding = New Thickness(2)
        hdrpara.FontWeight = FontWeights.Bold

        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        ' Same image steps as above, but using stream index 1, so a list with fewer than two
        ' streams fails here.
        img = New Controls.Image
        bmpimg2 = New Media.Imaging.BitmapImage
        ms = lstbmpimg64.Item(1)
        bmpimg2.BeginInit()
        ms.Seek(0, IO.SeekOrigin.Begin)
        bmpimg2.StreamSource = ms
        bmpimg2.EndInit()
        img.Source = bmpimg2
        img.Width = 600
        img.Height = 420
        img.Stretch = Media.Stretch.Fill
        img.Margin = New Thickness(0, 5, 5, 0)

        tbcont = New BlockUIContainer
        tbcont.Child = img

        hdrcell = New TableCell(tbcont)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.Padding = New Thickness(0, 0, 0, 0)


        hdrrow = New TableRow
        hdrrow.Cells.Add(hdrcell)


        ' The prospect's details use the same layout as the match-for details, so both halves line
        ' up.
        sourcetbl = getpdftable_matchinfo(pgwidth - 750, ProspectDT)
        sourcetbl.BorderThickness = New Thickness(0)
        sourcetbl.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)

        hdrcell = New TableCell(sourcetbl)
        hdrcell.Padding = New Thickness(2)


        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("MatchMaking Notes :"))
        hdrpara.TextAlignment = TextAlignment.Left
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.FontSize = 20
        hdrpara.Padding = New Thickness(2)
        hdrpara.FontWeight = FontWeights.Bold

        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        ' Spanning both columns lets the notes heading run the full table width.
        hdrcell.ColumnSpan = 2
        hdrcell.Padding = New Thickness(2, 0, 2, 2)

        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run(matchnotes))
        ' The notes text also spans both columns, and justify spreads each wrapped line across
        ' that width.
        hdrpara.TextAlignment = TextAlignment.Justify
        hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        hdrpara.FontSize = 20
        hdrpara.Padding = New Thickness(2)
        hdrcell = New TableCell(hdrpara)
        hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
        hdrcell.BorderThickness = New Thickness(0)
        hdrcell.ColumnSpan = 2
        hdrcell.Padding = New Thickness(2, 0, 2, 2)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        ' VB's string = treats Nothing as equal to "", so a missing or empty note adds this extra
        ' blank row; its 250-unit bottom padding keeps empty vertical space below the notes
        ' heading.
        If matchnotes = "" Then
            hdrrow = New TableRow
            hdrpara = New Paragraph(New Run(matchnotes))
            hdrpara.TextAlignment = TextAlignment.Justify
            hdrpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            hdrpara.FontSize = 20
            hdrpara.Padding = New Thickness(2)
            hdrcell = New TableCell(hdrpara)
            hdrcell.BorderBrush = New SolidColorBrush(Windows.Media.Colors.Black)
            hdrcell.BorderThickness = New Thickness(0)
            hdrcell.ColumnSpan = 2
            hdrcell.Padding = New Thickness(2, 0, 2, 250)
            hdrrow.Cells.Add(hdrcell)
            hdrrowgrp.Rows.Add(hdrrow)
        End If
        Return table
    End Function




    ''' <summary>
    ''' Returns a label/value table with one row per chart field, all taken from row 0 of the given
    ''' source; each value is prefixed with ": " so the colons line up after the fixed-width labels.
    ''' </summary>
    Private Function getpdftable_matchinfo(ByVal pgwidth As Decimal, ByVal _sourcedt As Object) As Table
        Dim table As New Table

        'add columns
        '.............................. 
        Dim newcolumn As New _
        TableColumn
        ' Labels get a fixed 150 units, and values take the rest, e.g. pgwidth 450 leaves 300 for
        ' values.
        newcolumn.Width = New GridLength(150)
        table.Columns.Add(newcolumn)

        newcolumn = New _
        TableColumn
        newcolumn.Width = New GridLength(pgwidth - 150)
        table.Columns.Add(newcolumn)

        '-------------------------------------------------------------
        '   Create and add header and body to table
        '-------------------------------------------------------------
        table.RowGroups.Add(
        New TableRowGroup())

        Dim hdrrowgrp As TableRowGroup = table.RowGroups(0)

        Dim hdrrow As TableRow
        Dim hdrpara As Paragraph
        Dim hdrcell As TableCell
        ' Shared top and bottom padding for every cell, which keeps the rows tightly spaced.
        Dim v As Decimal = 1

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Name of the Client"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        ' Values are read late-bound by column name, so a missing column raises an error at run
        ' time rather than at compile time.
        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("ClientName")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Chart No."))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        ' VB evaluates + before &, so ChartType, "-" and ChartID are joined first and then the ":
        ' " prefix is added.
        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("ChartType") + "-" + _sourcedt(0).Item("ChartID")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Method of Prediction"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        Dim vedicstr As String = ""
        ' Only method "1" gets a house-type suffix; for any other method vedicstr stays "", and
        ' the line ends with just a trailing space.
        If _sourcedt(0).Item("ChartMethod").ToString = "1" Then
            ' IIf evaluates both vedicHouseType(0) and vedicHouseType(1) before choosing; a true
            ' IsBhavaMadhya selects index 0, so method "1" with IsBhavaMadhya True prints ": " &
            ' MethodofPrediction(1) & " " & vedicHouseType(0).
            vedicstr = IIf(_sourcedt(0).Item("IsBhavaMadhya"), vedicHouseType(0), vedicHouseType(1))
        End If
        hdrpara = New Paragraph(New Run(": " & MethodofPrediction(_sourcedt(0).Item("ChartMethod")) & " " & vedicstr))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)


        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Chart Date"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Chartdate")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Chart Time"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Charttime")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Gender"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Gender")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Chart Place"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Placename")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Latitude"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("latNews")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Longitude"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("longNews")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Day"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Chartday")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Ascendent/Janma Lagna"))
        hdrcell = New TableCell(hdrpara)
        hdrrow.Cells.Add(hdrcell)
        ' The padding is set after the cell is added to the row, which works because the row holds
        ' the same cell object.
        hdrcell.Padding = New Thickness(0, v, 0, v)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("rasi_NameFullAsc")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Rasi"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("rasi_NameFullmoon")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Nakshatra"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        ' The value is converted to String when it is stored here, before the ": " prefix is
        ' added.
        Dim nakstr As String = _sourcedt(0).Item("nak_NameFullmoon")
        hdrpara = New Paragraph(New Run(": " & nakstr))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Tithi"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        ' Unlike the other rows, this one joins with +, which under late binding concatenates when
        ' both operands are strings.
        hdrpara = New Paragraph(New Run(": " + _sourcedt(0).Item("Tithi")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Yoga"))

        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Yoga")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        hdrrow = New TableRow
        hdrpara = New Paragraph(New Run("Ayanamsha"))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)

        hdrpara = New Paragraph(New Run(": " & _sourcedt(0).Item("Ayanamsha")))
        hdrcell = New TableCell(hdrpara)
        hdrcell.Padding = New Thickness(0, v, 0, v)
        hdrrow.Cells.Add(hdrcell)
        hdrrowgrp.Rows.Add(hdrrow)

        Return table
    End Function
    ''' <summary>
    ''' Overrides the base class's body hook; it relies on fdoc already existing and having a
    ''' PageWidth when it is called.
    ''' </summary>
    Protected Overrides Sub DefineBody()
        ' Two spaces give the spacer paragraph some content, so its padding and margin take up
        ' space above the table.
        Dim lineText As String = "  "
        ' Create paragraph with text         
        Dim graphpara = New Paragraph(New Run(lineText))
        graphpara.Padding = New Thickness(4)
        graphpara.Margin = New Thickness(2)
        graphpara.Foreground = New SolidColorBrush(Windows.Media.Colors.Black)
        graphpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
        graphpara.TextAlignment = TextAlignment.Left
        graphpara.FontSize = 14
        Me.fdoc.Blocks.Add(graphpara)

        ' PageWidth is a Double and is narrowed to the Integer parameter, so a width of 1200.4
        ' becomes 1200, which gives a right column of 450.
        Me.fdoc.Blocks.Add(getpdftable_Matchreport(fdoc.PageWidth))


    End Sub


End Class


End Namespace
#End Region
