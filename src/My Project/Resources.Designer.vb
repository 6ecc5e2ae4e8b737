Namespace My.Resources

    ''' <summary>
    ''' Resources.resx の厳密に型指定されたリソース
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LaunchTime.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Open() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Open"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DWs() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DWs"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TrayIcon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TrayIcon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CloseItem() As String
            Get
                Return ResourceManager.GetString("CloseItem")
            End Get
        End Property

        Friend ReadOnly Property BatchRunItem() As String
            Get
                Return ResourceManager.GetString("BatchRunItem")
            End Get
        End Property

        Friend ReadOnly Property OpenRegistryDirectoryItem() As String
            Get
                Return ResourceManager.GetString("OpenRegistryDirectoryItem")
            End Get
        End Property

    End Module

End Namespace
