' Stand-in for Microsoft.VisualStudio.Shell.RunningDocumentInfo (Visual Studio's managed package
' framework): what the running document table tells of one open document.
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Microsoft.VisualStudio.Shell

    Public Structure RunningDocumentInfo
        Public Flags As UInteger
        Public ReadLocks As UInteger
        Public EditLocks As UInteger
        Public Moniker As String
        Public Hierarchy As IVsHierarchy
        Public ItemId As UInteger
        Public DocData As Object
    End Structure

End Namespace
