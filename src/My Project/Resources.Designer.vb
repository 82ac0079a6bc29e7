Namespace My.Resources

    ''' <summary>
    ''' The images of Resources.resx, by name.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DORLALIN.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Setting() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Setting"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchDrive() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SearchDrive"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UpArrowShortGreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UpArrowShortGreen"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DownArrowShortOrange() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DownArrowShortOrange"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WatchWindow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WatchWindow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenFromFolder_32x32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenFromFolder_32x32"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Online() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Online"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Offline() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Offline"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property history() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("history"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lanralor() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lanralor"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
