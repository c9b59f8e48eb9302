' Keeps the list of project source files and gives each one a distinct InternalName.
' AddProjectItem adds a file once per ProjectItem object, and only if the file exists on disk.
' SortAndAssignInternalNames then replaces clashing names with relative paths. The lookups by name
' compare names case-insensitively.
Option Explicit On
Option Infer On

Imports EnvDTE

Friend Class clsFiles
    Inherits List(Of clsFile)

    ''' <summary>
    ''' Returns the existing entry for the same ProjectItem object. A file missing on disk gets a
    ''' clsFile that is returned but not added, so a later call for that item builds a new one.
    ''' </summary>
    Public Function AddProjectItem(ByVal Project As clsProject, ByVal Pit As ProjectItem) As clsFile
        Dim TheFile As clsFile = FindByProjectItem(Pit)
        If TheFile IsNot Nothing Then Return TheFile
        TheFile = New clsFile(Project, Pit)
        Dim ItemOK As Boolean
        Try
            ItemOK = IO.File.Exists(TheFile.FullPath)
            If Not ItemOK Then
                Log("Project item {0} references non existent file {1}", Pit.Name, TheFile.FullPath)
            End If
        Catch ex As Exception
            ItemOK = False
            Log("Exception {0} ({1}) calling File.Exists({2})", ex.GetType().ToString(), ex.Message, TheFile.FullPath)
            Log("Stack trace:")
            Log(ex.StackTrace)
        End Try
        If ItemOK Then
            Add(TheFile)
        End If
        Return TheFile
    End Function

    Public Function FindByInternalName(ByVal InternalName As String) As clsFile
        For Each Result As clsFile In Me
            If StrComp(InternalName, Result.InternalName, CompareMethod.Text) = 0 Then
                Return Result
            End If
        Next
        Return Nothing
    End Function

    Public Function GetPitByInternalName(ByVal InternalName As String) As ProjectItem
        For Each File As clsFile In Me
            If StrComp(InternalName, File.InternalName, CompareMethod.Text) = 0 Then
                Return File.Pit
            End If
        Next
        Return Nothing
    End Function

    Public Function FindByProjectItem(ByVal Pit As ProjectItem) As clsFile

        For Each Result As clsFile In Me
            If Result.Pit Is Pit Then
                Return Result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds runs of adjacent files whose InternalName values match case-insensitively and gives
    ''' every member of a run its RelativePath, so it relies on Sort putting equal names next to
    ''' each other. With three Default.aspx entries at indices 2 to 4, Index2 ends at 5, all three
    ''' entries are renamed, and the scan resumes at 5. Renamed entries are not checked again for
    ''' clashes.
    ''' </summary>
    Public Sub SortAndAssignInternalNames()
        Sort()

        '  Each cluster(group) of Files sharing the same InternalName
        '  may need to be assigned more specific InternalNames:
        Dim Index As Integer = 0
        While Index < Count - 1
            Dim SaveIN As String = Me(Index).InternalName
            Dim Index2 As Integer = Index + 1
            While Index2 < Count AndAlso StrComp(Me(Index2).InternalName, SaveIN, CompareMethod.Text) = 0
                Index2 = Index2 + 1
            End While
            If Index2 - Index > 1 Then
                For Index3 As Integer = Index To Index2 - 1
                    Me(Index3).InternalName = Me(Index3).RelativePath
                Next
            End If
            Index = Index2
        End While

    End Sub

End Class
