' Stand-in for the Visual C++ code model (Microsoft.VisualStudio.VCCodeModel): the class and
' namespace elements of a C++ file's code model, with the members MultiLang reads.
Namespace Microsoft.VisualStudio.VCCodeModel

    Public Interface VCCodeClass
        ReadOnly Property Name As String
        ReadOnly Property StartPoint As EnvDTE.TextPoint
        ReadOnly Property EndPoint As EnvDTE.TextPoint
        ReadOnly Property Members As EnvDTE.CodeElements
    End Interface

    Public Interface VCCodeNamespace
        ReadOnly Property Members As EnvDTE.CodeElements
    End Interface

End Namespace
