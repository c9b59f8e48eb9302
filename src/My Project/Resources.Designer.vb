' The strongly typed access to My Project\Resources.resx (embedded as MultiLang.Resources.resources).

Namespace My.Resources

    ''' <summary>My.Resources: the images the forms take directly from the project's resources.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MultiLang.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CheckMarkSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CheckMarkSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Control() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Control", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property redcross() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("redcross", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sunset() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sunset", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
