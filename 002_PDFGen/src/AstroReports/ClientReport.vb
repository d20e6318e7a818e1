' Builds a WPF FlowDocument that lists clients in a seven-column grid under a titled, dated
' header, then hands it to ReportsUtil.SaveReport to be written to disk. GenerateReport sizes the
' document from PrintLayout.A4Content and calls DefineBody. DefineBody adds a spacer paragraph and
' the outer table from getpdftable_clientsreport, and that table nests the grid that
' getpdftable_Client builds from ClientObj. The constructor stores ClientObj and userInfoObj, and
' generation reads them late-bound. Output goes under the user profile's AstroReports folder,
' which is created on demand, and any exception becomes a message box and an empty result.
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports PDFGen.AstroReports.PrintLayout
Namespace AstroReports
Public Class ClientReport
    Public sourcedt As DataTable
    Private fdoc As FlowDocument
    Private userInfoObj As Object
    Private ClientObj As Object
    ''' <summary>
    ''' Combines the name with the AstroReports root and creates that folder if absent; with an
    ''' empty name Path.Combine returns the root itself, so GenerateReport writes directly into
    ''' AstroReports.
    ''' </summary>
    Public ReadOnly Property AstrologerReportsFolder(ByVal AstrologerName) As String
        Get
            Dim dir As String = EnsureAstroReportsFolder()
            Dim dir1 As String = IO.Path.Combine(dir, AstrologerName)
            If Not System.IO.Directory.Exists(dir1) Then System.IO.Directory.CreateDirectory(dir1)
            Return dir1
        End Get
    End Property
    Private Function EnsureAstroReportsFolder() As String
        ' The root is rebuilt on every call, and the Exists check means CreateDirectory runs only
        ' the first time.
        Dim ppath As String = IO.Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "AstroReports")
        If Not System.IO.Directory.Exists(ppath) Then System.IO.Directory.CreateDirectory(ppath)
        Return ppath
    End Function
    ''' <summary>
    ''' Row one holds the title and the right-aligned date; row two holds the client grid spanning
    ''' both columns. The first column is fixed at 620 and the second is pgwidth - 750, so a page
    ''' width of 1000 gives columns of 620 and 250.
    ''' </summary>
    Private Function getpdftable_clientsreport(ByVal pgwidth As Integer) As Table
        Dim table_Client As New Table()

        Dim clmn As New TableColumn()
        clmn.Width = New GridLength(620)
        table_Client.Columns.Add(clmn)

        clmn = New TableColumn()
        clmn.Width = New GridLength(pgwidth - 750)
        table_Client.Columns.Add(clmn)

        table_Client.RowGroups.Add(New TableRowGroup())
        table_Client.BorderBrush = New SolidColorBrush(Colors.Black)
        table_Client.BorderThickness = New Thickness(1)
        table_Client.Padding = New Thickness(2, 1, 2, 1)
        table_Client.Margin = New Thickness(2, 1, 2, 1)

        Dim trgp As TableRowGroup = table_Client.RowGroups(0)

        Dim trow As New TableRow()
        Dim tpara As New Paragraph(New Run("Client Report"))

        tpara.FontSize = 20
        tpara.Padding = New Thickness(5)
        tpara.Margin = New Thickness(2)
        Dim tcell As New TableCell(tpara)
        tcell.BorderBrush = New SolidColorBrush(Colors.Black)
        tcell.BorderThickness = New Thickness(0, 0, 0, 1)
        trow.Cells.Add(tcell)

        ' The month abbreviation in dd-MMM-yyyy comes from the current culture.
        tpara = New Paragraph(New Run("Report Date " & DateTime.Now.ToString("dd-MMM-yyyy")))
        tpara.TextAlignment = TextAlignment.Right
        tpara.Padding = New Thickness(2, 1, 2, 1)
        tpara.Margin = New Thickness(1)
        tcell = New TableCell(tpara)
        tcell.BorderBrush = New SolidColorBrush(Colors.Black)
        tcell.BorderThickness = New Thickness(0, 0, 0, 1)
        trow.Cells.Add(tcell)
        trgp.Rows.Add(trow)

        trow = New TableRow()
        ' ClientObj is passed untyped and must support the length and indexing that
        ' getpdftable_Client performs on it.
        tcell = New TableCell(getpdftable_Client(ClientObj))
        tcell.ColumnSpan = 2
        tcell.Padding = New Thickness(2, 0, 2, 2)
        trow.Cells.Add(tcell)
        trgp.Rows.Add(trow)

        Return table_Client
    End Function

    ''' <summary>
    ''' Everything done with DisplayTable_Categories is late-bound: it needs a length member, and
    ''' each element must be indexable by field name.
    ''' </summary>
    Private Function getpdftable_Client(ByVal DisplayTable_Categories) As Table
        Dim table_Client As New Table()
        table_Client.BorderThickness = New Thickness(0)
        table_Client.BorderBrush = New SolidColorBrush(Colors.Black)
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())
        table_Client.Columns.Add(New TableColumn())

        ' The percentages 5+20+11+20+20+12+12 sum to 100, so the columns fill exactly 965 units.
        ' "/" is floating division here, so column 0 is 965*5/100 = 48.25 and column 2 is 106.15.
        Dim avl_size As Integer = 965
        table_Client.Columns(0).Width = New GridLength((avl_size * 5) / 100)
        table_Client.Columns(1).Width = New GridLength((avl_size * 20) / 100)
        table_Client.Columns(2).Width = New GridLength((avl_size * 11) / 100)
        table_Client.Columns(3).Width = New GridLength((avl_size * 20) / 100)
        table_Client.Columns(4).Width = New GridLength((avl_size * 20) / 100)
        table_Client.Columns(5).Width = New GridLength((avl_size * 12) / 100)
        table_Client.Columns(6).Width = New GridLength((avl_size * 12) / 100)


        table_Client.RowGroups.Add(New TableRowGroup())
        Dim trowgp As TableRowGroup = table_Client.RowGroups(0)

        '''''''''' Table with Bold Header Starts ''''''''
        Dim trow As New TableRow()
        ' Captions are display text only, and data is read through fieldNames. The two arrays
        ' differ at index 0 (SlNo/Slno) and index 3, so changing a caption does not change the
        ' lookup key.
        Dim caption As String() = {"SlNo", "Client", "Gender", "Birth Date & Time", "Place", "No. of HC Qn.", "No. of KP Qn."}
        Dim fieldNames As String() = {"Slno", "Client", "Gender", "Date & Time of Birth", "Place", "No. of HC Qn.", "No. of KP Qn."}

        For i As Integer = 0 To caption.Length - 1
            Dim regprn As New Paragraph(New Run(caption(i)))
            regprn.Foreground = New SolidColorBrush(Colors.Black)
            regprn.FontFamily = New FontFamily("Tahoma")
            regprn.FontSize = 14
            regprn.FontWeight = FontWeights.Bold
            regprn.Padding = New Thickness(0)
            Dim tcell As New TableCell(regprn)
            tcell.Padding = New Thickness(0)
            trow.Cells.Add(tcell)
        Next
        trowgp.Rows.Add(trow)

        '''''''''' Table with Bold Header Completed ''''''''

        For rcount As Integer = 0 To DisplayTable_Categories.length - 1

            ' One row is built per element, so an empty collection yields a table with only the
            ' bold header row.
            trow = New TableRow()
            For count As Integer = 0 To fieldNames.Length - 1
                ' This lookup is late-bound. Each row must expose every key in fieldNames, and a
                ' missing key or a Nothing value throws, which ends in the message in GenerateReport.
                Dim fstr As String = DisplayTable_Categories(rcount)(fieldNames(count)).ToString()
                Dim regprn As New Paragraph(New Run(fstr))
                regprn.FontSize = 16
                regprn.Padding = New Thickness(0)
                Dim tcell As New TableCell(regprn)
                tcell.Padding = New Thickness(0)
                ' fieldNames has 7 entries, so this centres only indices 5 and 6, the two
                ' question-count columns.
                If count > fieldNames.Length - 3 Then
                    tcell.TextAlignment = TextAlignment.Center
                End If
                trow.Cells.Add(tcell)
            Next
            trowgp.Rows.Add(trow)
        Next

        Return table_Client
    End Function

    ''' <summary>
    ''' Uses fdoc, so it must run after GenerateReport has created and sized the document.
    ''' </summary>
    Private Sub DefineBody()

        ' The two-space run only produces a padded spacer line above the table.
        Dim reportHeader As String = "  "
        Dim headerpara As New Paragraph(New Run(reportHeader))
        headerpara.Padding = New Thickness(4)
        headerpara.Margin = New Thickness(2)
        headerpara.Foreground = New SolidColorBrush(Colors.Black)
        headerpara.FontFamily = New FontFamily("Tahoma")
        headerpara.TextAlignment = TextAlignment.Left
        headerpara.FontSize = 14
        fdoc.Blocks.Add(headerpara)
        ' PageWidth is a Double and is narrowed to the Integer parameter here, which rounds it.
        fdoc.Blocks.Add(getpdftable_clientsreport(fdoc.PageWidth))

    End Sub

    ''' <summary>
    ''' Only stores the two objects; no document work happens until GenerateReport.
    ''' </summary>
    Public Sub New(ByVal _userInfoObj As Object, _ClientObj As Object)
        userInfoObj = _userInfoObj
        ClientObj = _ClientObj
    End Sub

    Public Function GenerateReport() As String

        Try
            ' The name depends only on the date, so two runs on the same day produce the same file
            ' names.
            Dim fname As String = "ClientReport-" & DateTime.Now.ToString("dd-MMM-yyyy") & ".pdf"
            fdoc = New FlowDocument()
            ' The content size and margins come from A4Content, while the save call below uses the
            ' A4 page size.
            fdoc.PageWidth = PrintLayout.A4Content.Size.Width
            fdoc.PageHeight = PrintLayout.A4Content.Size.Height
            fdoc.PagePadding = PrintLayout.A4Content.Margin
            fdoc.ColumnWidth = PrintLayout.A4Content.ColumnWidth
            fdoc.FontFamily = New FontFamily("Tahoma")

            DefineBody()

            Dim reportPath As String = IO.Path.Combine(AstrologerReportsFolder(""), fname)

            Dim xpsFilePath As String = IO.Path.Combine(AstrologerReportsFolder(""), IO.Path.GetFileNameWithoutExtension(fname) & ".xps")
            Dim footerText As String = ""

            ' The document is saved to the .xps path, but the method returns the .pdf path built
            ' above in the same folder.
            ReportsUtil.SaveReport(xpsFilePath, fdoc, PrintLayout.A4.Size, userInfoObj, footerText)

            Return reportPath

        Catch ex As Exception
            ' Errors are shown to the user rather than rethrown, so callers detect failure only by
            ' the String.Empty result.
            MsgBox("Error Generating Category Report" & vbCrLf & ex.Message)
            Return String.Empty
        End Try
    End Function
End Class
End Namespace
