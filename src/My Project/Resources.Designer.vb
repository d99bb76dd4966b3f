Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The strongly typed resources of My Project\Resources.resx: the icon and the images the forms show.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Article_5_Browser.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property art5_browser() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("art5_browser"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property output() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("output"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete5() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete5"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property label() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("label"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property database_art5() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("database_art5"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_closed2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("folder_closed2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_open2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("folder_open2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property search() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("search"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("copy"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clear() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clear"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property output_export() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("output_export"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property summary_sns_art5() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("summary_sns_art5"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property summary_snlb() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("summary_snlb"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property a5_splash() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("a5_splash"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zendador() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zendador"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
