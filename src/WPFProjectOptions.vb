' Holds the file paths of seven code and markup templates for WPF and Silverlight projects, as an
' options page whose public string properties the Visual Studio property grid shows and edits. The
' constructor and ResetSettings both go through SetDefaultValues, so a new page and a reset page
' hold the same default paths. Each property only stores and returns its backing field, with no
' validation. When the user confirms the dialog, OnApply lets the base page finish its work and
' then raises Apply so listeners can reread the properties.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell
Imports System.IO

''' <summary>
''' AutoDual and ComVisible expose the page and its properties to COM automation clients through a
''' dual interface built from the public member layout.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> Public Class WPFProjectOptions
    Inherits DialogPage

#Region "Fields"

    ''' <summary>
    ''' Carries no arguments, so handlers must read the template properties from this page to see
    ''' the applied values.
    ''' </summary>
    Public Event Apply() 'called when the used presses one of OK or Apply buttons

    ''' <summary>
    ''' Backing fields for the template path properties; each holds whatever string was last
    ''' assigned, with no check that the file exists.
    ''' </summary>
    Private _VBLangExtensionTemplate As String
    Private _CSLangExtensionTemplate As String
    Private _VBMLWpfTemplate As String
    Private _CSMLWpfTemplate As String
    Private _WpfXamlLangSelectTemplate As String
    Private _WpfVbLangSelectTemplate As String
    Private _WpfCsLangSelectTemplate As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Defaults are filled in at construction so every property holds a path before anything else
    ''' assigns one.
    ''' </summary>
    Public Sub New()
        SetDefaultValues()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The base reset runs first and the defaults are applied afterwards, so the paths set here are
    ''' the final values after a reset.
    ''' </summary>
    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' Assigns through the public properties; since each setter only stores its value, this has the
    ''' same effect as writing the fields directly. The %MultiLangRoot% token is left unexpanded, so
    ''' whatever consumes these paths has to resolve it.
    ''' </summary>
    Private Sub SetDefaultValues()

        ' Default WPF Files ----------------------------------------------
        WpfXamlLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\SelectLanguage.xaml")
        ' Path.Combine joins the token and the relative part with one separator, giving
        ' %MultiLangRoot%\Templates\WPF\SelectLanguage.xaml.vb here.
        WpfVbLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\SelectLanguage.xaml.vb")
        WpfCsLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\SelectLanguage.xaml.cs")
        VBMLWpfTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\MLWpf.vb")
        CSMLWpfTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\MLWpf.cs")
        VBLangExtensionTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\MLExtension.vb")
        CSLangExtensionTemplate = Path.Combine("%MultiLangRoot%", "Templates\WPF\MLExtension.cs")

    End Sub

#Region "WPF"

    ''' <summary>
    ''' Unlike the other properties in this region, this one and its C# counterpart use the standard
    ''' DisplayName and Description attributes, so their grid text is fixed. The Editor attribute
    ''' makes the property grid edit the value through MLFileNameEditor.
    ''' </summary>
    <ml_Category(1835, "WPF and Silverlight"), _
    DisplayName("Lang markup extension (VB.NET)"), _
    Description("Code file with markup extension Lang for WPF and Silverlight projects."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property VBLangExtensionTemplate() As String
        Get
            Return _VBLangExtensionTemplate
        End Get
        Set(ByVal value As String)
            _VBLangExtensionTemplate = value
        End Set
    End Property

    <ml_Category(1835, "WPF and Silverlight"), _
   DisplayName("Lang markup extension (C#)"), _
   Description("Code file with markup extension Lang for WPF and Silverlight projects."), _
   Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property CSLangExtensionTemplate() As String
        Get
            Return _CSLangExtensionTemplate
        End Get
        Set(ByVal value As String)
            _CSLangExtensionTemplate = value
        End Set
    End Property

    <ml_Category(1835, "WPF and Silverlight"), _
    ml_DisplayName(2157, "Support code module (VB.NET)"), _
    ml_Description(2158, "Code file with support code for WPF and Silverlight projects."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property VBMLWpfTemplate() As String
        Get
            Return _VBMLWpfTemplate
        End Get
        Set(ByVal value As String)
            _VBMLWpfTemplate = value
        End Set
    End Property
    <ml_Category(1835, "WPF and Silverlight"), _
    ml_DisplayName(2159, "Support code module (C#)"), _
    ml_Description(2158, "Code file with support code for WPF and Silverlight projects."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property CSMLWpfTemplate() As String
        Get
            Return _CSMLWpfTemplate
        End Get
        Set(ByVal value As String)
            _CSMLWpfTemplate = value
        End Set
    End Property

    <ml_Category(1835, "WPF and Silverlight"), _
    ml_DisplayName(1838, "Language selection template (.xaml)"), _
    ml_Description(1839, "This is the template file for the language selection dialog (.xaml file)."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WpfXamlLangSelectTemplate() As String
        Get
            Return _WpfXamlLangSelectTemplate
        End Get
        Set(ByVal value As String)
            _WpfXamlLangSelectTemplate = value
        End Set
    End Property

    <ml_Category(1835, "WPF and Silverlight"), _
    ml_DisplayName(1840, "Language selection template (.vb)"), _
    ml_Description(1841, "This is the template file for the language selection dialog (.vb file)."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WpfVbLangSelectTemplate() As String
        Get
            Return _WpfVbLangSelectTemplate
        End Get
        Set(ByVal value As String)
            _WpfVbLangSelectTemplate = value
        End Set
    End Property

    <ml_Category(1835, "WPF and Silverlight"), _
    ml_DisplayName(1842, "Language selection template (.cs)"), _
    ml_Description(1843, "This is the template file for the language selection dialog (.cs file)."), _
    Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WpfCsLangSelectTemplate() As String
        Get
            Return _WpfCsLangSelectTemplate
        End Get
        Set(ByVal value As String)
            _WpfCsLangSelectTemplate = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' The base call comes first so the page's usual apply handling completes before Apply handlers
    ''' read the properties.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub
#End Region

End Class
