Option Strict On
Option Explicit On

Namespace My.Resources

    'Strongly typed access to the images and icons in Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then _
                    resourceMan = New Global.System.Resources.ResourceManager("FileXare.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SendMsg() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SendMsg"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SendFiles() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SendFiles"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pressed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pressed"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UnPressed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UnPressed"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Disconnect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Disconnect"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Connect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Connect"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Transfer() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Transfer"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IconDisconnect() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconDisconnect"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property IconConnect() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconConnect"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property IconTransfer() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconTransfer"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
