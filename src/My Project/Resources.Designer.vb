Namespace My.Resources

    'Recursos de la aplicación (My Project\Resources.resx), como los genera el Diseñador.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GenerarPFX.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Salir() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Salir"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
