Namespace My.Resources

    ''' <summary>
    ''' Typed access to My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Plan_3D.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property fourche() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fourche"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
