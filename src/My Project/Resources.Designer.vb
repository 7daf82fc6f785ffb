Namespace My.Resources

    'Classe de recursos fortemente tipada: as imagens de Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("AutoUpdate.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property pasta() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pasta", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pasta_ok() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pasta_ok", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pasta_erro() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pasta_erro", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property download() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("download", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ok() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ok", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property connected_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("connected_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disconnected_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disconnected_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancel() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cancel", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property conectado() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("conectado", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property desconectado() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("desconectado", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property update() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("update", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
