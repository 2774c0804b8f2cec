Namespace My.Resources

    'The strongly typed resources of "My Project/Resources.resx".
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("AutoUpdate.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Settings() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Settings"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UpdateInfo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UpdateInfo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Download() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Download"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Icon_AutoUpdate() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_AutoUpdate"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

End Namespace
