'------------------------------------------------------------------------------
' Stand-in for PdfSharp.Xps, which no registry here serves: a small replacement
' with only the members ReportsUtil.SaveReport calls (XpsModel.XpsDocument.Open,
' XpsConverter.Convert). It writes one PDF page per FixedPage, of the page's size,
' and draws in black the text of every Glyphs element in the font the XPS embeds,
' under the RenderTransform matrices (attribute form) of its Canvas ancestors and
' its own. Paths, lines, images, brushes and glyph advances are left out. The PDF
' itself is written by PDFsharp.
'------------------------------------------------------------------------------
Imports System.IO
Imports System.IO.Packaging
Imports System.Xml.Linq
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace XpsModel
    ''' <summary>
    ''' An XPS package opened read-only; Dispose closes it.
    ''' </summary>
    Public Class XpsDocument
        Implements IDisposable

        Friend ReadOnly Package As Package

        Private Sub New(ByVal package As Package)
            Me.Package = package
        End Sub

        Public Shared Function Open(ByVal path As String) As XpsDocument
            Return New XpsDocument(Package.Open(path, FileMode.Open, FileAccess.Read))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Package.Close()
        End Sub
    End Class
End Namespace

Public Class XpsConverter
    Private Const FixedRepresentation As String = "http://schemas.microsoft.com/xps/2005/06/fixedrepresentation"
    Private Shared ReadOnly Fonts As New EmbeddedFonts()

    ''' <summary>
    ''' Writes the docIndex-th document of the package's FixedDocumentSequence to pdfFilename.
    ''' </summary>
    Public Shared Sub Convert(ByVal document As XpsModel.XpsDocument, ByVal pdfFilename As String, ByVal docIndex As Integer)
        If GlobalFontSettings.FontResolver IsNot Fonts Then GlobalFontSettings.FontResolver = Fonts
        Dim package = document.Package
        Dim startUri = PackUriHelper.ResolvePartUri(New Uri("/", UriKind.Relative), package.GetRelationshipsByType(FixedRepresentation).First().TargetUri)
        Dim documentUri = ChildSources(package, startUri, "DocumentReference")(docIndex)
        Using pdf As New PdfDocument()
            For Each pageUri In ChildSources(package, documentUri, "PageContent")
                Dim fixedPage = ReadPart(package, pageUri)
                Dim page = pdf.AddPage()
                page.Width = XUnit.FromPresentation(Num(fixedPage, "Width"))
                page.Height = XUnit.FromPresentation(Num(fixedPage, "Height"))
                Using gfx = XGraphics.FromPdfPage(page, XGraphicsUnit.Presentation)
                    DrawChildren(gfx, package, pageUri, fixedPage)
                End Using
            Next
            pdf.Save(pdfFilename)
        End Using
    End Sub

    Private Shared Function ReadPart(ByVal package As Package, ByVal partUri As Uri) As XElement
        Using stream = package.GetPart(partUri).GetStream(FileMode.Open, FileAccess.Read)
            Return XDocument.Load(stream).Root
        End Using
    End Function

    ''' <summary>
    ''' The part URIs that the Source attributes of the named children point at, in order.
    ''' </summary>
    Private Shared Function ChildSources(ByVal package As Package, ByVal partUri As Uri, ByVal childName As String) As List(Of Uri)
        Return ReadPart(package, partUri).Elements().Where(Function(e) e.Name.LocalName = childName).
            Select(Function(e) PackUriHelper.ResolvePartUri(partUri, New Uri(e.Attribute("Source").Value, UriKind.Relative))).ToList()
    End Function

    Private Shared Sub DrawChildren(ByVal gfx As XGraphics, ByVal package As Package, ByVal pageUri As Uri, ByVal parent As XElement)
        For Each element In parent.Elements()
            If element.Name.LocalName = "Canvas" Then
                Dim state = gfx.Save()
                ApplyRenderTransform(gfx, element)
                DrawChildren(gfx, package, pageUri, element)
                gfx.Restore(state)
            ElseIf element.Name.LocalName = "Glyphs" Then
                DrawGlyphs(gfx, package, pageUri, element)
            End If
        Next
    End Sub

    Private Shared Sub ApplyRenderTransform(ByVal gfx As XGraphics, ByVal element As XElement)
        Dim matrix = element.Attribute("RenderTransform")
        If matrix Is Nothing Then Return
        Dim m = matrix.Value.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        gfx.MultiplyTransform(New XMatrix(m(0), m(1), m(2), m(3), m(4), m(5)))
    End Sub

    Private Shared Sub DrawGlyphs(ByVal gfx As XGraphics, ByVal package As Package, ByVal pageUri As Uri, ByVal glyphs As XElement)
        Dim text As String = glyphs.Attribute("UnicodeString")?.Value
        If String.IsNullOrEmpty(text) Then Return
        ' A UnicodeString that starts with "{" is escaped with a leading "{}".
        If text.StartsWith("{}") Then text = text.Substring(2)
        Dim fontUri = PackUriHelper.ResolvePartUri(pageUri, New Uri(glyphs.Attribute("FontUri").Value, UriKind.Relative))
        Dim font As New XFont(Fonts.Load(package, fontUri), Num(glyphs, "FontRenderingEmSize"))
        Dim state = gfx.Save()
        ApplyRenderTransform(gfx, glyphs)
        gfx.DrawString(text, font, XBrushes.Black, Num(glyphs, "OriginX"), Num(glyphs, "OriginY"), XStringFormats.BaseLineLeft)
        gfx.Restore(state)
    End Sub

    Private Shared Function Num(ByVal element As XElement, ByVal name As String) As Double
        Return Double.Parse(element.Attribute(name).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Hands PDFsharp the fonts embedded in the XPS, each under its part URI as family name.
    ''' </summary>
    Private Class EmbeddedFonts
        Implements IFontResolver

        Private ReadOnly faces As New Dictionary(Of String, Byte())

        Public Function Load(ByVal package As Package, ByVal fontUri As Uri) As String
            Dim name = fontUri.OriginalString
            If faces.ContainsKey(name) Then Return name
            Dim data As Byte()
            Using stream = package.GetPart(fontUri).GetStream(FileMode.Open, FileAccess.Read), buffer As New MemoryStream()
                stream.CopyTo(buffer)
                data = buffer.ToArray()
            End Using
            ' An obfuscated font (.odttf) is named by a GUID whose 16 bytes, in the order written,
            ' are XORed in reverse over the font's first 32 bytes.
            If name.EndsWith(".odttf", StringComparison.OrdinalIgnoreCase) Then
                Dim hex = Path.GetFileNameWithoutExtension(name).Replace("-", "")
                For i = 0 To 31
                    data(i) = data(i) Xor System.Convert.ToByte(hex.Substring((15 - i Mod 16) * 2, 2), 16)
                Next
            End If
            faces(name) = data
            Return name
        End Function

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return If(faces.ContainsKey(familyName), New FontResolverInfo(familyName), Nothing)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return faces(faceName)
        End Function
    End Class
End Class
