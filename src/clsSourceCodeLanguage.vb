''' <summary>
''' The language ids a FileCodeModel reports in its Language property, for the languages whose
''' code the package generates.
''' </summary>
Friend NotInheritable Class clsSourceCodeLanguage
    Public Const cmcUidLanguageVbNet As String = EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB
    Public Const cmcUidLanguageCsharp As String = EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp
    Public Const cmcUidLanguageCpp As String = EnvDTE.CodeModelLanguageConstants.vsCMLanguageVC

    Private Sub New()
    End Sub
End Class
