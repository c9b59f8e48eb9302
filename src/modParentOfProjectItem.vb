Imports EnvDTE

Module modParentOfProjectItem
    ' Finds the (immediate) parent of an project item,
    ' even if it is in a filter.
    Friend Function ParentOfProjectItem(ByVal SearchPit As ProjectItem) As ProjectItem
        Dim ResultPit As EnvDTE.ProjectItem
        ' In case they have given us an item in a filter,
        ' consider ourself to be in the project folder for now.
        Dim CurrentProject As EnvDTE.Project = ContainingProjectOrNothing(SearchPit)

        If CurrentProject Is Nothing Then Return Nothing

        ' Only the children of top-level items are checked, so an item directly under the project
        ' gives Nothing.
        For Each pit As ProjectItem In CurrentProject.ProjectItems
            ResultPit = RecursiveParentOfProjectItem(pit, SearchPit)
            If ResultPit IsNot Nothing Then
                Return ResultPit
            End If
        Next

        Return Nothing
    End Function
    Private Function RecursiveParentOfProjectItem(ByVal CurrentPit As ProjectItem, ByVal SearchPit As ProjectItem) As ProjectItem
        ' Search the files in the current item.
        ' Then search the child folders of this item.

        If CurrentPit.ProjectItems Is Nothing Then
            Return Nothing
        Else
            ' Every direct child is compared by reference before any child is searched, and the
            ' first parent found wins.
            For Each pi As ProjectItem In CurrentPit.ProjectItems
                If pi Is SearchPit Then
                    Return CurrentPit
                End If
            Next

            ' Not found yet, let's search the child folders
            Dim result As ProjectItem

            For Each pi As ProjectItem In CurrentPit.ProjectItems
                result = RecursiveParentOfProjectItem(pi, SearchPit)
                If result IsNot Nothing Then
                    Return result
                End If
            Next

            ' Nothing found here either
            Return Nothing
        End If
    End Function
    '/// <summary>
    '/// Finds the grand parent of an project item,
    '/// even if it is in a filter.
    '/// </summary>
    '/// <param name="SearchPit"></param>
    '/// <param name="Parent"></param>
    '/// <param name="GrandParent"></param>

    Friend Sub GrandParentOfProjectItem(ByVal SearchPit As ProjectItem, ByRef Parent As ProjectItem, ByRef GrandParent As ProjectItem)

        Dim CurrentProject As Project

        CurrentProject = ContainingProjectOrNothing(SearchPit)
        ' Both outputs stay Nothing when SearchPit is not found or has no containing project.
        Parent = Nothing
        GrandParent = Nothing

        If CurrentProject IsNot Nothing Then
            For Each pit As ProjectItem In CurrentProject.ProjectItems
                RecursiveGrandParentOfProjectItem(pit, SearchPit, Parent, GrandParent)
                If Parent IsNot Nothing Then Return
            Next
        End If
    End Sub

    Private Sub RecursiveGrandParentOfProjectItem(ByVal CurrentPit As ProjectItem, ByVal SearchPit As ProjectItem, ByRef Parent As ProjectItem, ByRef GrandParent As ProjectItem)
        ' Search the files in the current item.
        ' Then search the child folders of this item.

        If CurrentPit.ProjectItems IsNot Nothing Then
            For Each pi As ProjectItem In CurrentPit.ProjectItems
                If pi Is SearchPit Then
                    ' GrandParent is left for the calling frame to fill in.
                    Parent = CurrentPit
                    Return
                End If
            Next

            ' Not found yet, let's search the child folders
            For Each pi As ProjectItem In CurrentPit.ProjectItems
                RecursiveGrandParentOfProjectItem(pi, SearchPit, Parent, GrandParent)

                If Parent IsNot Nothing Then
                    ' Only the frame directly above the parent still sees GrandParent as Nothing.
                    ' For Project > A > B > C, searching C sets Parent to B and then GrandParent
                    ' to A here. A top-level parent leaves GrandParent as Nothing.
                    If GrandParent Is Nothing Then GrandParent = CurrentPit
                    Return
                End If
            Next

            ' Nothing found here either
        End If
    End Sub
End Module
