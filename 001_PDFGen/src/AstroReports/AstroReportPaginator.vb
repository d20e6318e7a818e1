' Wraps a FlowDocument's own paginator and adds a header band and a footer to each page that
' GetPage returns. The constructor copies client and astrologer details from the first row of a
' late-bound table into label strings. GetPage then rebuilds the header and footer visuals on each
' call from those strings, a logo image and the current page number. Page count, validity and
' source are passed through from the inner paginator. Page size is held here and used both for the
' layout and for the size of the returned page.
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Namespace AstroReports

    Public Class AstroReportPaginator
        Inherits DocumentPaginator

        ''' <summary>
        ''' GetPage uses this both to place the footer pieces against the bottom edge and as the
        ''' size of the page it returns; the setter changes only this copy.
        ''' </summary>
        Private _pageSize As Size
        ''' <summary>
        ''' Each page starts as this paginator's output, and the page count, validity and source are
        ''' answered by it, so this class never adds or removes pages.
        ''' </summary>
        Private _paginator As DocumentPaginator
        Private _flowDocument As FlowDocument
        Private _Headertext As String
        Private _FooterText As String
        Private _AstrlogerName As String
        Private _AstrlogerMobile As String
        Private _AstrlogerEmail As String
        Private _AstrlogerAddress As String
        Private _clientName As String
        Private _clientMobile As String
        Private _clientEmail As String
        Private _clientAddress As String = ""
        ''' <summary>
        ''' Kept after construction because the logo lookup reads the AstroFolder column from its
        ''' first row each time GetPage runs.
        ''' </summary>
        Private _Clientdetails As Object

        ''' <summary>
        ''' _paginator is assigned before any detail field is read, so paging still works if reading
        ''' the details fails. A null value reads as empty. A missing column is only written to the
        ''' console, and fields not yet reached stay unset; _clientAddress starts empty, as GetPage
        ''' calls Trim on it.
        ''' </summary>
        Public Sub New(ByVal flowDocument As FlowDocument, ByVal pageSize As Size, ByVal Clientdetails_dt As Object, ByVal FooterText As String)

            Try


                _flowDocument = flowDocument

                _Clientdetails = Clientdetails_dt
                _pageSize = pageSize

                Dim idp As IDocumentPaginatorSource = _flowDocument
                ' The FlowDocument's own paginator does the flow layout; this class only adds
                ' visuals around the pages it produces.
                _paginator = idp.DocumentPaginator

                ' Only row 0 is read; any further rows are ignored.
                _clientName = Convert.ToString(Clientdetails_dt(0)("ClientName"))
                ' If evaluates only the branch the test picks, so a null mobile is never converted.
                _clientMobile = If(Clientdetails_dt(0)("Mobile") = Nothing, "", Clientdetails_dt(0)("Mobile").ToString())
                _clientAddress = Convert.ToString(Clientdetails_dt(0)("Address"))
                _clientEmail = Convert.ToString(Clientdetails_dt(0)("Email"))

                ' The label is prepended only when the value has non-blank text, and the untrimmed
                ' value is kept: a mobile of "12345" becomes "Mobile : 12345", while "   " stays "
                ' " with no label.
                _clientAddress = IIf(String.IsNullOrEmpty(_clientAddress.Trim), "", "Address : ") + _clientAddress
                _clientMobile = IIf(String.IsNullOrEmpty(_clientMobile.Trim), "", "Mobile : ") + _clientMobile
                _clientEmail = IIf(String.IsNullOrEmpty(_clientEmail.Trim), "", "Email ID : ") + _clientEmail

                ' Astrologer values are stored without labels and appear only in the footer.
                _AstrlogerName = Convert.ToString(Clientdetails_dt(0)("AstrlogerName"))
                _AstrlogerAddress = Convert.ToString(Clientdetails_dt(0)("AstrlogerAddress"))
                _AstrlogerMobile = Convert.ToString(Clientdetails_dt(0)("AstrlogerMobile"))
                _AstrlogerEmail = Convert.ToString(Clientdetails_dt(0)("AstrlogerEmail"))

            Catch ex As Exception
                ' No exception reaches the caller, and GetPage's & concatenations treat any field
                ' left Nothing as empty text.
                System.Console.WriteLine(ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' GetHbitmap hands out a new GDI bitmap handle that the .NET bitmap does not own; this
        ''' import lets Bitmap2BitmapImage free it, otherwise each call would leave a GDI handle
        ''' behind.
        ''' </summary>
        Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

        ''' <summary>
        ''' Converts a System.Drawing bitmap into a BitmapSource that a WPF Image can show. The
        ''' BitmapSource keeps its own copy, so the GDI bitmap is deleted once it is made.
        ''' </summary>
        Public Function Bitmap2BitmapImage(ByVal bitmap As System.Drawing.Bitmap) As BitmapSource
            Dim hBitmap As IntPtr = bitmap.GetHbitmap()
            Try
                ' Int32Rect.Empty takes the whole bitmap, and IntPtr.Zero passes no palette.
                Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
            Finally
                DeleteObject(hBitmap)
            End Try
        End Function

        Public Overrides ReadOnly Property IsPageCountValid() As Boolean
            Get
                Return _paginator.IsPageCountValid
            End Get
        End Property

        Public Overrides ReadOnly Property PageCount() As Integer
            Get
                Return _paginator.PageCount
            End Get
        End Property

        Public Overrides Property PageSize() As Size
            Get
                Return _pageSize
            End Get
            Set(ByVal value As Size)
                _pageSize = value
            End Set
        End Property

        Public Overrides ReadOnly Property Source() As IDocumentPaginatorSource
            Get
                Return _paginator.Source
            End Get
        End Property

        ''' <summary>
        ''' Asks the inner paginator for the same page number, then stacks a header, that page's
        ''' visual and the footer pieces into one ContainerVisual; children added later draw over
        ''' earlier ones where they overlap.
        ''' </summary>
        Public Overrides Function GetPage(ByVal pageNumber As Integer) As DocumentPage

            Dim originalPage As DocumentPage = _paginator.GetPage(pageNumber)

            Dim mainHostBorder As New Grid

            Dim border As New Border()

            border.BorderBrush = Brushes.Black
            ' Only the bottom edge is 2 thick, so the border draws a single rule under the header
            ' band.
            border.BorderThickness = New Thickness(0, 0, 0, 2)
            border.Padding = New Thickness(5)
            ' With no rows or columns defined, all children share one cell and are placed only by
            ' alignment and margins: logo left, second image right, name centred at the top,
            ' contact line centred lower and address at the bottom.
            Dim gridTopMain As New Grid

            Dim image As New Image()
            ' The logo is released once converted, so its file is not held open.
            Using logo As System.Drawing.Image = GetTortaDexLogo()
                image.Source = Bitmap2BitmapImage(logo)
            End Using
            ' Only the height is fixed, so the logo keeps its aspect ratio under the default
            ' Uniform stretch.
            image.Height = 60
            image.Margin = New Thickness(0, 5, 0, 5)
            image.HorizontalAlignment = HorizontalAlignment.Left
            gridTopMain.Children.Add(image)

            image = New Image()
            image.Source = Bitmap2BitmapImage(My.Resources.ganesha1)
            image.Width = 100
            image.Height = 60
            image.Margin = New Thickness(0, 5, 0, 5)
            ' Fill forces the image into the full 100 by 60 box even when its aspect ratio
            ' differs.
            image.Stretch = Stretch.Fill
            image.HorizontalAlignment = HorizontalAlignment.Right
            gridTopMain.Children.Add(image)
            gridTopMain.Margin = New Thickness(0, 5, 0, 5)


            Dim textblock As New TextBlock()
            textblock.Text = _clientName
            textblock.FontSize = 22
            textblock.FontWeight = FontWeights.Bold
            textblock.Foreground = New SolidColorBrush(Colors.Black)
            textblock.Margin = New Thickness(0, 10, 0, 0)
            textblock.HorizontalAlignment = HorizontalAlignment.Center
            textblock.VerticalAlignment = VerticalAlignment.Top
            gridTopMain.Children.Add(textblock)

            border.Child = gridTopMain
            '--------------Client Datails---
            textblock = New TextBlock()
            ' A blank mobile or email leaves an empty part, so with only the email set the line is
            ' a tab followed by the labelled email.
            textblock.Text = _clientMobile & vbTab & _clientEmail
            textblock.FontSize = 12
            textblock.Foreground = New SolidColorBrush(Colors.Black)
            ' The top margin of 30 pushes this line below the 22-point name, which starts 10 down
            ' in the same cell.
            textblock.Margin = New Thickness(0, 30, 0, 0)
            textblock.HorizontalAlignment = HorizontalAlignment.Center
            textblock.VerticalAlignment = VerticalAlignment.Center
            gridTopMain.Children.Add(textblock)
            border.Child = gridTopMain
            '----------- Set Contacts-----------------------------
            Dim contactAddress As New TextBlock()
            ' Trim first drops trailing newlines so no trailing comma appears; then "line one"
            ' CRLF "line two" becomes "line one, line two".
            contactAddress.Text = _clientAddress.Trim().Replace(vbCrLf, ", ")
            contactAddress.FontSize = 12
            contactAddress.Foreground = New SolidColorBrush(Colors.Black)
            contactAddress.Margin = New Thickness(0, 0, 0, 0)
            contactAddress.HorizontalAlignment = HorizontalAlignment.Center
            contactAddress.VerticalAlignment = VerticalAlignment.Bottom
            gridTopMain.Children.Add(contactAddress)
            border.Child = gridTopMain
            '-----------End Of Setting Contacts-----------------------------


            ' Make the header and footer ContainerVisual
            Dim ctvHeaderFooter = New ContainerVisual

            ' The header band is as tall as the top margin value from PrintLayout.A4Content.
            Dim headerMargin As Decimal = PrintLayout.A4Content.Margin.Top

            ' These elements never sit in a layout panel, so they are arranged by hand at fixed
            ' page coordinates.
            border.Arrange(New Rect(New Point(PrintLayout.A4Content.Margin.Left, 0), _
                                     New Size(_pageSize.Width - PrintLayout.A4Content.Margin.Left - PrintLayout.A4Content.Margin.Right - 20, headerMargin)))

            gridTopMain.Arrange(New Rect(New Point(PrintLayout.A4Content.Margin.Left - 50, 0), _
                                     New Size(_pageSize.Width - PrintLayout.A4Content.Margin.Left - PrintLayout.A4Content.Margin.Right, headerMargin)))


            ctvHeaderFooter.Children.Add(border)
            ' Added after the header, so the page content draws over the header wherever the two
            ' overlap.
            ctvHeaderFooter.Children.Add(originalPage.Visual)

            '----------------------Set Footeres-----------------
            Dim gridfooter As New Grid
            gridfooter.VerticalAlignment = VerticalAlignment.Bottom
            gridfooter.Margin = New Thickness(50, 0, 50, 20)
            Dim FooterTextleft As New TextBlock()

            FooterTextleft.Foreground = New SolidColorBrush(Colors.Black)
            FooterTextleft.Text = _AstrlogerName & vbCrLf & _AstrlogerAddress
            gridfooter.HorizontalAlignment = HorizontalAlignment.Left
            gridfooter.Children.Add(FooterTextleft)
            '--------------2
            Dim FooterTextright As New TextBlock()
            ' pageNumber is zero-based, so the first page shows 1; the leading newline moves the
            ' number down one line inside its box.
            FooterTextright.Text = vbCrLf & (pageNumber + 1).ToString() & vbTab
            FooterTextright.Foreground = New SolidColorBrush(Colors.Black)
            FooterTextright.HorizontalAlignment = HorizontalAlignment.Right
            FooterTextright.Padding = New Thickness(2)
            FooterTextright.FontSize = 16
            Dim FooterTextRight1 As New TextBlock()
            FooterTextRight1.Text = _AstrlogerMobile & vbCrLf & _AstrlogerEmail
            FooterTextRight1.Foreground = New SolidColorBrush(Colors.Black)
            FooterTextRight1.HorizontalAlignment = HorizontalAlignment.Right
            FooterTextRight1.Padding = New Thickness(2)
            FooterTextRight1.FontSize = 12



            ' Every footer piece is placed relative to the bottom edge using this value: the rule
            ' at height minus margin minus 40, the name and address grid at minus 30, mobile and
            ' email at plus 10, the notice at plus 26 and the page number at plus 30.
            Dim footerMargin As Decimal = PrintLayout.A4Content.Margin.Bottom


            Dim border1 As New Border()

            border1.BorderBrush = Brushes.Black
            border1.BorderThickness = New Thickness(0, 0, 0, 2)
            border1.Padding = New Thickness(5)

            textblock = New TextBlock()
            textblock.Text = vbCrLf & vbCrLf & "Printed on Astro Software which is available at https://www.reportsoftware.example"



            textblock.FontSize = 12
            textblock.Foreground = New SolidColorBrush(Colors.Black)
            textblock.Margin = New Thickness(0.0)
            textblock.HorizontalAlignment = HorizontalAlignment.Center

            textblock.Arrange(New Rect(
                                  New Point(0, _pageSize.Height - footerMargin + 26),
                                  New Size(_pageSize.Width, footerMargin + 10)))

            ' border1 has no child and draws only its bottom rule. The rule starts 50 from the
            ' left and is 110 narrower than the page, so it ends 60 from the right edge.
            border1.Arrange(New Rect(
                                  New Point(50.0, _pageSize.Height - footerMargin - 40),
                                  New Size(_pageSize.Width - 110, footerMargin)))


            gridfooter.Arrange(New Rect(
                                  New Point(0, _pageSize.Height - footerMargin - 30),
                                  New Size(_pageSize.Width, footerMargin)))


            FooterTextright.Arrange(New Rect(
                                  New Point(0, _pageSize.Height - footerMargin + 30),
                                  New Size(_pageSize.Width, footerMargin + 10)))
            ' Right-aligned in a box that starts at 0 and is 110 narrower than the page, so the
            ' mobile and email block ends 110 from the right edge and clears the page number,
            ' whose box spans the full width.
            FooterTextRight1.Arrange(New Rect(
                                  New Point(0, _pageSize.Height - footerMargin + 10),
                                  New Size(_pageSize.Width - 110, footerMargin)))


            ctvHeaderFooter.Children.Add(gridfooter)


            ctvHeaderFooter.Children.Add(textblock)
            ctvHeaderFooter.Children.Add(border1)

            ctvHeaderFooter.Children.Add(FooterTextright)
            ctvHeaderFooter.Children.Add(FooterTextRight1)


            ' The bleed and content boxes are copied from the inner page, so only the visual and
            ' the page size differ from what the inner paginator reported.
            Return New DocumentPage(ctvHeaderFooter, _pageSize, originalPage.BleedBox, originalPage.ContentBox)


        End Function


        ''' <summary>
        ''' Searches the AstroFolder directory for the fixed logo name with any extension and
        ''' returns the first match; with no match the astrotopbanner resource is returned. GetFiles
        ''' throws if the folder does not exist, and GetPage does not catch this.
        ''' </summary>
        Public Function GetTortaDexLogo() As System.Drawing.Image

            Dim astroFolder As String = _Clientdetails(0)("AstroFolder")

            Dim logoName As String = "tortadex-logo"

            For Each imagFile As String In Directory.GetFiles(astroFolder, logoName & ".*")
                ' The loop returns on the first match, so when several extensions exist, the file
                ' used depends on the order GetFiles returns them in.
                Return System.Drawing.Image.FromFile(imagFile)

            Next imagFile
            Return My.Resources.astrotopbanner
        End Function

    End Class


End Namespace
