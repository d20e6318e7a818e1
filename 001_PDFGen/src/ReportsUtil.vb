Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Documents
Imports System.IO.Packaging
Imports PdfSharp.Xps

''' <summary>
''' Shared helpers that write a report to XPS, convert it to PDF, and open the output with whatever
''' the shell associates with its type.
''' </summary>
Module ReportsUtil

    ''' <summary>
    ''' Auto marshals strings as Unicode on Windows NT, so the result buffer holds UTF-16
    ''' characters.
    ''' </summary>
    Private Declare Auto Function FindExecutable Lib "shell32.dll" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal sResult As StringBuilder) As IntPtr

    '/// <summary>
    '/// From http://pinvoke.net/default.aspx/shlwapi/AssocQueryString.html
    '/// </summary>
    '/// <param name="flags">
    '/// Additional flags that control the search. This can be zero to use the defaults, or one
    '/// or more of the values from the ASSOCF enumerate. 
    '/// </param>
    '/// <param name="str">
    '/// Type of string to be returned, must be one of the ASSOCSTR values. 
    '/// </param>
    '/// <param name="pszAssoc">
    '/// Storage for the open verb key name. The name can be the file name extension 
    '/// (for example, ".html") or the Prog ID (for example, "htmlfile"). 
    '/// </param>
    '/// <param name="pszExtra">
    '/// Depends on the value of str. When str is ASSOCSTR_COMMAND this should point to a string
    '/// specifying the verb. If NULL, the "open" verb is used.
    '/// For ASSOCSTR_DDECOMMAND, pszExtra should point to a string specifying the DDE verb. 
    '/// If it is NULL, the "open" verb is used.
    '/// </param>
    '/// <param name="pszOut">
    '/// On input, the size of the pszOut buffer in characters.
    '/// On output, receives the number of characters copied into the buffer, 
    '/// including the terminating null character.
    '/// If pszOut is NULL, receives the required size of the string.
    '/// </param>
    '/// <param name="pcchOut"></param>
    '/// <returns>
    '/// <seealso href="https://msdn.microsoft.com/en-us/library/windows/desktop/bb773041(v=vs.85).aspx"/>
    '/// </returns>
    Private Declare Auto Function AssocQueryString Lib "Shlwapi.dll" (ByVal flags As AssocF, ByVal str As AssocStr, ByVal pszAssoc As String, ByVal pszExtra As String, <Out()> ByVal pszOut As StringBuilder, <[In](), Out()> ByRef pcchOut As IntPtr) As IntPtr

    ''' <summary>
    ''' Init_ByExeName and Open_ByExeName share &amp;H2, so either name sets the same bit.
    ''' </summary>
    <Flags()>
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

    ''' <summary>
    ''' The values run on from Command = 1 (Executable = 2 through Max = 24) and go to the shell as
    ''' they are, so the order must not change.
    ''' </summary>
    Public Enum AssocStr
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
        ProgID
        AppID
        AppPublisher
        AppIconReference
        Max
    End Enum

    ''' <summary>
    ''' Set by InitializeReportViewer. They are public, so outside code can override what it
    ''' detected.
    ''' </summary>
    Public canOpenPDF As Boolean = False
    Public canOpenXPS As Boolean = False
    Private isReportViewerInitialized As Boolean = False

    Public Sub SaveReport(ByVal outXps As String, fdoc As FlowDocument, pgSize As Size, Optional ByVal Clientdetails_dt As Object = Nothing, Optional FooterText As String = "")
        Try
            ' Write the flow document into an XPS document
            Using xpsPackage As Package = Package.Open(outXps, FileMode.Create)
                Using xpsDoc = New XpsDocument(xpsPackage, CompressionOption.Maximum)
                End Using
                ' The package is opened again here for the pages the paginator writes.
                Using xpsDoc = New XpsDocument(xpsPackage)
                    Dim xpsWriter As XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(xpsDoc)
                    Dim paginator = New AstroReports.AstroReportPaginator(fdoc, pgSize, Clientdetails_dt, FooterText)
                    ' The package must be closed before it is reopened below for PDF conversion,
                    ' which is why the conversion sits outside this Using block.
                    xpsWriter.Write(paginator)
                End Using
            End Using

            ' Convert the XPS document to PDF
            Using xdoc As XpsModel.XpsDocument = XpsModel.XpsDocument.Open(outXps)
                ' The PDF is written next to the XPS under the same base name, so C:\r\a.xps gives
                ' C:\r\a.pdf. ViewFile relies on this naming.
                Dim docDir As String = Path.GetDirectoryName(outXps)
                Dim docName As String = Path.GetFileNameWithoutExtension(outXps)
                Dim pdfPath As String = Path.Combine(docDir, docName + ".pdf")
                XpsConverter.Convert(xdoc, pdfPath, 0)
            End Using
        Catch ex As Exception
            ' A failure is passed on, so the caller reports it and returns no path.
            Throw
        End Try
    End Sub

    Public Sub ViewFile(ByVal filepath As String)
        ' In VB, Nothing compares equal to String.Empty, so a null path also returns here.
        If filepath = String.Empty Then Return
        ' Viewer detection happens once per process. Later calls reuse the first result.
        InitializeReportViewer(filepath)
        Dim docDir As String = Path.GetDirectoryName(filepath)
        Dim docName As String = Path.GetFileNameWithoutExtension(filepath)
        ' Only the base name of filepath is used, so passing a.xps still opens a.pdf. PDF wins
        ' when both viewers exist.
        If canOpenPDF Then
            OpenPdf(Path.Combine(docDir, docName + ".pdf"))
        ElseIf canOpenXPS Then
            OpenXps(Path.Combine(docDir, docName + ".xps"))
        Else
            OpenFolder(docDir)
        End If
    End Sub

    Public Sub OpenPdf(filepath As String)
        ' A missing file does nothing and does not fall back to the folder.
        If Not File.Exists(filepath) Then Return
        Process.Start(filepath)
    End Sub

    Public Sub OpenXps(filepath As String)
        If Not File.Exists(filepath) Then Return
        Process.Start(filepath)
    End Sub

    Public Sub OpenFolder(dirpath As String)
        If Not Directory.Exists(dirpath) Then Return
        Process.Start("explorer.exe", dirpath)
    End Sub

    ''' <summary>
    ''' See: http://pinvoke.net/default.aspx/shlwapi/AssocQueryString.html
    ''' </summary>
    ''' <param name="filepath"></param>
    Public Sub InitializeReportViewer(ByVal filepath As String)
        ' The flag is set only after both probes, and each probe catches its own failure, so this
        ' body runs at most once.
        If isReportViewerInitialized OrElse filepath = String.Empty Then Return
        Dim exeName As String = String.Empty
        Dim docDir As String = Path.GetDirectoryName(filepath)
        Dim docName As String = Path.GetFileNameWithoutExtension(filepath)
        Dim xpsfilepath As String = Path.Combine(docDir, docName + ".xps")
        Dim pdffilepath As String = Path.Combine(docDir, docName + ".pdf")

        Try
            ' Only whether the lookup throws matters. Any returned string, even an empty one,
            ' marks the type as openable.
            exeName = GetAssociatedEXE(pdffilepath)
            canOpenPDF = True
        Catch ex As Exception
            canOpenPDF = False
        End Try

        Try
            exeName = GetAssociatedEXE(xpsfilepath)
            canOpenXPS = True
        Catch ex As Exception
            canOpenXPS = False
        End Try

        isReportViewerInitialized = True
    End Sub

    ''' <summary>
    ''' Another approach for finding the EXE associated with the file type
    ''' Adapted from: https://msdn.microsoft.com/en-us/library/windows/desktop/bb762153(v=vs.85).aspx
    ''' </summary>
    ''' <param name="filepath"></param>
    ''' <returns></returns>
    Public Function GetExecutable(filepath As String) As String
        ' A character buffer to hold the filename of the executable returned
        Dim buffer As New StringBuilder(260)

        Dim result As IntPtr = FindExecutable(Path.GetFileName(filepath), Path.GetDirectoryName(filepath), buffer)

        ' handle the result
        Dim resultvalue As Integer = result.ToInt32
        ' FindExecutable returns a value of 32 or less on failure and a larger value on success.
        Select Case resultvalue
            Case 2 ' File not found
                Throw New System.ApplicationException("File not found")
            Case 3 ' Path not found
                Throw New System.ApplicationException("Path not found")
            Case 5 ' Access denied
                Throw New System.ApplicationException("Access denied")
            Case 8 ' Out of memory
                Throw New System.ApplicationException("Out of memory")
            Case 32 ' DLL not found
                Throw New System.ApplicationException("DLL not found")
        End Select

        ' 32 is handled above, so any result of 33 or more counts as success.
        If resultvalue < 32 Then ' another error
            Throw New System.ApplicationException(String.Format("Unknown error #{0}", resultvalue))
        End If

        Return buffer.ToString
    End Function

    ''' <summary>
    ''' Try to get the associated app from the registry
    ''' </summary>
    ''' <param name="ext"></param>
    ''' <returns></returns>
    Private Function GetAssociatedApp(ext As String) As String
        ' The empty value name reads the key's default value, which is the ProgID. A missing key
        ' yields Nothing, which IsNullOrEmpty also rejects.
        Dim classesroot As String = CStr(Registry.GetValue(String.Format("HKEY_CLASSES_ROOT\{0}", ext), String.Empty, String.Empty))
        If Not String.IsNullOrEmpty(classesroot) Then
            ' This is the full command line, which may include quotes and arguments, not a bare
            ' executable path.
            Dim exepath As String = CStr(Registry.GetValue(String.Format("HKEY_CLASSES_ROOT\{0}\shell\open\command", classesroot), String.Empty, String.Empty))
            If Not String.IsNullOrEmpty(exepath) Then
                Return exepath
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' See: http://pinvoke.net/default.aspx/shlwapi/AssocQueryString.html?diff=y
    ''' </summary>
    ''' <param name="filepath"></param>
    ''' <returns></returns>
    Private Function GetAssociatedEXE(filepath As String) As String
        Try
            Dim exeName As String = GetAssociatedApp(Path.GetExtension(filepath))
            ' GetAssociatedApp never returns Nothing, so Trim is safe here. A whitespace-only
            ' value counts as not found.
            If Not String.IsNullOrEmpty(exeName.Trim) Then
                ' We found an exe name in the registry, therefore, return it
                Return exeName
            End If
            ' This resolves to the two-argument wrapper below, not the P/Invoke declaration.
            Return AssocQueryString(AssocStr.Executable, Path.GetExtension(filepath))
        Catch ex As Exception
            ' Any failure above falls back to FindExecutable. If that also fails, its exception
            ' reaches the caller.
            Return GetExecutable(filepath)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a string.
    ''' Shamelessly taken from: http://www.pinvoke.net/default.aspx/shlwapi/AssocQueryString.html (for PInvoke, that's why the StringBuilder and stuff...)
    ''' </summary>
    ''' <param name="assoc">Type of string to be returned, must be one of the ASSOCSTR values.</param>
    ''' <param name="extension">Storage for the open verb key name. The name can be the file name extension (for example, ".html") or the Prog ID (for example, "htmlfile"). </param>
    ''' <returns>A string containing the default application path.</returns>
    Private Function AssocQueryString(association As AssocStr, extension As String) As String
        Dim pcchOut As UInteger = 0
        ' With no output buffer, success is reported as S_FALSE (1), and pcchOut receives the
        ' required length including the terminating null.
        Dim result As UInteger = AssocQueryString(AssocF.None, association, extension, "open", Nothing, pcchOut)
        If result <> 1 Then
            Throw New InvalidOperationException("Could not determine associated string, unable to get the required buffer length. Error code: " & result)
        End If

        Dim pszOut As System.Text.StringBuilder = New System.Text.StringBuilder(CInt(pcchOut))
        ' The second call fills the buffer, and success here is S_OK (0). Both calls use the
        ' "open" verb.
        result = AssocQueryString(AssocF.None, association, extension, "open", pszOut, pcchOut)

        If result <> 0 Then
            Throw New InvalidOperationException("Could not determine associated string. Error code: " & result)
        End If

        Return pszOut.ToString()
    End Function

    ''' <summary>
    ''' Make a folder (in case doesn't exist) in the current user's profile
    ''' Something like: c:\Users\<USERNAME>\AstroReports
    ''' </summary>
    ''' <returns></returns>
    Private Function EnsureAstroReportsFolder() As String
        ' For example, a profile of C:\Users\x gives C:\Users\x\AstroReports.
        Dim rptFolder As String = Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), "AstroReports")
        If Not Directory.Exists(rptFolder) Then Directory.CreateDirectory(rptFolder)
        Return rptFolder
    End Function

End Module
