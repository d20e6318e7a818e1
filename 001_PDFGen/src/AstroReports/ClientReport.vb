' Builds a client summary as a WPF FlowDocument sized from the A4 print layout and passes it to
' ReportsUtil.SaveReport, writing under a per-user AstroReports folder. The constructor only
' stores the user info and the client collection, and GenerateReport creates the FlowDocument that
' DefineBody fills, so DefineBody must not run before it. DefineBody adds a spacer paragraph and
' an outer two-column table whose header holds the title and today's date and whose second row
' nests the seven-column client table. Any exception in that chain is shown in a message box and
' turned into an empty return value.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports PDFGen.APP.Utility
Imports PDFGen.AstroReports.FontAwesome

Namespace AstroReports
Public Class ClientReport
    Public sourcedt As DataTable
    Dim fdoc As FlowDocument
    ''' <summary>
    ''' Untyped and late-bound; it is not read here except to be passed unchanged to SaveReport.
    ''' </summary>
    Dim userInfoObj
    ''' <summary>
    ''' Read by getpdftable_Client, so it must expose a length member and elements indexable by the
    ''' strName keys.
    ''' </summary>
    Dim ClientObj
    ''' <summary>
    ''' Creates the named subfolder on demand; with an empty name Path.Combine returns the base
    ''' folder, so GenerateReport writes straight into AstroReports.
    ''' </summary>
    Default Public ReadOnly Property AstrologerReportsFolder(AstrologerName) As String
        Get
            Dim ASTROPath As String = IO.Path.Combine(EnsureAstroReportsFolder, AstrologerName)
            If Not Directory.Exists(ASTROPath) Then
                Directory.CreateDirectory(ASTROPath)
            End If
            Return ASTROPath
        End Get
    End Property

    Private Function EnsureAstroReportsFolder() As String
        ' The folder is created if missing so that the callers can write into the returned path at
        ' once.
        Dim UserDir As String = Environment.GetEnvironmentVariable("USERPROFILE")
        Dim reportsFolder As String = IO.Path.Combine(UserDir, "AstroReports")
        If Not Directory.Exists(reportsFolder) Then
            Directory.CreateDirectory(reportsFolder)
        End If
        Return reportsFolder
    End Function

    Private Function getpdftable_clientsreport(ByVal pgwidth As Integer) As Table
        Dim tbl As New Table
        Dim col As TableColumn
        col = New TableColumn() : col.Width = New GridLength(620) : tbl.Columns.Add(col)
        ' The two columns total the page width minus 130; for a page width of 900 they would be
        ' 620 and 150. The Integer parameter receives the Double PageWidth by implicit conversion.
        col = New TableColumn() : col.Width = New GridLength(pgwidth - 750) : tbl.Columns.Add(col)
        tbl.RowGroups.Add(New TableRowGroup())
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.BorderThickness = New Thickness(1)
        tbl.Padding = New Thickness(2, 1, 2, 1)
        tbl.Margin = New Thickness(2, 1, 2, 1)

        ' Header Row
        Dim tblRG As TableRowGroup = tbl.RowGroups(0)
        Dim tr As TableRow = New TableRow()
        Dim para As Paragraph = New Paragraph(New Run("Client Report"))
        para.FontSize = 20
        para.Padding = New Thickness(5)
        para.Margin = New Thickness(2)
        Dim cell As TableCell = New TableCell(para)
        cell.BorderBrush = New SolidColorBrush(Colors.Black)
        cell.BorderThickness = New Thickness(0, 0, 0, 1)
        tr.Cells.Add(cell)
        para = New Paragraph(New Run("Report Date " & DateTime.Now.ToString("dd-MMM-yyyy")))
        para.TextAlignment = TextAlignment.Right
        para.Padding = New Thickness(2, 1, 2, 1)
        para.Margin = New Thickness(1)

        cell = New TableCell(para)
        cell.BorderBrush = New SolidColorBrush(Colors.Black)
        cell.BorderThickness = New Thickness(0, 0, 0, 1)
        tr.Cells.Add(cell)
        tblRG.Rows.Add(tr)

        tr = New TableRow()
        ' Spanning both columns lets the nested client table use the full width under the title
        ' and date cells.
        cell = New TableCell(getpdftable_Client(ClientObj))
        cell.ColumnSpan = 2
        cell.Padding = New Thickness(2, 0, 2, 2)
        tr.Cells.Add(cell)
        tblRG.Rows.Add(tr)


        Return tbl
    End Function

    Private Function getpdftable_Client(DisplayTable_Categories) As Table
        Dim tbl As New Table
        Dim tblcellwidth As Integer
        tbl.BorderThickness = New Thickness(0)
        tbl.BorderBrush = New SolidColorBrush(Colors.Black)
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        tbl.Columns.Add(New TableColumn())
        ' The percentages add up to 100, so the seven columns fill 965 units, for example 965 * 5
        ' / 100 = 48.25 for the serial column and 965 * 20 / 100 = 193 for the client column.
        tblcellwidth = 965
        tbl.Columns(0).Width = New GridLength(tblcellwidth * 5 / 100)
        tbl.Columns(1).Width = New GridLength(tblcellwidth * 20 / 100)
        tbl.Columns(2).Width = New GridLength(tblcellwidth * 11 / 100)
        tbl.Columns(3).Width = New GridLength(tblcellwidth * 20 / 100)
        tbl.Columns(4).Width = New GridLength(tblcellwidth * 20 / 100)
        tbl.Columns(5).Width = New GridLength(tblcellwidth * 12 / 100)
        tbl.Columns(6).Width = New GridLength(tblcellwidth * 12 / 100)

        tbl.RowGroups.Add(New TableRowGroup())
        Dim tblRG As TableRowGroup = tbl.RowGroups(0)
        Dim tr As TableRow = New TableRow()
        Dim strArr As String() = {"SlNo", "Client", "Gender", "Birth Date & Time", "Place", "No. of HC Qn.", "No. of KP Qn."}
        ' Keys used to read each row; two differ from the header labels above, so header text can
        ' change without touching these lookups.
        Dim strName As String() = {"Slno", "Client", "Gender", "Date & Time of Birth", "Place", "No. of HC Qn.", "No. of KP Qn."}
        For idx As Integer = 0 To strArr.Length - 1
            Dim para As Paragraph = New Paragraph(New Run(strArr(idx)))
            para.Foreground = New SolidColorBrush(Colors.Black)
            para.FontFamily = New FontFamily("Tahoma")
            para.FontSize = 14
            para.FontWeight = FontWeights.Bold
            para.Padding = New Thickness(0)
            Dim cell As TableCell = New TableCell(para)
            cell.Padding = New Thickness(0.0, 0.0, 0.0, 0.0)
            tr.Cells.Add(cell)
        Next
        tblRG.Rows.Add(tr)
        ' Rows are added in collection order; an empty collection leaves only the header row.
        For DTcntr As Integer = 0 To DisplayTable_Categories.length - 1
            tr = New TableRow()
            For idx As Integer = 0 To strName.Length - 1
                ' A Nothing value throws on ToString, and the exception rises to GenerateReport's
                ' handler because DefineBody runs inside its Try.
                Dim itemtxt As String = DisplayTable_Categories(DTcntr)(strName(idx)).ToString()
                Dim para As Paragraph = New Paragraph(New Run(itemtxt))
                para.FontSize = 16
                para.Padding = New Thickness(0)
                Dim cell As TableCell = New TableCell(para)
                cell.Padding = New Thickness(0.0, 0.0, 0.0, 0.0)
                ' With seven keys this is idx > 4, so only columns 5 and 6, the two question
                ' counts, are centred.
                If idx > strName.Length - 3 Then
                    cell.TextAlignment = TextAlignment.Center
                End If
                tr.Cells.Add(cell)
            Next
            tblRG.Rows.Add(tr)
        Next
        Return tbl
    End Function

    Private Sub DefineBody()
        Dim strCaption As String
        ' A blank caption acts as a spacer above the table.
        strCaption = "  "
        Dim para As Paragraph = New Paragraph(New Run(strCaption))
        para.Padding = New Thickness(4)
        para.Margin = New Thickness(2)
        para.Foreground = New SolidColorBrush(Colors.Black)
        para.FontFamily = New FontFamily("Tahoma")
        para.TextAlignment = TextAlignment.Left
        para.FontSize = 14
        fdoc.Blocks.Add(para)
        ' fdoc must already exist and have its PageWidth set, which GenerateReport does before
        ' calling here.
        fdoc.Blocks.Add(getpdftable_clientsreport(fdoc.PageWidth))
    End Sub

    Public Sub New(_userInfoObj, _ClientObj)
        userInfoObj = _userInfoObj
        ClientObj = _ClientObj
    End Sub


    Public Function GenerateReport() As String
        Try
            ' The name carries only the day, so two runs on the same day produce the same path.
            Dim fn As String = "ClientReport-" & DateTime.Now.ToString("dd-MMM-yyyy") & ".pdf"
            fdoc = New FlowDocument()
            fdoc.PageWidth = PrintLayout.A4Content.Size.Width
            fdoc.PageHeight = PrintLayout.A4Content.Size.Height
            fdoc.PagePadding = PrintLayout.A4Content.Margin
            fdoc.ColumnWidth = PrintLayout.A4Content.ColumnWidth
            fdoc.FontFamily = New FontFamily("Tahoma")
            DefineBody()

            Dim reportFname As String = IO.Path.Combine(AstrologerReportsFolder(""), fn)
            ' Same folder and base name as the returned .pdf path, with an .xps extension.
            Dim tempFname As String = IO.Path.Combine(AstrologerReportsFolder(""), IO.Path.GetFileNameWithoutExtension(fn) & ".xps")
            Dim footerText As String = ""
            ' The footer is passed empty, and the user info goes to SaveReport along with the A4
            ' page size.
            ReportsUtil.SaveReport(tempFname, fdoc, PrintLayout.A4.Size, userInfoObj, footerText)
            ' The .pdf path is returned, not tempFname, which is the path handed to SaveReport.
            Return reportFname
        Catch ex As Exception
            ' Callers detect failure by the empty string, since the exception is not rethrown.
            MsgBox("Error Generating Category Report" & vbCrLf & ex.Message)
            Return String.Empty
        End Try
    End Function
End Class
End Namespace
