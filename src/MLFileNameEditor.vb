Imports System.ComponentModel
Imports System.Windows.Forms.Design

''' <summary>
''' Property-grid editor for the template file paths. The settings keep these paths with the
''' %MultiLangRoot% macro; the file dialog opens on the expanded path, and the chosen file is
''' stored with the macro again (ExpandPathMacros / InsertPathMacros).
''' </summary>
Public Class MLFileNameEditor
    Inherits FileNameEditor

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim Path As String = TryCast(value, String)
        Dim Result As Object = MyBase.EditValue(context, provider, If(Path Is Nothing, value, ExpandPathMacros(Path)))
        Dim NewPath As String = TryCast(Result, String)
        If NewPath Is Nothing OrElse NewPath = ExpandPathMacros(If(Path, "")) Then Return value
        Return InsertPathMacros(NewPath)
    End Function

End Class
