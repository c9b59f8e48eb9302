Option Strict Off
Option Explicit On

''' <summary>
''' The translation half of the solution-level XML pair: languages, string IDs and translations
''' of all projects of the solution in {Solution}_mlt.xml. One instance is shared by the projects
''' (SolutionLevelTS). A new file belongs to the solution, so it goes into the solution's
''' "Solution Items" folder, where FindDataStore looks for it, instead of into the project.
''' </summary>
Friend Class PdbXml_TranslationStore
    Inherits MdbTranslationStore
    Implements ITranslationStore

    Private Const SolutionItemsFolder As String = "Solution Items"

    Private Function InitForProject(ByVal Project As EnvDTE.Project, _
                                    ByVal VisStudioDTE As EnvDTE.DTE, _
                                    ByVal CreateNewStore As Boolean, _
                                    ByVal AdditionalInfo As String) As Boolean Implements ITranslationStore.InitForProject
        If Not IO.File.Exists(AdditionalInfo) Then
            Log("Creating solution level translation store " & AdditionalInfo)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(AdditionalInfo))
            WriteXml(AdditionalInfo)
            AddToSolutionItems(VisStudioDTE, AdditionalInfo)
        End If
        Return InitForTranslationStore(Project, VisStudioDTE, False, AdditionalInfo)
    End Function

    Private Shared Sub AddToSolutionItems(ByVal VisStudioDTE As EnvDTE.DTE, ByVal FileName As String)
        If VisStudioDTE Is Nothing Then Exit Sub
        Try
            Dim Sol As EnvDTE80.Solution2 = CType(VisStudioDTE.Solution, EnvDTE80.Solution2)
            Dim Folder As EnvDTE.Project = Nothing
            For Each P As EnvDTE.Project In Sol.Projects
                If String.Equals(P.Kind, EnvDTE80.ProjectKinds.vsProjectKindSolutionFolder, StringComparison.OrdinalIgnoreCase) AndAlso P.Name = SolutionItemsFolder Then
                    Folder = P
                    Exit For
                End If
            Next
            If Folder Is Nothing Then Folder = Sol.AddSolutionFolder(SolutionItemsFolder)
            Folder.ProjectItems.AddFromFile(FileName)
        Catch ex As Exception
            Log("Could not add {0} to the solution items: {1}", FileName, ex.Message)
        End Try
    End Sub

End Class
