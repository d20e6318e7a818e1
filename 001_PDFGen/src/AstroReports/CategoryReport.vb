' Builds a category report as a WPF FlowDocument and hands it to ReportsUtil.SaveReport, with
' output placed under the user's AstroReports folder. A caller constructs it with a user-info
' object and a late-bound collection of category rows, sets the public Category and optional
' SubCategory fields, then calls GenerateReport. GenerateReport sizes the document from
' PrintLayout.A4Content, and DefineBody appends a spacer paragraph and an outer two-column table.
' That table holds a header row with the category and report date, above one spanning cell
' containing the seven-column data table built from the rows. Any failure is shown in a message
' box and returned to the caller as an empty string.
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Media
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Namespace AstroReports

    Public Class CategoryReport

        ''' <summary>
        ''' Passed unchanged to ReportsUtil.SaveReport.
        ''' </summary>
        Private userInfoObj As Object
        ''' <summary>
        ''' Read late-bound: it must expose Length, and each item must be indexable by the seven
        ''' field names used in getpdftable_Category.
        ''' </summary>
        Private CategoryObj As Object
        Public sourcedt As DataTable
#Region "Process the data"
        ''' <summary>
        ''' Both are read by GenerateReport for the file name and by the outer table header, so they
        ''' must be set before that call; an empty or Nothing SubCategory is left out of both.
        ''' </summary>
        Public Category As String
        Public SubCategory As String

#End Region
        ''' <summary>
        ''' Created afresh by each GenerateReport call and filled by DefineBody; the outer table's
        ''' width is taken from its PageWidth.
        ''' </summary>
        Private fdoc As FlowDocument

#Region "Generic Code"

        ''' <summary>
        ''' Default indexed property returning %USERPROFILE%\AstroReports\&lt;name&gt;, creating it
        ''' if needed. With an empty name, Path.Combine returns the parent itself, so
        ''' AstrologerReportsFolder("") is the AstroReports folder.
        ''' </summary>
        Default Public ReadOnly Property AstrologerReportsFolder(AstrologerName As String) As String
            Get
                Dim ProductFolder = Path.Combine(EnsureAstroReportsFolder(), AstrologerName)
                If Not Directory.Exists(ProductFolder) Then
                    Directory.CreateDirectory(ProductFolder)
                End If
                Return ProductFolder
            End Get
        End Property
        Private Function EnsureAstroReportsFolder() As String
            ' get the application folder and create it if it doesn't exist
            Dim AstroReportsFolder = Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "AstroReports")
            If Not Directory.Exists(AstroReportsFolder) Then
                Directory.CreateDirectory(AstroReportsFolder)
            End If
            Return AstroReportsFolder
        End Function


        ''' <summary>
        ''' Column 1 is fixed at 620 and column 2 gets pgwidth minus 750, e.g. a page width of 1000
        ''' leaves 250.
        ''' </summary>
        Private Function getpdftablecategoryreport(ByVal pgwidth As Integer) As Table
            Dim table As New Table()

            ' First column
            Dim column1 As New TableColumn()
            column1.Width = New GridLength(620)
            table.Columns.Add(column1)

            ' second column
            Dim column2 As New TableColumn()
            column2.Width = New GridLength(pgwidth - 750)
            table.Columns.Add(column2)

            table.RowGroups.Add(New TableRowGroup())

            table.BorderBrush = New SolidColorBrush(Colors.Black)
            table.BorderThickness = New Thickness(1)
            table.Padding = New Thickness(2, 1, 2, 1)
            table.Margin = New Thickness(2, 1, 2, 1)
            'header

            Dim tgroup As TableRowGroup = table.RowGroups(0)
            Dim headerRow As New TableRow()
            ' Tabs separate the parts; with SubCategory empty, the text is "Category:  " plus the
            ' category and two tabs.
            Dim para As New Paragraph(New Run("Category:  " & Category & vbTab & IIf(String.IsNullOrEmpty(SubCategory), "", "SubCategory:  " & SubCategory) & vbTab))
            para.FontSize = 20
            para.Padding = New Thickness(5)
            para.Margin = New Thickness(2)
            Dim cell1 As New TableCell(para)
            cell1.BorderBrush = New SolidColorBrush(Colors.Black)
            cell1.BorderThickness = New Thickness(0, 0, 0, 1)
            headerRow.Cells.Add(cell1)

            ' The month abbreviation follows the current culture.
            para = New Paragraph(New Run("Report Date " & Date.Now.ToString("dd-MMM-yyyy")))
            para.TextAlignment = TextAlignment.Right
            para.Padding = New Thickness(2, 1, 2, 1)
            para.Margin = New Thickness(1)
            cell1 = New TableCell(para)
            cell1.BorderBrush = New SolidColorBrush(Colors.Black)
            cell1.BorderThickness = New Thickness(0, 0, 0, 1)
            headerRow.Cells.Add(cell1)

            tgroup.Rows.Add(headerRow)

            'end of header

            Dim row2 As TableRow
            Dim cellinner As TableCell
            row2 = New TableRow()
            cellinner = New TableCell(getpdftable_Category())
            ' Spanning both columns lets the inner table use the full outer width rather than only
            ' the 620-wide first column.
            cellinner.ColumnSpan = 2

            cellinner.Padding = New Thickness(2, 0, 2, 2)

            row2.Cells.Add(cellinner)
            tgroup.Rows.Add(row2)

            Return table

        End Function


        Private Function getpdftable_Category() As Table
            Dim table As New Table()
            table.BorderThickness = New Thickness(0)
            table.BorderBrush = New SolidColorBrush(Colors.Black)
            ' First column
            Dim column1 As New TableColumn()

            table.Columns.Add(column1)
            ' second column
            Dim column2 As New TableColumn()
            table.Columns.Add(column2)
            Dim column3 As New TableColumn()
            table.Columns.Add(column3)
            Dim column4 As New TableColumn()
            table.Columns.Add(column4)
            Dim column5 As New TableColumn()
            table.Columns.Add(column5)
            Dim column6 As New TableColumn()
            table.Columns.Add(column6)
            Dim column7 As New TableColumn()
            table.Columns.Add(column7)
            ' Widths are fixed percentages of 965 that add up to 100, e.g. 5% gives 48.25 and 25%
            ' gives 241.25; they do not follow the page width.
            Dim pgwidthoutsidepadding = 965
            table.Columns(0).Width = New GridLength(pgwidthoutsidepadding * 5 / 100)
            table.Columns(1).Width = New GridLength(pgwidthoutsidepadding * 10 / 100)
            table.Columns(2).Width = New GridLength(pgwidthoutsidepadding * 23 / 100)
            table.Columns(3).Width = New GridLength(pgwidthoutsidepadding * 8 / 100)
            table.Columns(4).Width = New GridLength(pgwidthoutsidepadding * 15 / 100)
            table.Columns(5).Width = New GridLength(pgwidthoutsidepadding * 14 / 100)
            table.Columns(6).Width = New GridLength(pgwidthoutsidepadding * 25 / 100)

            table.RowGroups.Add(New TableRowGroup())
            Dim tgroup As TableRowGroup = table.RowGroups(0)
            Dim row1 As TableRow
            Dim cell As TableCell
            ' iheader and fieldNames pair up by index. A new column needs an entry in both
            ' arrays, plus a TableColumn and a width.
            Dim iheader() As String = {"SlNo", "Categories", "Client", "Chart", "Date & Time", "Place", "Question"}
            Dim fieldNames() As String = {"Slno", "Categories", "Client", "Charttype", "Chartdatetime", "Place", "Question"}


            row1 = New TableRow()
            For inxinner = 0 To iheader.Length - 1
                ' Create and add the header row.
                Dim para As New Paragraph(New Run(iheader(inxinner)))
                para.Foreground = New SolidColorBrush(Colors.Black)
                para.FontFamily = New FontFamily("Tahoma")
                para.FontSize = 14
                para.FontWeight = FontWeights.Bold
                para.Padding = New Thickness(0)
                cell = New TableCell(para)
                cell.Padding = New Thickness(0)
                row1.Cells.Add(cell)
            Next
            tgroup.Rows.Add(row1)

            ' Create and add additional data rows.

            For innerrowindex = 0 To CategoryObj.Length - 1
                row1 = New TableRow()
                For inx = 0 To fieldNames.Length - 1
                    ' Each field is read by name and converted with ToString, so an item lacking a
                    ' field or holding Nothing there raises an exception, which GenerateReport
                    ' turns into its error message.
                    Dim celltext = CategoryObj(innerrowindex)(fieldNames(inx)).ToString()
                    Dim cellpara = New Paragraph(New Run(celltext))
                    cellpara.FontSize = 16
                    cellpara.Padding = New Thickness(0)
                    Dim cellinner As New TableCell(cellpara)
                    cellinner.Padding = New Thickness(0)
                    row1.Cells.Add(cellinner)
                Next
                tgroup.Rows.Add(row1)
            Next

            Return table

        End Function

#End Region
        ''' <summary>
        ''' The two-space paragraph acts as a spacer above the table. This must run after
        ''' GenerateReport sets the page size, because the outer table width comes from
        ''' fdoc.PageWidth.
        ''' </summary>
        Private Sub DefineBody()
            Dim headertext As String = "  "
            Dim headerpara1 As Paragraph = New Paragraph(New Run(headertext))
            headerpara1.Padding = New Thickness(4)
            headerpara1.Margin = New Thickness(2)
            headerpara1.Foreground = New SolidColorBrush(Colors.Black)
            headerpara1.FontFamily = New FontFamily("Tahoma")
            headerpara1.TextAlignment = TextAlignment.Left
            headerpara1.FontSize = 14
            fdoc.Blocks.Add(headerpara1)
            fdoc.Blocks.Add(getpdftablecategoryreport(fdoc.PageWidth))

        End Sub

        Public Function GenerateReport() As String

            Try
                Dim filename As String
                ' Category "Health" with SubCategory "Eyes" gives
                ' "CategoryReport-Health-Eyes.pdf"; with SubCategory empty, it gives
                ' "CategoryReport-Health.pdf".
                filename = "CategoryReport" & "-" & Category & IIf(String.IsNullOrEmpty(SubCategory), "", "-" & SubCategory) & ".pdf"
                ''new FlowDocument 
                fdoc = New FlowDocument()
                ' These settings are assigned before DefineBody so the table builder sees the
                ' final page width.
                fdoc.PageWidth = PrintLayout.A4Content.Size.Width
                fdoc.PageHeight = PrintLayout.A4Content.Size.Height
                fdoc.PagePadding = PrintLayout.A4Content.Margin
                fdoc.ColumnWidth = PrintLayout.A4Content.ColumnWidth
                fdoc.FontFamily = New FontFamily("Tahoma")
                DefineBody()

                Dim pdffilePath As String = Path.Combine(AstrologerReportsFolder(""), filename)
                ' Shares the base name with the .pdf path, e.g. "CategoryReport-Health-Eyes.xps".
                Dim xpsfilePath As String = Path.Combine(AstrologerReportsFolder(""), Path.GetFileNameWithoutExtension(filename) & ".xps")

                Dim footerText = ""

                ' Passes PrintLayout.A4.Size rather than the A4Content size used for the document,
                ' along with the user info and an empty footer text.
                ReportsUtil.SaveReport(xpsfilePath, fdoc,
                                   PrintLayout.A4.Size, userInfoObj, footerText)
                ' The returned path uses the same folder and base name as the .xps file passed to
                ' SaveReport.
                Return pdffilePath
            Catch ex As Exception
                ' The exception is not rethrown: the user sees a message box and the caller
                ' receives String.Empty as the failure signal.
                MsgBox("Error Generating Category Report" & vbCrLf & ex.Message)
                Return String.Empty
            End Try


        End Function

        ''' <summary>
        ''' Only stores the two objects; nothing is read from them until GenerateReport runs.
        ''' </summary>
        Public Sub New(ByVal _userInfoObj As Object, ByVal _CategoryObj As Object)
            userInfoObj = _userInfoObj
            CategoryObj = _CategoryObj
        End Sub

    End Class

End Namespace
