Namespace My.Resources

    '''<summary>The images the forms show, read from the program's own resources.</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DalsaTro.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Valretro_New() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Valretro_New"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Valretro1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Valretro1"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
