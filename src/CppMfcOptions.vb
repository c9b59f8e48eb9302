Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Options page for unmanaged C++/MFC projects: the templates, the string table and satellite DLL
''' defaults, and which resource types are copied into each localized resource file.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class CppMfcOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' The six template paths. SetDefaultValues stores them with the %MultiLangRoot% token still in
    ''' them, and each property returns the path exactly as stored.
    ''' </summary>
    Private mUnmanaged_MlString_cpp As String
    Private mUnmanaged_MlString_h As String
    Private mUnmanaged_SatelliteDll_prj As String
    Private mUnmanaged_SelectTemplate_cpp As String
    Private mUnmanaged_SelectTemplate_h As String
    Private mUnmanaged_SelectTemplate_ini As String
    ''' <summary>
    ''' Three MFC defaults, shown in the same grid category as the template paths.
    ''' </summary>
    Private mMfcAllStringsInStringTable As Boolean
    Private mMfcSatelliteDllDefault As Boolean
    Private mGenerateMfcSatelliteDllsDefault As Boolean
    ''' <summary>
    ''' One flag per resource type. Each flag is read and written only through the matching
    ''' mLocalizedCopyOf_ property, whose name has one leading m fewer than the field's.
    ''' </summary>
    Private mmLocalizedCopyOf_ACCELERATORS As Boolean
    Private mmLocalizedCopyOf_BITMAP As Boolean
    Private mmLocalizedCopyOf_CODE As Boolean
    Private mmLocalizedCopyOf_CURSOR As Boolean
    Private mmLocalizedCopyOf_FILE As Boolean
    Private mmLocalizedCopyOf_FONT As Boolean
    Private mmLocalizedCopyOf_HTML As Boolean
    Private mmLocalizedCopyOf_ICON As Boolean
    Private mmLocalizedCopyOf_MESSAGETABLE As Boolean
    Private mmLocalizedCopyOf_PNG As Boolean
    Private mmLocalizedCopyOf_RCDATA As Boolean
    Private mmLocalizedCopyOf_RT_MANIFEST As Boolean
    Private mmLocalizedCopyOf_RT_RIBBON_XML As Boolean
    Private mmLocalizedCopyOf_TOOLBAR As Boolean
    Private mmLocalizedCopyOf_TYPELIB As Boolean

    ''' <summary>
    ''' Raised from OnApply after the base has handled the apply, so listeners can react to the
    ''' changed options.
    ''' </summary>
    Public Event Apply()

    ''' <summary>
    ''' Fills every field, so the page holds these values until stored settings are loaded over
    ''' them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' The base reset runs first and SetDefaultValues after it, so the page ends up with these
    ''' defaults whatever the base reset did to the properties.
    ''' </summary>
    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' Paths keep the %MultiLangRoot% token unexpanded; they are expanded where used.
    ''' </summary>
    Private Sub SetDefaultValues()
        ' Path.Combine inserts one separator between the token and the relative path. The result
        ' is "%MultiLangRoot%\Templates\Cpp\MlString.cpp", with the token left as text.
        mUnmanaged_MlString_cpp = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\MlString.cpp")
        mUnmanaged_MlString_h = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\MlString.h")
        mUnmanaged_SatelliteDll_prj = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\SatelliteDll.vcxproj")
        mUnmanaged_SelectTemplate_cpp = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\SelectLanguage.cpp")
        mUnmanaged_SelectTemplate_h = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\SelectLanguage.h")
        mUnmanaged_SelectTemplate_ini = IO.Path.Combine("%MultiLangRoot%", "Templates\Cpp\SelectLanguage.ini")
        ' "All strings in string table" starts off, while storing translations in satellite DLLs
        ' and generating their projects both start on.
        mMfcAllStringsInStringTable = False
        mMfcSatelliteDllDefault = True
        mGenerateMfcSatelliteDllsDefault = True
        ' All fifteen resource types listed start out set to be copied into every localized
        ' resource file.
        mmLocalizedCopyOf_ACCELERATORS = True
        mmLocalizedCopyOf_BITMAP = True
        mmLocalizedCopyOf_CODE = True
        mmLocalizedCopyOf_CURSOR = True
        mmLocalizedCopyOf_FILE = True
        mmLocalizedCopyOf_FONT = True
        mmLocalizedCopyOf_HTML = True
        mmLocalizedCopyOf_ICON = True
        mmLocalizedCopyOf_MESSAGETABLE = True
        mmLocalizedCopyOf_PNG = True
        mmLocalizedCopyOf_RCDATA = True
        mmLocalizedCopyOf_RT_MANIFEST = True
        mmLocalizedCopyOf_RT_RIBBON_XML = True
        mmLocalizedCopyOf_TOOLBAR = True
        mmLocalizedCopyOf_TYPELIB = True
    End Sub

    ''' <summary>
    ''' The shared category groups the six template paths and the three MFC flags together in the
    ''' options grid. The Editor attribute gives each path MLFileNameEditor as its value editor. The
    ''' setter stores the text unchanged, with no check that the file exists or that the token is
    ''' present.
    ''' </summary>
    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9730, "MlString.cpp template")> _
    <ml_Description(9731, "The template file for MlString.cpp.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_MlString_cpp() As String
        Get
            Return mUnmanaged_MlString_cpp
        End Get
        Set(ByVal Value As String)
            mUnmanaged_MlString_cpp = Value
        End Set
    End Property

    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9732, "MlString.h template")> _
    <ml_Description(9733, "The template file for MlString.h.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_MlString_h() As String
        Get
            Return mUnmanaged_MlString_h
        End Get
        Set(ByVal Value As String)
            mUnmanaged_MlString_h = Value
        End Set
    End Property

    ''' <summary>
    ''' The project template path is kept in the same form as the other templates: the token stays
    ''' in it and nothing checks the value.
    ''' </summary>
    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9734, "Satellite DLL project template")> _
    <ml_Description(9735, "The template of the project of a satellite DLL.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_SatelliteDll_prj() As String
        Get
            Return mUnmanaged_SatelliteDll_prj
        End Get
        Set(ByVal Value As String)
            mUnmanaged_SatelliteDll_prj = Value
        End Set
    End Property

    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9736, "Language selection template (.cpp)")> _
    <ml_Description(9737, "The template file for the language selection dialog (.cpp).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_SelectTemplate_cpp() As String
        Get
            Return mUnmanaged_SelectTemplate_cpp
        End Get
        Set(ByVal Value As String)
            mUnmanaged_SelectTemplate_cpp = Value
        End Set
    End Property

    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9738, "Language selection template (.h)")> _
    <ml_Description(9739, "The template file for the language selection dialog (.h).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_SelectTemplate_h() As String
        Get
            Return mUnmanaged_SelectTemplate_h
        End Get
        Set(ByVal Value As String)
            mUnmanaged_SelectTemplate_h = Value
        End Set
    End Property

    ''' <summary>
    ''' The .ini template completes the set of three language selection templates, alongside the
    ''' .cpp and .h paths above.
    ''' </summary>
    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9740, "Language selection template (.ini)")> _
    <ml_Description(9741, "The template file for the language selection settings (.ini).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Unmanaged_SelectTemplate_ini() As String
        Get
            Return mUnmanaged_SelectTemplate_ini
        End Get
        Set(ByVal Value As String)
            mUnmanaged_SelectTemplate_ini = Value
        End Set
    End Property

    ''' <summary>
    ''' The Boolean options have no Editor attribute, so the grid uses its standard editor for
    ''' Boolean values.
    ''' </summary>
    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9742, "All strings in string table")> _
    <ml_Description(9743, "Put all strings of the source code into the string table.")> _
    Public Property MfcAllStringsInStringTable() As Boolean
        Get
            Return mMfcAllStringsInStringTable
        End Get
        Set(ByVal Value As Boolean)
            mMfcAllStringsInStringTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the default for new MFC projects is held here; the setter stores the flag without any
    ''' other effect.
    ''' </summary>
    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9744, "Satellite DLL by default")> _
    <ml_Description(9745, "Store the translations of a new MFC project in satellite DLLs.")> _
    Public Property MfcSatelliteDllDefault() As Boolean
        Get
            Return mMfcSatelliteDllDefault
        End Get
        Set(ByVal Value As Boolean)
            mMfcSatelliteDllDefault = Value
        End Set
    End Property

    <ml_Category(9729, "C++/MFC")> _
    <ml_DisplayName(9746, "Generate satellite DLLs")> _
    <ml_Description(9747, "Generate the satellite DLL projects of a new MFC project.")> _
    Public Property GenerateMfcSatelliteDllsDefault() As Boolean
        Get
            Return mGenerateMfcSatelliteDllsDefault
        End Get
        Set(ByVal Value As Boolean)
            mGenerateMfcSatelliteDllsDefault = Value
        End Set
    End Property

    ''' <summary>
    ''' DialogPage saves and loads its public properties by name, so renaming one of these
    ''' properties would leave its stored value behind. The names keep their single leading m for
    ''' that reason.
    ''' </summary>
    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9749, "ACCELERATORS")> _
    <ml_Description(9750, "Copy ACCELERATORS resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_ACCELERATORS() As Boolean
        Get
            Return mmLocalizedCopyOf_ACCELERATORS
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_ACCELERATORS = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9751, "BITMAP")> _
    <ml_Description(9752, "Copy BITMAP resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_BITMAP() As Boolean
        Get
            Return mmLocalizedCopyOf_BITMAP
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_BITMAP = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9753, "CODE")> _
    <ml_Description(9754, "Copy CODE resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_CODE() As Boolean
        Get
            Return mmLocalizedCopyOf_CODE
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_CODE = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9755, "CURSOR")> _
    <ml_Description(9756, "Copy CURSOR resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_CURSOR() As Boolean
        Get
            Return mmLocalizedCopyOf_CURSOR
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_CURSOR = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9757, "FILE")> _
    <ml_Description(9758, "Copy FILE resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_FILE() As Boolean
        Get
            Return mmLocalizedCopyOf_FILE
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_FILE = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9759, "FONT")> _
    <ml_Description(9760, "Copy FONT resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_FONT() As Boolean
        Get
            Return mmLocalizedCopyOf_FONT
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_FONT = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9761, "HTML")> _
    <ml_Description(9762, "Copy HTML resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_HTML() As Boolean
        Get
            Return mmLocalizedCopyOf_HTML
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_HTML = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9763, "ICON")> _
    <ml_Description(9764, "Copy ICON resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_ICON() As Boolean
        Get
            Return mmLocalizedCopyOf_ICON
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_ICON = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9765, "MESSAGETABLE")> _
    <ml_Description(9766, "Copy MESSAGETABLE resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_MESSAGETABLE() As Boolean
        Get
            Return mmLocalizedCopyOf_MESSAGETABLE
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_MESSAGETABLE = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9767, "PNG")> _
    <ml_Description(9768, "Copy PNG resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_PNG() As Boolean
        Get
            Return mmLocalizedCopyOf_PNG
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_PNG = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9769, "RCDATA")> _
    <ml_Description(9770, "Copy RCDATA resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_RCDATA() As Boolean
        Get
            Return mmLocalizedCopyOf_RCDATA
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_RCDATA = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9771, "RT_MANIFEST")> _
    <ml_Description(9772, "Copy RT_MANIFEST resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_RT_MANIFEST() As Boolean
        Get
            Return mmLocalizedCopyOf_RT_MANIFEST
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_RT_MANIFEST = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9773, "RT_RIBBON_XML")> _
    <ml_Description(9774, "Copy RT_RIBBON_XML resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_RT_RIBBON_XML() As Boolean
        Get
            Return mmLocalizedCopyOf_RT_RIBBON_XML
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_RT_RIBBON_XML = Value
        End Set
    End Property

    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9775, "TOOLBAR")> _
    <ml_Description(9776, "Copy TOOLBAR resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_TOOLBAR() As Boolean
        Get
            Return mmLocalizedCopyOf_TOOLBAR
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_TOOLBAR = Value
        End Set
    End Property

    ''' <summary>
    ''' The last of the fifteen resource flags. Like the others, its getter returns whatever its
    ''' setter last stored or what SetDefaultValues wrote.
    ''' </summary>
    <ml_Category(9748, "Localized copies")> _
    <ml_DisplayName(9777, "TYPELIB")> _
    <ml_Description(9778, "Copy TYPELIB resources into each localized resource file.")> _
    Public Property mLocalizedCopyOf_TYPELIB() As Boolean
        Get
            Return mmLocalizedCopyOf_TYPELIB
        End Get
        Set(ByVal Value As Boolean)
            mmLocalizedCopyOf_TYPELIB = Value
        End Set
    End Property

    ''' <summary>
    ''' The base handles the apply first. Apply is then raised after the base call regardless of
    ''' e.ApplyBehavior, so handlers run for every apply the page receives.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub

End Class
