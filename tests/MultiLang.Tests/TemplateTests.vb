Imports System.IO
Imports Microsoft.CodeAnalysis.VisualBasic

''' <summary>
''' The templates the package copies into the projects it localizes, as the job uses them: the package's
''' Templates folder lands beside MultiLang.dll, where the option pages' default paths point.
''' </summary>
Public Class TemplateTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
    End Sub

    <Fact>
    Public Sub OpeningTheSampleAddsMlStringWithItsCulturesAndRootNamespace()
        Assert.Null(mSession.LoadPackage())
        mSession.PackageCommands()(0).Invoke()
        Dim Ctl = Assert.IsType(Of ctlToolWindow)(Assert.Single(mSession.ShownToolWindows).Window)
        ' The trial's note on the new store and the original-language wizard are answered as Enter would.
        Using Answer As New Timer With {.Interval = 200}
            AddHandler Answer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                            If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = DialogResult.OK
                                        Next
                                    End Sub
            Answer.Start()
            Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
        End Using

        Dim MlString = File.ReadAllText(Path.Combine(mFolder, "Sample", "MlString.vb"))
        Assert.Contains("Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String", MlString)
        Assert.Matches("\n  Public SupportedCultures\(\) As String = \{ ""en[-A-Z]*"" \} 'MLHIDE\n  Private RootNamespace As String = ""Sample"" 'MLHIDE\nEnd Module", MlString)
        Assert.Empty(VisualBasicSyntaxTree.ParseText(MlString).GetDiagnostics())
        Assert.Contains("<Compile Include=""MlString.vb"" />", File.ReadAllText(Path.Combine(mFolder, "Sample", "Sample.vbproj")))
    End Sub
End Class
