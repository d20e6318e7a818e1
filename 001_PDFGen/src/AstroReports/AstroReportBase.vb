' Builds WPF flow-document tables for an astrology chart report and saves the finished document in
' a per-client folder under the user's profile. Callers fill the public late-bound data fields
' before calling any table builder or GenerateReport, because every builder indexes them directly:
' userInfoObj, whose element 0 is the chart's record, plus HousesObj, PlanetObj and RPinfoObj.
' GenerateReport creates an A4-sized FlowDocument in fdoc and calls the overridable DefineBody,
' where a derived class appends the tables returned by the getpdftable_* helpers. It then hands
' fdoc to ReportsUtil.SaveReport under a name built from ReportType and chart fields. ChartMethod,
' compared as the string "1", switches column sets and widths in several tables.
Imports System.Windows.Documents
Imports System.Windows.Media
Imports PDFGen.AstroUtils
Imports System.Windows

Namespace AstroReports
    ''' <summary>
    ''' Base for concrete report types. It satisfies IAstroReport through GenerateReport and
    ''' IDisposable through the usual pattern, and derived classes supply content by overriding
    ''' DefineBody and may set ImplementedReportType.
    ''' </summary>
    Public Class AstroReportBase
        Implements IAstroReport, IDisposable

        ''' <summary>
        ''' Late-bound chart record source. Every use reads element 0 by field name (ChartType,
        ''' ChartID, ChartMethod, ClientName, ClientID and the detail fields), so it must hold at
        ''' least one entry before any builder, ClientReportsFolder or GenerateReport runs.
        ''' </summary>
        Public userInfoObj As Object
        ''' <summary>
        ''' Read by getpdftable_House at indexes 0 through 11, each entry by the column keys chosen
        ''' from ChartMethod, so it needs twelve entries that answer every one of those keys.
        ''' </summary>
        Public HousesObj As Object
        ''' <summary>
        ''' One entry per planet row in getpdftable_Planets. Its length property sets the row count,
        ''' and each entry must answer every key in the chosen column set.
        ''' </summary>
        Public PlanetObj As Object
        Public DbainfoObj As Object
        ''' <summary>
        ''' Read only through Getpdftable_RP from Getpdftable_AntarDasa, which needs entries 0 to 9,
        ''' each with a keyval field.
        ''' </summary>
        Public RPinfoObj As Object
        Public img64 As Object
        ''' <summary>
        ''' Set by derived classes. When it is left empty, GenerateReport drops the report-type
        ''' prefix from the file name.
        ''' </summary>
        Protected ImplementedReportType As String = String.Empty
        ''' <summary>
        ''' Replaced by a new FlowDocument on each GenerateReport call just before DefineBody runs,
        ''' so content added to it outside DefineBody is discarded by the next generation.
        ''' </summary>
        Protected fdoc As FlowDocument
        Public Const TRIAL_CLIENT_NAME As String = "Kiran"
        Public Const TRIAL_CLIENT_ID As String = "000"
        ''' <summary>
        ''' Used in getpdftable_Userinfo only when ChartMethod is "1": index 0 when IsBhavaMadhya is
        ''' true, index 1 otherwise.
        ''' </summary>
        Public vedicHouseType() As String = New String() {"Bhavamadhya", "Bhavarambha"}
        ''' <summary>
        ''' Indexed directly by the integer value of ChartMethod, so that value must be 0, 1 or 2;
        ''' for example "1" gives "Vedic" and "0" gives "KP".
        ''' </summary>
        Public MethodofPrediction() As String = New String() {"KP", "Vedic", "Western"}
        Public typeofAyan() As String = New String() {"Kpold", "Kpnew", "Kpstline", "Lahari", "Raman", "Sayan"}
        Public TypeofChart As String() = New String() {"BC", "HC", "KP249", "KP2193"}
        Public DisplayStyle() As String = New String() {"South", "North", "Western", "Eastern"}


        ''' <summary>
        ''' Read-only view of ImplementedReportType, used by GenerateReport as an optional file name
        ''' prefix.
        ''' </summary>
        Public ReadOnly Property ReportType As String
            Get
                Return ImplementedReportType
            End Get
        End Property

        ''' <summary>
        ''' Returns the AstroReports folder under the USERPROFILE environment variable and creates
        ''' it when absent. If that variable is not set, Path.Combine receives Nothing and throws,
        ''' and the exception reaches whoever read ClientReportsFolder.
        ''' </summary>
        Private Function EnsureAstroReportsFolder() As String
            Dim reportsBase = System.IO.Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "AstroReports")
            If Not System.IO.Directory.Exists(reportsBase) Then
                System.IO.Directory.CreateDirectory(reportsBase)
            End If
            Return reportsBase
        End Function


        ''' <summary>
        ''' Builds a two-column label/value table of chart details from userInfoObj(0), one row per
        ''' field in a fixed order. The label column is 150 units and the value column takes the
        ''' rest of pgwidth, so pgwidth 600 gives 150 and 450. Each value is prefixed with ": " and
        ''' read by field name, so a missing field throws out of the method, except Gender, whose
        ''' row is guarded.
        ''' </summary>
        Public Function getpdftable_Userinfo(ByVal pgwidth As Decimal) As System.Windows.Documents.Table
            Dim pdfdttbl As New System.Windows.Documents.Table
            Dim tblclm As System.Windows.Documents.TableColumn = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(150.0)
            pdfdttbl.Columns.Add(tblclm)
            tblclm = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(pgwidth - 150)
            pdfdttbl.Columns.Add(tblclm)
            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)

            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)
            Dim tblrw As System.Windows.Documents.TableRow = New System.Windows.Documents.TableRow
            ' Top and bottom padding of 1 given to every cell below. Changing this one value
            ' changes the spacing of every row.
            Dim mylnspcng As Decimal = 1
            tblrw = New System.Windows.Documents.TableRow
            Dim tblpara As System.Windows.Documents.Paragraph = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Chart No."))
            Dim tblcl As System.Windows.Documents.TableCell = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            ' Because + binds tighter than &, ChartType, "-" and ChartID are joined first and then
            ' appended to ": ". Type BC with ID 12, for example, shows as ": BC-12".
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("ChartType") + "-" + userInfoObj(0)("ChartID")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)


            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Method of Prediction"))

            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            ' Stays empty for non-Vedic methods, which leaves a trailing space after the method
            ' name, as in ": KP ".
            Dim UsingWhichType As String = ""
            ' ChartMethod is compared as text here but converted to Integer below to index
            ' MethodofPrediction. For "1" the row reads ": Vedic Bhavamadhya" or ": Vedic
            ' Bhavarambha", depending on IsBhavaMadhya.
            If userInfoObj(0)("ChartMethod").ToString = "1" Then
                UsingWhichType = IIf(userInfoObj(0)("IsBhavaMadhya"), vedicHouseType(0), vedicHouseType(1))
            End If
            ' CType throws if ChartMethod is not numeric, and indexing throws if the number is
            ' outside 0 to 2; either way no later rows are built.
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & MethodofPrediction(CType(userInfoObj(0)("ChartMethod"), Integer)) + " " + UsingWhichType))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Chart Date"))

            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Chartdate")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Chart Time"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Charttime")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            ' Gender is optional. If reading it throws, the exception is swallowed, and because
            ' Rows.Add is the last step no partial Gender row reaches the table, so the next row
            ' follows Chart Time directly.
            Try
                tblrw = New System.Windows.Documents.TableRow
                tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Gender"))

                tblcl = New System.Windows.Documents.TableCell(tblpara)
                tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
                tblrw.Cells.Add(tblcl)

                tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Gender")))
                tblcl = New System.Windows.Documents.TableCell(tblpara)
                tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
                tblrw.Cells.Add(tblcl)
                tblrowgrp.Rows.Add(tblrw)
            Catch ex As Exception

            End Try
            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Chart Place"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Placename")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Latitude"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("latNews")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)


            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Longitude"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("longNews")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Day"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Chartday")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Ascendent/Janma Lagna"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)

            tblrw.Cells.Add(tblcl)
            ' Padding is set after the cell is added to the row. It still takes effect because the
            ' row holds a reference to the same cell object.
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("rasi_NameFullAsc")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Rasi"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("rasi_NameFullmoon")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Nakshatra"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            ' Assigning to a String forces a late-bound conversion of the field value before it is
            ' joined to the prefix.
            Dim NAKVALUE As String = userInfoObj(0)("nak_NameFullmoon")
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " + NAKVALUE))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Tithi"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " + userInfoObj(0)("Tithi")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Karna"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " + userInfoObj(0)("Karna")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Yoga"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Yoga")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)


            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Ayanamsha"))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(": " & userInfoObj(0)("Ayanamsha")))
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.Padding = New System.Windows.Thickness(0, mylnspcng, 0, mylnspcng)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)
            Return pdfdttbl
        End Function

        ''' <summary>
        ''' For each element of Personalityobj, nests the two-row table from
        ''' getpdftable_UserPersonality, built from its Userheader and Personality fields, in a
        ''' single cell with a black bottom rule, one outer row per element. An empty collection
        ''' therefore returns a table with no rows.
        ''' </summary>
        Public Function getAllPersonality(ByVal Personalityobj As Object) As System.Windows.Documents.Table
            Dim pdfdttbl As New System.Windows.Documents.Table
            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)

            Dim tblrw As New System.Windows.Documents.TableRow
            Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(" Prediction Report "))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 16
            Dim tblcl As New System.Windows.Documents.TableCell(tblpara)

            tblrw.Cells.Add(tblcl)
            ' Late-bound enumeration: Personalityobj must be enumerable, and each element must be
            ' indexable by field name.
            For Each row In Personalityobj
                tblrw = New System.Windows.Documents.TableRow
                tblcl = New System.Windows.Documents.TableCell(getpdftable_UserPersonality(row("Userheader"), row("Personality")))
                tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
                ' A thickness of 0,0,0,1 draws only the bottom edge, so consecutive entries are
                ' separated by a single line.
                tblcl.BorderThickness = New Thickness(0, 0, 0, 1)
                tblrw.Cells.Add(tblcl)
                tblrowgrp.Rows.Add(tblrw)
            Next
            Return pdfdttbl
        End Function

        ''' <summary>
        ''' Returns a one-column table: a bold 16-point Tahoma heading with a black bottom rule,
        ''' then the body text justified with 5 units of padding on every side except the bottom.
        ''' getpdftable_UserPrediction builds the same shape for prediction and notes text.
        ''' </summary>
        Private Function getpdftable_UserPersonality(ByVal Userheader As String, ByVal Personality As String) As System.Windows.Documents.Table
            Dim pdfdttbl As New System.Windows.Documents.Table
            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)
            Dim tblrw As New System.Windows.Documents.TableRow
            Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(Userheader))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Foreground = New SolidColorBrush(Media.Colors.Black)
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 16
            tblpara.Padding = New System.Windows.Thickness(5)
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            Dim tblcl As New System.Windows.Documents.TableCell(tblpara)
            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblcl.BorderThickness = New Thickness(0, 0, 0, 1)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(Personality))
            tblpara.TextAlignment = System.Windows.TextAlignment.Justify
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            ' Padding goes on the paragraph after it has been wrapped in the cell. The cell keeps
            ' a reference, so the setting still applies.
            tblpara.Padding = New System.Windows.Thickness(5, 5, 5, 0)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            Return pdfdttbl
        End Function

        ''' <summary>
        ''' Builds the bordered house table: a title row spanning all seven columns, a bold header
        ''' row, one row for each of the twelve HousesObj entries, and a trailing blank row. Column
        ''' keys and headers come from matching arrays chosen by ChartMethod, and the 23 percent
        ''' width goes to whichever column holds the star name.
        ''' </summary>
        Public Function getpdftable_House(Optional ByVal mytblwidth As Integer = 610) As System.Windows.Documents.Table
            Dim subtitle_dttable() As String
            Dim coldtls() As String
            ' The two arrays must stay the same length and order, because header cell z1 and data
            ' cell z1 land in the same column. The "1" layout shows star name and pada, while the
            ' other shows sub-sub and puts star name last.
            If userInfoObj(0)("ChartMethod") = "1" Then
                coldtls = New String() {"Name", "Logo", "DMS", "StarName", "pada", "starLord", "sub"}
                subtitle_dttable = New String() {"House", "Sign", "D°M'S''", "Star Name", "Pada", "Star Lord", "Sub Lord"}
            Else
                coldtls = New String() {"Name", "Logo", "DMS", "starLord", "sub", "sub-sub", "StarName"}
                subtitle_dttable = New String() {"House", "Sign", "D°M'S''", "Star Lord", "Sub", "Sub-Sub", "Star Name"}
            End If

            Dim pdfdttbl As New System.Windows.Documents.Table
            ' Bottom padding inside the border and a small bottom margin outside it separate this
            ' table from whatever follows in the document.
            pdfdttbl.Padding = New System.Windows.Thickness(0, 0, 0, 8)
            pdfdttbl.Margin = New System.Windows.Thickness(0, 0, 0, 5)
            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)

            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)

            ' Ten units are held back before splitting. With the default 610 the base is 600,
            ' giving 60, 78, 90, then 138 or 78, 78, 78, then 78 or 138. The seven percentages add
            ' to 100 in both layouts.
            mytblwidth = mytblwidth - 10
            pdfdttbl.Columns(0).Width = New System.Windows.GridLength((mytblwidth * 10) / 100)
            pdfdttbl.Columns(1).Width = New System.Windows.GridLength((mytblwidth * 13) / 100)
            pdfdttbl.Columns(2).Width = New System.Windows.GridLength((mytblwidth * 15) / 100)
            pdfdttbl.Columns(3).Width = New System.Windows.GridLength((mytblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 23, 13)) / 100)
            pdfdttbl.Columns(4).Width = New System.Windows.GridLength((mytblwidth * 13) / 100)
            pdfdttbl.Columns(5).Width = New System.Windows.GridLength((mytblwidth * 13) / 100)
            pdfdttbl.Columns(6).Width = New System.Windows.GridLength((mytblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 13, 23)) / 100)


            pdfdttbl.BorderThickness = New Thickness(1)
            pdfdttbl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            Dim tblrw As New System.Windows.Documents.TableRow
            Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Houses  Information"))
            tblpara.TextAlignment = System.Windows.TextAlignment.Center
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.Padding = New System.Windows.Thickness(5, 8, 5, 8)
            tblpara.FontSize = 20
            Dim tblcl As New System.Windows.Documents.TableCell(tblpara)
            ' Spans all seven columns so the title sits over the whole grid. It must match the
            ' number of columns added above.
            tblcl.ColumnSpan = 7

            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblcl.BorderThickness = New Thickness(0, 0, 0, 1)

            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow

            Dim tblcl1, tblcl2 As System.Windows.Documents.TableCell
            ' Header cells take their text from subtitle_dttable in array order, so reordering
            ' that array reorders the headers.
            For z1 As Integer = 0 To subtitle_dttable.Length - 1
                Dim tblpara2 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(subtitle_dttable(z1)))
                tblpara2.Foreground = New SolidColorBrush(Media.Colors.Black)
                tblpara2.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                tblpara2.FontSize = 14
                tblpara2.FontWeight = System.Windows.FontWeights.Bold
                tblpara2.Padding = New System.Windows.Thickness(2, 2, 2, 0)
                tblcl2 = New System.Windows.Documents.TableCell(tblpara2)
                tblrw.Cells.Add(tblcl2)
            Next
            tblrowgrp.Rows.Add(tblrw)
            tblrw = New System.Windows.Documents.TableRow
            Dim l As Integer = 0
            ' Reads exactly twelve rows, indexes 0 to 11, whatever the actual size of HousesObj.
            While l <= 11
                tblrw = New System.Windows.Documents.TableRow
                For z1 As Integer = 0 To coldtls.Length - 1
                    ' ToString turns each late-bound value into text. A key that is missing from
                    ' an entry fails here and ends the method.
                    Dim tstval As String = HousesObj(l)(coldtls(z1)).ToString
                    Dim tblpara3 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(tstval))

                    tblpara3.Padding = New System.Windows.Thickness(2, 2, 2, 0)
                    Dim tblcl3 As New System.Windows.Documents.TableCell(tblpara3)
                    tblcl3.BorderBrush = New SolidColorBrush(Media.Colors.Black)


                    tblrw.Cells.Add(tblcl3)
                Next
                tblrowgrp.Rows.Add(tblrw)

                l = l + 1
            End While

            ' Adds one empty bold 12-point row below the houses, so the bordered table ends with a
            ' blank line.
            tblrw = New System.Windows.Documents.TableRow

            Dim tblpar1 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(""))
            tblpar1.Foreground = New SolidColorBrush(Media.Colors.Black)
            tblpar1.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpar1.FontSize = 12
            tblpar1.FontWeight = System.Windows.FontWeights.Bold
            tblpar1.Padding = New System.Windows.Thickness(2, 0, 2, 0)
            tblcl1 = New System.Windows.Documents.TableCell(tblpar1)
            tblrw.Cells.Add(tblcl1)
            tblrowgrp.Rows.Add(tblrw)
            Return pdfdttbl
        End Function

        ''' <summary>
        ''' Builds the bordered sub-period table: a centred heading with Running_Dasa on a second
        ''' line, a four-field header row, one row per antaradt entry, blank filler rows, then a
        ''' Ruling Planets heading and the nested grid from Getpdftable_RP built from RPinfoObj. The
        ''' result is returned as Object, so callers cast it or use it late-bound.
        ''' </summary>
        Public Function Getpdftable_AntarDasa(ByVal antaradt As Object, Optional ByVal Running_Dasa As String = "", Optional ByVal mytablewidth As Integer = 365) As Object
            Dim pdfdttbl As New System.Windows.Documents.Table
            pdfdttbl.BorderThickness = New Thickness(1)
            pdfdttbl.BorderBrush = New SolidColorBrush(Media.Colors.Black)

            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            pdfdttbl.Padding = New System.Windows.Thickness(0, 2, 2, 2)
            pdfdttbl.Margin = New System.Windows.Thickness(0, 2, 2, 2)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)
            ' Header and key arrays are parallel: header z1 is filled from key z1 of each entry,
            ' so From shows DStartDt and To shows EndDt.
            Dim subtitle_dttable() As String = New String() {"Antara", "From", "To", "Period"}
            Dim coldtls() As String = New String() {"Antara", "DStartDt", "EndDt", "Period"}

            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
            ' Eight units are held back. With the default 365, the remaining 357 splits
            ' 15/29/29/27 percent into about 53.6, 103.5, 103.5 and 96.4.
            mytablewidth = mytablewidth - 8
            pdfdttbl.Columns(0).Width = New System.Windows.GridLength((mytablewidth * 15) / 100)
            pdfdttbl.Columns(1).Width = New System.Windows.GridLength((mytablewidth * 29) / 100)
            pdfdttbl.Columns(2).Width = New System.Windows.GridLength((mytablewidth * 29) / 100)
            pdfdttbl.Columns(3).Width = New System.Windows.GridLength((mytablewidth * 27) / 100)


            Dim tblrw As New System.Windows.Documents.TableRow
            ' vbNewLine places the running period text on its own line under the heading, inside
            ' the same paragraph and cell.
            Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Running Dasa /Bhukti" + vbNewLine + Running_Dasa))
            tblpara.TextAlignment = System.Windows.TextAlignment.Center
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 16
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblpara.Padding = New System.Windows.Thickness(0)
            tblpara.Margin = New System.Windows.Thickness(0)
            Dim tblcl As New System.Windows.Documents.TableCell(tblpara)
            ' Spanning four columns stretches the heading across all the data columns.
            tblcl.ColumnSpan = 4
            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblcl.BorderThickness = New Thickness(0, 0, 0, 1)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            Dim tblcl2 As System.Windows.Documents.TableCell
            For z1 As Integer = 0 To subtitle_dttable.Length - 1
                Dim tblpara2 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(subtitle_dttable(z1)))
                tblpara2.Foreground = New SolidColorBrush(Media.Colors.Black)
                tblpara2.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                tblpara2.FontSize = 14
                tblpara2.FontWeight = System.Windows.FontWeights.Bold
                tblpara2.Padding = New System.Windows.Thickness(1)
                tblcl2 = New System.Windows.Documents.TableCell(tblpara2)
                tblrw.Cells.Add(tblcl2)
            Next
            tblrowgrp.Rows.Add(tblrw)
            ' antaradt is read late-bound through its length property, so it must expose one, as
            ' an array does. Each element is indexed by the four keys above.
            For j1 As Integer = 0 To antaradt.length - 1
                tblrw = New System.Windows.Documents.TableRow

                For z1 As Integer = 0 To coldtls.Length - 1
                    Dim tstval As String = antaradt(j1)(coldtls(z1))
                    Dim tblpara1 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(tstval))
                    tblpara1.Padding = New System.Windows.Thickness(1)
                    Dim tblcl4 As New System.Windows.Documents.TableCell(tblpara1)
                    tblrw.Cells.Add(tblcl4)
                Next
                tblrowgrp.Rows.Add(tblrw)
            Next
            ' Counts down from 8 to the entry count, adding 9 minus that count blank rows. For
            ' example, 5 entries give fillers for 8, 7, 6 and 5, which is four, for nine rows in
            ' all. With at most nine entries the data and filler rows always total nine, and nine
            ' or more entries add none.
            For j = 8 To antaradt.length Step -1
                tblrw = New System.Windows.Documents.TableRow
                Dim tblpara1 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("  "))
                ' White text on two spaces gives each filler row a line of height while leaving it
                ' visually empty.
                tblpara1.Foreground = New SolidColorBrush(Media.Colors.White)
                Dim tblcl4 As New System.Windows.Documents.TableCell(tblpara1)
                tblpara1.Padding = New System.Windows.Thickness(1)
                tblcl4.ColumnSpan = 4
                tblrw.Cells.Add(tblcl4)
                tblrowgrp.Rows.Add(tblrw)

            Next
            tblrw = New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Ruling Planets"))
            tblpara.TextAlignment = System.Windows.TextAlignment.Center
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 16
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblpara.Padding = New System.Windows.Thickness(0)
            tblpara.Margin = New System.Windows.Thickness(0)
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.ColumnSpan = 4
            tblcl.Padding = New System.Windows.Thickness(0)
            ' A top border on this heading cell draws the line that separates the sub-period rows
            ' from the ruling planets section.
            tblcl.BorderThickness = New Thickness(0, 1, 0, 0)

            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow
            ' Passes the width already reduced by 8. Getpdftable_RP lays out its columns at fixed
            ' widths regardless of this value.
            tblcl = New System.Windows.Documents.TableCell(Getpdftable_RP(RPinfoObj, mytablewidth))
            tblcl.ColumnSpan = 4
            tblcl.Padding = New System.Windows.Thickness(0)
            tblcl.BorderThickness = New Thickness(0, 1, 0, 0)

            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)
            Return pdfdttbl
        End Function

        ''' <summary>
        ''' Places the first ten entries of sourcedt in a four-column grid of fixed widths 125, 53,
        ''' 120 and 57, 355 in total. Entries 0 to 3 fill the first row, 4 to 7 the second, and 8
        ''' and 9 the third, where 9 spans the last three columns. Odd-indexed entries, which land
        ''' in the second and fourth columns, are bold. Each entry needs a keyval field, and fewer
        ''' than ten entries throws.
        ''' </summary>
        Private Function Getpdftable_RP(ByVal sourcedt As Object, ByVal mytablewidth As Integer) As Object

            Dim pdfdttbl As New System.Windows.Documents.Table

            Dim tblclm As System.Windows.Documents.TableColumn = New System.Windows.Documents.TableColumn
            mytablewidth = mytablewidth - 10
            tblclm = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(125)
            pdfdttbl.Columns.Add(tblclm)
            tblclm = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(53)
            pdfdttbl.Columns.Add(tblclm)

            tblclm = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(120)
            pdfdttbl.Columns.Add(tblclm)

            tblclm = New System.Windows.Documents.TableColumn
            tblclm.Width = New GridLength(57)
            pdfdttbl.Columns.Add(tblclm)

            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            pdfdttbl.Padding = New System.Windows.Thickness(0)
            pdfdttbl.Margin = New System.Windows.Thickness(0)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)

            Dim tblrw As New System.Windows.Documents.TableRow
            ' Every cell reads the keyval field of one entry by fixed index, so the order of
            ' RPinfoObj decides what appears where.
            Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(0)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.FontSize = 14
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            Dim tblcl As New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(1)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.FontSize = 14
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(2)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.FontSize = 14
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(3)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblpara.FontSize = 14
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(4)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.FontSize = 14
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(5)("keyval")))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.FontSize = 14
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(6)("keyval")))
            tblpara.Padding = New System.Windows.Thickness(0)
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.FontSize = 14
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(7)("keyval")))
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 1)
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.FontSize = 14
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblrowgrp.Rows.Add(tblrw)

            tblrw = New System.Windows.Documents.TableRow

            ' Only the third row sets Tahoma explicitly; the first two rows inherit the document
            ' font that GenerateReport sets.
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(8)("keyval")))
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 14
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 0)
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblrw.Cells.Add(tblcl)

            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(sourcedt(9)("keyval")))
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 14
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Padding = New System.Windows.Thickness(0, 1, 0, 0)
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            ' Spanning three columns lets entry 9 use the width of the last three columns (298
            ' units) instead of a single narrow bold column.
            tblcl.ColumnSpan = 3

            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)


            Return pdfdttbl

        End Function

        ''' <summary>
        ''' Builds the eleven-column planet table on a fixed 965-unit width: a title row, a bold
        ''' header row, then one row per PlanetObj entry. The column set follows ChartMethod as in
        ''' the house table, and the 15 percent slot goes to the star name column. Any exception is
        ''' swallowed, after which the function ends without a Return, so the caller then receives
        ''' Nothing.
        ''' </summary>
        Public Function getpdftable_Planets() As System.Windows.Documents.Table
            Try


                Dim subtitle_dttable() As String
                Dim coldtls() As String
                ' Both layouts use the same eleven keys in a different order, so only the position
                ' of each column changes, not which fields are shown.
                If userInfoObj(0)("ChartMethod") = "1" Then
                    coldtls = New String() {"Name", "Logo", "HouseNo", "DMS", "StarName", "pada", "starLord", "sub", "Name_R", "Rasi", "Retro"}
                    subtitle_dttable = New String() {"Planet", "In", "House", "D°M'S''", "Star Name", "Pada", "Star Lord", "Sub Lord", "Exalt", "Sign", "Motion"}
                Else
                    coldtls = New String() {"Name", "Logo", "HouseNo", "starLord", "sub", "sub-sub", "Name_R", "Rasi", "Retro", "StarName", "DMS"}
                    subtitle_dttable = New String() {"Planet", "In", "House", "Star Lord", "Sub Lord", "Sub-Sub", "Exalt", "Sign", "Motion", "Star Name", "D°M'S''"}
                End If
                Dim pdfdttbl As New System.Windows.Documents.Table
                pdfdttbl.BorderThickness = New Thickness(1)
                pdfdttbl.BorderBrush = New SolidColorBrush(Media.Colors.Black)

                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                pdfdttbl.Columns.Add(New System.Windows.Documents.TableColumn)
                ' A fixed total instead of a parameter. The percentages add to 100 in both
                ' layouts; for "1" the widths are 96.5, 67.55, 77.2, 77.2, 144.75, 77.2, 77.2,
                ' 77.2, 67.55, 77.2 and 125.45.
                Dim ttltblwidth As Integer = 965
                pdfdttbl.Columns(0).Width = New System.Windows.GridLength((ttltblwidth * 10) / 100)
                pdfdttbl.Columns(1).Width = New System.Windows.GridLength((ttltblwidth * 7) / 100)
                pdfdttbl.Columns(2).Width = New System.Windows.GridLength((ttltblwidth * 8) / 100)
                pdfdttbl.Columns(3).Width = New System.Windows.GridLength((ttltblwidth * 8) / 100)
                pdfdttbl.Columns(4).Width = New System.Windows.GridLength((ttltblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 15, 8)) / 100)
                pdfdttbl.Columns(5).Width = New System.Windows.GridLength((ttltblwidth * 8) / 100)
                pdfdttbl.Columns(6).Width = New System.Windows.GridLength((ttltblwidth * 8) / 100)
                pdfdttbl.Columns(7).Width = New System.Windows.GridLength((ttltblwidth * 8) / 100)
                pdfdttbl.Columns(8).Width = New System.Windows.GridLength((ttltblwidth * 7) / 100)
                pdfdttbl.Columns(9).Width = New System.Windows.GridLength((ttltblwidth * IIf(userInfoObj(0)("ChartMethod") = "1", 8, 15)) / 100)
                pdfdttbl.Columns(10).Width = New System.Windows.GridLength((ttltblwidth * 13) / 100)

                pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
                Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)

                Dim tblrw As New System.Windows.Documents.TableRow
                Dim tblpara As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Planets  Information"))
                tblpara.TextAlignment = System.Windows.TextAlignment.Center
                tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                tblpara.Padding = New System.Windows.Thickness(5)
                tblpara.FontSize = 20
                Dim tblcl As New System.Windows.Documents.TableCell(tblpara)
                ' Spans all eleven columns; it must track the column count above.
                tblcl.ColumnSpan = 11

                tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
                tblcl.BorderThickness = New Thickness(0, 0, 0, 1)

                tblrw.Cells.Add(tblcl)
                tblrowgrp.Rows.Add(tblrw)

                tblrw = New System.Windows.Documents.TableRow

                Dim tblcl2 As System.Windows.Documents.TableCell
                ' Loops over the length of coldtls but reads subtitle_dttable, so the two arrays
                ' must stay equal in length.
                For z1 As Integer = 0 To coldtls.Length - 1
                    Dim tblpara2 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(subtitle_dttable(z1)))
                    tblpara2.Foreground = New SolidColorBrush(Media.Colors.Black)
                    tblpara2.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
                    tblpara2.FontSize = 14
                    tblpara2.FontWeight = System.Windows.FontWeights.Bold
                    tblpara2.Padding = New System.Windows.Thickness(5)
                    tblcl2 = New System.Windows.Documents.TableCell(tblpara2)
                    tblrw.Cells.Add(tblcl2)
                Next
                tblrowgrp.Rows.Add(tblrw)
                ' PlanetObj is late-bound and must expose length. An empty collection leaves only
                ' the title and header rows.
                For j As Integer = 0 To PlanetObj.length - 1
                    tblrw = New System.Windows.Documents.TableRow
                    For z1 As Integer = 0 To coldtls.Length - 1
                        Dim tstval As String = ""

                        ' Selects the column whose key is Name_R in either layout (index 8 for
                        ' "1", index 6 otherwise) and reduces its value to one marker: text
                        ' containing "-^" shows "^", text containing "-v" shows "v", and anything
                        ' else shows nothing.
                        If z1 = IIf(userInfoObj(0)("ChartMethod") = "1", 8, 6) Then
                            tstval = PlanetObj(j)(coldtls(z1)).ToString
                            ' The "-^" test runs first, so a value containing both markers shows
                            ' "^".
                            If tstval.Contains("-^") Then
                                tstval = "^"
                            ElseIf tstval.Contains("-v") Then
                                tstval = "v"
                            Else
                                tstval = ""
                            End If
                        Else
                            tstval = PlanetObj(j)(coldtls(z1)).ToString
                        End If
                        Dim tblpara1 As New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(tstval))
                        ' Data cells use 16-point text, larger than the 14-point headers.
                        tblpara1.FontSize = 16
                        tblpara1.Padding = New System.Windows.Thickness(2)
                        Dim tblcl4 As New System.Windows.Documents.TableCell(tblpara1)
                        tblrw.Cells.Add(tblcl4)
                    Next
                    tblrowgrp.Rows.Add(tblrw)
                Next

                Return pdfdttbl
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Returns the same heading-plus-body table as getpdftable_UserPersonality for either the
        ''' prediction or the notes text of PredictionObj(0), chosen by type. With an empty
        ''' PredictionObj, only the heading is filled and the body is empty. A type other than
        ''' "prediction" or "notes" leaves both the heading and the body empty.
        ''' </summary>
        Public Function getpdftable_UserPrediction(ByVal type As String, ByVal PredictionObj As Object) As System.Windows.Documents.Table

            Dim Prediction As String = ""
            Dim chartnotes As String = ""
            Dim pdfdttbl As New System.Windows.Documents.Table
            pdfdttbl.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
            Dim tblrowgrp As System.Windows.Documents.TableRowGroup = pdfdttbl.RowGroups(0)
            Dim tblpara As Paragraph
            Dim tblcl As System.Windows.Documents.TableCell
            ' PredictionObj is late-bound and must expose length. Only element 0 is ever read.
            If PredictionObj.length > 0 Then
                Select Case type
                    Case "prediction"
                        ' Formatting with an empty argument yields "Prediction  :" with two
                        ' spaces, while the empty-input branch below writes "Prediction :" with
                        ' one.
                        Prediction = String.Format("Prediction  :{0}", "")

                        Try
                            ' IIf evaluates both arms, so when the field is Nothing the ToString
                            ' call throws. The Catch then leaves chartnotes empty, which is the
                            ' same body the first arm would give.
                            chartnotes = IIf(IsNothing(PredictionObj(0)("Prediction")), "", PredictionObj(0)("Prediction").ToString)
                        Catch ex As Exception

                        End Try
                    Case "notes"
                        Prediction = String.Format("Notes :{0}", "")
                        ' Unlike the prediction branch, this read is unguarded, so a missing
                        ' chartnotes field throws to the caller.
                        chartnotes = PredictionObj(0)("chartnotes").ToString
                End Select
            Else

                Select Case type
                    Case "prediction"
                        Prediction = "Prediction :"
                    Case "notes"
                        Prediction = "Notes :"
                End Select

            End If

            Dim tblrw As New System.Windows.Documents.TableRow
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(Prediction))
            tblpara.TextAlignment = System.Windows.TextAlignment.Left
            tblpara.Foreground = New SolidColorBrush(Media.Colors.Black)
            tblpara.FontFamily = New System.Windows.Media.FontFamily("Tahoma")
            tblpara.FontSize = 16
            tblpara.Padding = New System.Windows.Thickness(5)
            tblpara.FontWeight = System.Windows.FontWeights.Bold
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblcl.BorderBrush = New SolidColorBrush(Media.Colors.Black)
            tblcl.BorderThickness = New Thickness(0, 0, 0, 1)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)
            tblrw = New System.Windows.Documents.TableRow
            ' The body paragraph is justified and left at the default font size, unlike the bold
            ' 16-point heading.
            tblpara = New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(chartnotes))
            tblpara.TextAlignment = System.Windows.TextAlignment.Justify
            tblcl = New System.Windows.Documents.TableCell(tblpara)
            tblpara.Padding = New System.Windows.Thickness(5, 5, 5, 0)
            tblrw.Cells.Add(tblcl)
            tblrowgrp.Rows.Add(tblrw)
            Return pdfdttbl
        End Function

        Protected Sub DefineHeader()
        End Sub

        ''' <summary>
        ''' Called once per GenerateReport, after fdoc is created and before the save, so an
        ''' override adds its blocks to fdoc here. The base does nothing, which yields an empty
        ''' document.
        ''' </summary>
        Protected Overridable Sub DefineBody()
            'Implement in derived classes

        End Sub

        Protected Sub DefineFooter()
        End Sub

        ''' <summary>
        ''' Each read makes sure AstroReports and the client subfolder exist and returns the
        ''' subfolder, named ClientName-ClientID from userInfoObj(0). A client name X with ID 7, for
        ''' example, gives a folder X-7.
        ''' </summary>
        Public ReadOnly Property ClientReportsFolder As String
            Get
                Dim reportsBase = EnsureAstroReportsFolder()
                Dim ClientID As String = userInfoObj(0)("ClientID")
                Dim ClientName As String = userInfoObj(0)("ClientName")
                Dim clientreportsbase As String = System.IO.Path.Combine(reportsBase, ClientName + "-" + ClientID)
                If Not System.IO.Directory.Exists(clientreportsbase) Then
                    System.IO.Directory.CreateDirectory(clientreportsbase)
                End If
                Return clientreportsbase
            End Get
        End Property

        ''' <summary>
        ''' Runs the whole pipeline: build the file name, create a fresh A4 FlowDocument, let
        ''' DefineBody fill it, then pass it with the A4 page size and userInfoObj to
        ''' ReportsUtil.SaveReport. Any exception is written to the console and reported as
        ''' String.Empty, so callers must test for an empty result.
        ''' </summary>
        Public Function GenerateReport() As String Implements IAstroReport.GenerateReport
            Try
                ' The name is [ReportType-]ClientName-ChartType-ChartID.pdf. For example, type
                ' Full, client X, chart HC and ID 5 give Full-X-HC-5.pdf, and with ReportType
                ' empty the prefix is dropped.
                Dim fileName As String = (IIf(String.IsNullOrEmpty(ReportType), "", ReportType + "-")) + userInfoObj(0)("ClientName") + "-" + userInfoObj(0)("ChartType") + "-" + userInfoObj(0)("ChartID") + ".pdf"
                fdoc = New FlowDocument()
                ' Page size, padding and column width all come from PrintLayout.A4Content. Setting
                ' ColumnWidth controls how many columns the flow document splits each page into.
                fdoc.PageWidth = PrintLayout.A4Content.Size.Width
                fdoc.PageHeight = PrintLayout.A4Content.Size.Height
                fdoc.PagePadding = PrintLayout.A4Content.Margin
                fdoc.ColumnWidth = PrintLayout.A4Content.ColumnWidth
                ' Tahoma becomes the document-wide default, which table cells without their own
                ' font inherit.
                fdoc.FontFamily = New FontFamily("Tahoma")
                ' Must come after the FlowDocument setup, because overrides write into the fdoc
                ' created just above.
                DefineBody()

                ' ClientReportsFolder is read twice in this method, and each read re-checks the
                ' folders. The returned path carries the .pdf name.
                Dim pdffullpathname = System.IO.Path.Combine(ClientReportsFolder, fileName)
                ' The save call receives the same base name with an .xps extension, the A4 page
                ' size, userInfoObj and an empty final argument.
                ReportsUtil.SaveReport(IO.Path.Combine(ClientReportsFolder, IO.Path.GetFileNameWithoutExtension(fileName) + ".xps"), Me.fdoc, PrintLayout.A4.Size, userInfoObj, "")


                Return pdffullpathname
            Catch ex As Exception
                ' Only the message reaches the console; the caller sees nothing beyond the empty
                ' string returned next.
                Console.WriteLine(ex.Message)
                Return String.Empty
            End Try
        End Function


#Region "IDisposable Support"
        ''' <summary>
        ''' Set by the first Dispose call, so repeated calls do nothing further.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Neither branch releases any resources. A derived class holding resources can override
        ''' this to add cleanup.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region
    End Class
End Namespace
