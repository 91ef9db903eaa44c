Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("Mostrar_Listas_Espera.Resources", GetType(Resources).Assembly)

        ''' <summary>
        ''' Image of the reload button. Resources\Recargar.png is a blank placeholder.
        ''' </summary>
        Friend ReadOnly Property Recargar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Recargar"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
