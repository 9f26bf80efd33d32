Namespace My.Resources

    'Strongly typed access to the images in Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("OTOBLTV340.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property emyller_close_button_20_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("emyller_close_button_20_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Square150Logo_scale_100() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Square150Logo_scale_100"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
