' Holds the file paths of seven templates for Windows Store projects (MlString code modules,
' MLRuntime project files and the language selection dialog files) as an options page edited
' through the property grid. New and reset pages both get their defaults from SetDefaultValues,
' which writes the backing fields directly. Each property stores and returns its field without
' checks. Confirming the dialog runs OnApply, which completes the base handling and then raises
' Apply for listeners.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell
Imports System.IO

''' <summary>
''' AutoDual and ComVisible expose this page to COM automation clients through a dual interface
''' generated from its public members.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> Public Class WindowsStoreOptions
    Inherits DialogPage

#Region "Fields"

    ''' <summary>
    ''' Has no arguments, so handlers must read the WinStore_ properties to get the applied paths.
    ''' </summary>
    Public Event Apply() 'called when the used presses one of OK or Apply buttons

    ''' <summary>
    ''' SetDefaultValues writes these fields directly, bypassing the property setters; that gives
    ''' the same result only while each setter just stores its value.
    ''' </summary>
    Private mWinStore_CSMlStringTemplate As String
    Private mWinStore_VBMlStringTemplate As String
    Private mWinStore_VBMLRuntimeTemplate As String
    Private mWinStore_CSMLRuntimeTemplate As String
    Private mWinStore_XamlLangSelectTemplate As String
    Private mWinStore_VbLangSelectTemplate As String
    Private mWinStore_CsLangSelectTemplate As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Filling defaults here means every property holds a path as soon as the page exists.
    ''' </summary>
    Public Sub New()
        SetDefaultValues()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Defaults are written after the base reset, so they are the values left in place once the
    ''' reset finishes.
    ''' </summary>
    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' Every default starts with the unexpanded %MultiLangRoot% token, which the code consuming
    ''' these paths must resolve.
    ''' </summary>
    Private Sub SetDefaultValues()

        ' Default Windows Store Files ----------------------------------------------
        mWinStore_VBMlStringTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\MlString.vb")
        mWinStore_CSMlStringTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\MlString.cs")
        ' The runtime defaults point to whole project files in their own subfolders, for example
        ' %MultiLangRoot%\Templates\WindowsStore\MLRuntimeVB\MLRuntime.vbproj, rather than to
        ' single code files.
        mWinStore_VBMLRuntimeTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\MLRuntimeVB\MLRuntime.vbproj")
        mWinStore_CSMLRuntimeTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\MLRuntimeCS\MLRuntime.csproj")
        mWinStore_XamlLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\SelectLanguage.xaml")
        mWinStore_VbLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\SelectLanguage.xaml.vb")
        mWinStore_CsLangSelectTemplate = Path.Combine("%MultiLangRoot%", "Templates\WindowsStore\SelectLanguage.xaml.cs")

    End Sub

#Region "Windows Store"
    ''' <summary>
    ''' Grouped with the standard Category attribute and fixed text, while the display name and
    ''' description use the numbered ml_ attributes; the Editor attribute makes the grid edit the
    ''' path through MLFileNameEditor.
    ''' </summary>
    <Category("Windows Store"), ml_DisplayName(2146, "C# MLString template for windows store projects")> _
    <ml_Description(1770, "This is the template file for the module MLString.cs.")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_CSMlStringTemplate() As String
        Get
            Return mWinStore_CSMlStringTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_CSMlStringTemplate = value
        End Set
    End Property

    <Category("Windows Store"), ml_DisplayName(2147, "VB MLString template for windows store projects")> _
    <ml_Description(1748, "This is the template file for the module MLString.vb.")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_VBMlStringTemplate() As String
        Get
            Return mWinStore_VBMlStringTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_VBMlStringTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' The C# and VB runtime properties share description entry 1787, so both show the same
    ''' description text.
    ''' </summary>
    <Category("Windows Store"), ml_DisplayName(2148, "C# MLRuntime project template for windows store projects")> _
    <ml_Description(1787, "This is the template file for the MLRuntime project.")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_CSMLRuntimeTemplate() As String
        Get
            Return mWinStore_CSMLRuntimeTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_CSMLRuntimeTemplate = value
        End Set
    End Property

    <Category("Windows Store"), ml_DisplayName(2149, "VB MLRuntime project template for windows store projects")> _
    <ml_Description(1787, "This is the template file for the MLRuntime project.")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_VBMLRuntimeTemplate() As String
        Get
            Return mWinStore_VBMLRuntimeTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_VBMLRuntimeTemplate = value
        End Set
    End Property


    ''' <summary>
    ''' These three language selection properties reuse the display name and description entries
    ''' 1838 to 1843 of the matching WPF options, so they show the same labels under the Windows
    ''' Store category.
    ''' </summary>
    <Category("Windows Store"), ml_DisplayName(1838, "Language selection template (.xaml)")> _
    <ml_Description(1839, "This is the template file for the language selection dialog (.xaml file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_XamlLangSelectTemplate() As String
        Get
            Return mWinStore_XamlLangSelectTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_XamlLangSelectTemplate = value
        End Set
    End Property

    <Category("Windows Store"), ml_DisplayName(1840, "Language selection template (.vb)")> _
    <ml_Description(1841, "This is the template file for the language selection dialog (.vb file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_VbLangSelectTemplate() As String
        Get
            Return mWinStore_VbLangSelectTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_VbLangSelectTemplate = value
        End Set
    End Property

    <Category("Windows Store"), ml_DisplayName(1842, "Language selection template (.cs)")> _
    <ml_Description(1843, "This is the template file for the language selection dialog (.cs file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(UITypeEditor))> _
    Public Property WinStore_CsLangSelectTemplate() As String
        Get
            Return mWinStore_CsLangSelectTemplate
        End Get
        Set(ByVal value As String)
            mWinStore_CsLangSelectTemplate = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' The base handling runs before Apply is raised, so listeners see the page after its normal
    ''' apply step.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub
#End Region

End Class
