Namespace My.Resources

    ''' <summary>
    ''' The project's resources: the list generator's image and its two Excel templates.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("syrora.PelneLio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property LG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LG"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MuM_Messungen() As Byte()
            Get
                Return CType(ResourceManager.GetObject("MuM_Messungen"), Byte())
            End Get
        End Property

        Friend ReadOnly Property MuM_Positionsnummern() As Byte()
            Get
                Return CType(ResourceManager.GetObject("MuM_Positionsnummern"), Byte())
            End Get
        End Property

    End Module

End Namespace
