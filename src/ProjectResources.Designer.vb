' The strongly typed access to ProjectResources.resx (embedded as MultiLang.ProjectResources.resources).
' The forms reach it both as ProjectResources (Global.MultiLang.ProjectResources) and as
' My.Resources.ProjectResources.

''' <summary>Images, icons and texts of the package itself.</summary>
Friend Class ProjectResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Protected Sub New()
    End Sub

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If resourceMan Is Nothing Then
                resourceMan = New Global.System.Resources.ResourceManager("MultiLang.ProjectResources", GetType(ProjectResources).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property AddCombo() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("AddCombo", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property AddDialog() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("AddDialog", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Alternative() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Alternative", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Attribute_image() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Attribute_image", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property CanNotCreateWindow() As String
        Get
            Return ResourceManager.GetString("CanNotCreateWindow", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Case2() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Case2", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Checked() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("Checked", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property CheckedLeftArrow() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("CheckedLeftArrow", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property CheckMarkSmallIcon() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("CheckMarkSmallIcon", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property ColumnSizeMode() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ColumnSizeMode", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Control_2005() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Control_2005", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Database() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Database", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property DeleteString() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("DeleteString", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property duplicate3() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("duplicate3", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property duplicate4() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("duplicate4", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Escape_image() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Escape_image", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Font() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Font", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property GreyPlus() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("GreyPlus", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property HtmlPage_2005() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("HtmlPage_2005", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property InsertString() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("InsertString", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Interpolated_image() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Interpolated_image", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property MergeArrow() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("MergeArrow", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property MergeTarget() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("MergeTarget", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property moon_16_16() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("moon_16_16", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property MultiLang1() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("MultiLang1", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property NoEntry_16_16() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("NoEntry_16_16", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property ProjectDirectory() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ProjectDirectory", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property RadioButtonChecked() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("RadioButtonChecked", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property RadioButtonUnchecked() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("RadioButtonUnchecked", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property RcFileExport() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("RcFileExport", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property RcFileImport() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("RcFileImport", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property RedCrossSmall() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("RedCrossSmall", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property RemoveLanguage() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("RemoveLanguage", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property ResourceResx() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ResourceResx", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property selectall() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("selectall", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property SelectNone() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("SelectNone", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property solar_eclipse_6() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("solar_eclipse_6", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property stars_16_16() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("stars_16_16", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property StraightOn() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("StraightOn", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property sun_16_16() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("sun_16_16", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property sunset() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("sunset", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property Sync_New() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Sync_New", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property ToggleSelection() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ToggleSelection", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property UnChecked() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("UnChecked", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property UncheckedDisabled() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("UncheckedDisabled", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property Verbatim_image() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Verbatim_image", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property webconfig() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("webconfig", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property WrapText_Grey() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("WrapText_Grey", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

End Class

Namespace My.Resources

    ''' <summary>The same resources under the name My.Resources.ProjectResources.</summary>
    Friend Class ProjectResources
        Inherits Global.MultiLang.ProjectResources

        Private Sub New()
        End Sub
    End Class

End Namespace
