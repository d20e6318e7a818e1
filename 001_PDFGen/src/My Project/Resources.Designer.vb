'------------------------------------------------------------------------------
' My.Resources: the two header images that AstroReportPaginator draws, read from
' Resources.resx (embedded as PDFGen.Resources in each part's PDFGen.exe).
'------------------------------------------------------------------------------

Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PDFGen.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ganesha1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ganesha1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property astrotopbanner() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("astrotopbanner"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
