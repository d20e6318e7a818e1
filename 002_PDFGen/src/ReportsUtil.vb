' Writes a FlowDocument out as a paginated XPS file, converts it to a PDF beside it, and opens the
' result with whatever program Windows associates with it. SaveReport sends the document through
' AstroReportPaginator into an XPS package, then reopens the finished file with PdfSharp's XPS
' reader to produce the PDF. ViewFile first runs InitializeReportViewer, which probes file
' associations once and caches in canOpenPDF and canOpenXPS whether each lookup succeeded.
' ViewFile then opens the PDF, else the XPS, else the folder. Association lookups fall back from
' the registry to AssocQueryString and then to FindExecutable.
Imports System.Drawing.Printing
Imports System.IO
Imports System.IO.Packaging
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps.Serialization

Imports PdfSharp.Xps

Imports PDFGen.AstroReports
Module ReportsUtil
    ''' <summary>
    ''' Set only by InitializeReportViewer; True means the .pdf association lookup returned without
    ''' throwing, and ViewFile then prefers the PDF.
    ''' </summary>
    Public canOpenPDF As Boolean = False
    Public canOpenXPS As Boolean = False
    ''' <summary>
    ''' Guards InitializeReportViewer so the probe runs once; after that both flags stay fixed even
    ''' if file associations change.
    ''' </summary>
    Private isReportViewerInitialized As Boolean = False
#Region "CONVERSION TO PDF"
    Public Sub SaveReport(outXps As String, fdoc As FlowDocument, pgSize As Size, Optional Clientdetails_dt As Object = Nothing, Optional ByVal FooterText As String = "")

        Try
            ' FileMode.Create overwrites any existing file at outXps, so an earlier report with
            ' the same name is replaced.
            Using xpsPackage As Package = Package.Open(outXps, FileMode.Create)
                Using tempxpsdoc As XpsDocument = New XpsDocument(xpsPackage, CompressionOption.Maximum)
                    Using xpsDoc As XpsDocument = New XpsDocument(xpsPackage)
                        Dim writer As XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(xpsDoc)
                        ' The paginator is written rather than the FlowDocument itself, so page
                        ' size, client details and footer text shape every page.
                        Dim paginator As PDFGen.AstroReports.AstroReportPaginator = New AstroReportPaginator(fdoc, pgSize, Clientdetails_dt, FooterText)
                        writer.Write(paginator)
                    End Using
                End Using
            End Using
            ' Conversion starts only after the Using blocks above have closed the package, so
            ' PdfSharp reads a complete XPS file from disk.
            Using xpsdoc As XpsModel.XpsDocument = XpsModel.XpsDocument.Open(outXps)
                Dim outputDirectory = Path.GetDirectoryName(outXps)
                Dim outputFilename = Path.GetFileNameWithoutExtension(outXps)
                ' The PDF takes the XPS file's base name in the same folder, e.g.
                ' C:\Reports\chart.xps gives C:\Reports\chart.pdf.
                Dim outpdf = Path.Combine(outputDirectory, $"{outputFilename}.pdf")
                XpsConverter.Convert(xpsdoc, outpdf, 0)
            End Using
        Catch ex As Exception
            ' A failure in writing or converting is passed on, so the caller reports it and
            ' returns no path.
            Throw
        End Try

    End Sub
#End Region

#Region "VIEW"
    Public Sub ViewFile(filepath As String)
        ' In VB string comparison Nothing equals String.Empty, so a null path also returns here
        ' without opening anything.
        If filepath = String.Empty Then Return

        ' Runs the one-time probe against this path's extensions; later calls reuse the cached
        ' flags.
        InitializeReportViewer(filepath)
        ' The extension of filepath is ignored: both file names are rebuilt from its folder and
        ' base name, so passing either the .xps or the .pdf path works.
        Dim dirname As String = Path.GetDirectoryName(filepath)
        Dim filename As String = Path.GetFileNameWithoutExtension(filepath)

        If canOpenPDF Then
            Dim pdfFile As String = Path.Combine(dirname, $"{filename}.pdf")
            OpenPdf(pdfFile)
        Else
            If canOpenXPS Then
                Dim xpsFile As String = Path.Combine(dirname, $"{filename}.xps")
                OpenXps(xpsFile)
            Else
                OpenFolder(dirname)

            End If
        End If


    End Sub

#Region "SELECTIVELY OPEN PDF, XPS or DIRECTORY and STORE IN REGISTRY KEY"
    Public Sub OpenPdf(filepath As String)
        ' A missing file is silently skipped; otherwise the document path is handed to the shell,
        ' which opens it with its associated program.
        If File.Exists(filepath) Then Process.Start(filepath)
    End Sub
    Public Sub OpenXps(filepath As String)
        If File.Exists(filepath) Then Process.Start(filepath)
    End Sub
    Public Sub OpenFolder(dirpath As String)
        ' Opening the folder in Explorer still lets the user reach the files when no viewer is
        ' associated.
        If Directory.Exists(dirpath) Then Process.Start("explorer.exe", dirpath)
    End Sub
    Public Sub InitializeReportViewer(filepath As String)
        If isReportViewerInitialized Then Return
        If filepath = String.Empty Then Return

        Dim dirname As String = Path.GetDirectoryName(filepath)
        Dim filename As String = Path.GetFileNameWithoutExtension(filepath)
        Dim xpsFile As String = Path.Combine(dirname, $"{filename}.xps")
        Dim pdfFile As String = Path.Combine(dirname, $"{filename}.pdf")

        Dim exeName = String.Empty
        Try
            ' The returned name is not used; only whether the call throws decides the flag.
            ' GetAssociatedEXE catches its own errors, so a throw here comes from its
            ' FindExecutable fallback.
            exeName = GetAssociatedEXE(pdfFile)
            canOpenPDF = True
        Catch ex As Exception
            canOpenPDF = False
        End Try

        Try
            exeName = GetAssociatedEXE(xpsFile)
            canOpenXPS = True
        Catch ex As Exception
            canOpenXPS = False
        End Try

        isReportViewerInitialized = True
    End Sub
#End Region

#Region "SELECTIVELY GET APPLICATION/PROGRAMS ASSOCIATED WITH FILES"
    Public Function GetExecutable(filepath As String) As String
        ' A capacity of 260 characters matches the Windows MAX_PATH limit for the path
        ' FindExecutable writes back.
        Dim buffer As StringBuilder = New StringBuilder(260)
        Dim filename As String = Path.GetFileName(filepath)
        Dim dirname = Path.GetDirectoryName(filepath)
        Dim result = FindExecutable(filename, dirname, buffer)

        'raw numbers to compare responses -- it can come back like this
        Select Case result.ToInt32
            Case 2 : Throw New ApplicationException("File not found")
            Case 3 : Throw New ApplicationException("Path not found")
            Case 5 : Throw New ApplicationException("Access denied")
            Case 8 : Throw New ApplicationException("Out of memory")
            Case 32 : Throw New ApplicationException("DLL not found")
            ' Any other value below 32 is also an error. A result of 42 matches no error case and
            ' returns the buffer, because FindExecutable signals success with values above 32.
            Case Is < 32 : Throw New ApplicationException(String.Format("Unknown error #{0}", result.ToInt32))
            Case Else
                Return buffer.ToString()
        End Select
    End Function
    Private Function GetAssociatedApp(ext As String) As String
        ' ext includes the leading dot, e.g. .pdf reads the default value of
        ' HKEY_CLASSES_ROOT\.pdf, which names the file type's ProgID.
        Dim extKey = String.Format("HKEY_CLASSES_ROOT\{0}", ext)
        ' Registry.GetValue gives Nothing for a missing key and the empty default for a missing
        ' value; IsNullOrEmpty below treats both alike.
        Dim defaultApp = CStr(Registry.GetValue(extKey, String.Empty, String.Empty))

        If Not String.IsNullOrEmpty(defaultApp) Then
            ' The value under shell\open\command is a full command line, possibly quoted and
            ' followed by arguments, not just an executable path.
            Dim defaultCmd = String.Format("HKEY_CLASSES_ROOT\{0}\shell\open\command", defaultApp)
            Dim execmd = CStr(Registry.GetValue(defaultCmd, String.Empty, String.Empty))

            If Not String.IsNullOrEmpty(execmd) Then
                Debug.Print(String.Format("""{0}"" command is associated with {1} extension", execmd, ext))
                Return execmd
            End If
        End If

        ' An empty result tells GetAssociatedEXE to try the shell API instead.
        Return String.Empty
    End Function
    Private Function GetAssociatedEXE(filepath As String) As String
        Try
            Dim associatedApp = GetAssociatedApp(Path.GetExtension(filepath))
            If Not String.IsNullOrEmpty(associatedApp.Trim) Then Return associatedApp
            ' Only reached when the registry gave nothing or only whitespace.
            Dim associated = AssocQueryString(AssocStr.Executable, Path.GetExtension(filepath))
            Return associated

        Catch ex As Exception
            ' Last resort; unlike the earlier lookups, it throws on failure, which is what
            ' InitializeReportViewer's flags depend on.
            Return GetExecutable(filepath)
        End Try
    End Function

    Private Function AssocQueryString(association As AssocStr, ByVal [extension] As String) As String
        Dim pcchOut As UInteger = 0
        ' Passing Nothing as the buffer makes the API only report the needed length, written back
        ' into pcchOut.
        Dim result As UInteger = AssocQueryString(AssocF.None, [association], [extension], "open", Nothing, pcchOut)

        ' When the pszOut parameter is NULL, and the function resolves the string, the return value is S_FALSE. http://msdn.microsoft.com/en-us/library/windows/desktop/bb762471(v=vs.85).aspx
        If result <> 1 Then
            Throw New InvalidOperationException("Could not determine associated string, unable to get the required buffer length. Error code: " & result)
        End If

        ' The buffer is sized from the length the first call reported.
        Dim pszOutSB = New StringBuilder(CInt(pcchOut))
        ' Both calls use the same flags, extension and "open" verb, so the second resolves the
        ' same string whose length the first measured.
        result = AssocQueryString(AssocF.None, [association], [extension], "open", pszOutSB, pcchOut)

        ' When the pszOut parameter is not NULL, and the function resolves the string, the return value is S_OK. http://msdn.microsoft.com/en-us/library/windows/desktop/bb762471(v=vs.85).aspx
        If result <> 0 Then
            Throw New InvalidOperationException("Could not determine associated string. Error code: " & result)
        End If

        Return pszOutSB.ToString()
    End Function
#End Region

    Private Function EnsureAstroReportsFolder() As String
        ' Reports go into an AstroReports folder inside the current user's profile folder.
        Dim userProfilePath = Environment.GetEnvironmentVariable("USERPROFILE")
        Dim astroReportsPath = Path.Combine(userProfilePath, "AstroReports")
        ' Directory.CreateDirectory does nothing for an existing folder, so this check only skips
        ' a redundant call.
        If Not Directory.Exists(astroReportsPath) Then Directory.CreateDirectory(astroReportsPath)
        Return astroReportsPath
    End Function
#End Region

#Region "SHELL32 methods"
    ''' <summary>
    ''' Auto makes the runtime pick the ANSI or Unicode entry point to suit the platform's string
    ''' marshaling.
    ''' </summary>
    Private Declare Auto Function FindExecutable Lib "shell32.dll" (lpFile As String,
                                                                   lpDirectory As String,
                                                                   sResult As StringBuilder) _
                                                                   As IntPtr
    ''' <summary>
    ''' The wrapper calls this twice: once with a null pszOut to learn the length, then with a
    ''' buffer of that size.
    ''' </summary>
    Private Declare Auto Function AssocQueryString Lib "Shlwapi.dll" (flags As AssocF,
                                                                     str As AssocStr,
                                                                     pszAssoc As String,
                                                                     pszExtra As String,
                                                                     <Out> pszOut As StringBuilder,
                                                                     <[In], Out> ByRef pcchOut As IntPtr) _
                                                                     As IntPtr
    ''' <summary>
    ''' Flags lets values be OR-ed together; Init_ByExeName and Open_ByExeName share &amp;H2, so
    ''' they are one bit under two names.
    ''' </summary>
    <Flags>
    Public Enum AssocF
        None = &H0
        Init_NoRemapCLSID = &H1
        Init_ByExeName = &H2
        Open_ByExeName = &H2
        Init_DefaultToStar = &H4
        Init_DefaultToFolder = &H8
        NoUserSettings = &H10
        NoTruncate = &H20
        Verify = &H40
        RemapRunDll = &H80
        NoFixUps = &H100
        IgnoreBaseClass = &H200
        Init_IgnoreUnknown = &H400
        Init_FixedProgId = &H800
        IsProtocol = &H1000
        InitForFile = &H2000
    End Enum
    Public Enum AssocStr
        ''' <summary>
        ''' Members count up from 1, so Executable, which GetAssociatedEXE requests, is 2 and ProgID
        ''' is 20.
        ''' </summary>
        Command = 1
        Executable
        FriendlyDocName
        FriendlyAppName
        NoOpen
        ShellNewValue
        DDECommand
        DDEIfExec
        DDEApplication
        DDETopic
        InfoTip
        QuickTip
        TileInfo
        ContentType
        DefaultIcon
        ShellExtension
        DropTarget
        DelegateExecute
        SupportedUriProtocols
        'Windows vista SDK Or above
        ProgID
        AppID
        AppPublisher
        AppIconReference
        Max
    End Enum
#End Region
End Module
