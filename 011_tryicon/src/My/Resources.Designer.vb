Namespace My.Resources
    ' The tray's images (My/Resources.resx): the menu state icons start, _stop, service_on, service_off.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("tryicon.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _stop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_stop"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property start() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("start"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property service_on() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("service_on"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property service_off() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("service_off"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
