Option Explicit On
Imports Microsoft.Win32
Imports System
Imports EnvDTE
Imports EnvDTE80

Module modVSNetUtil
    ''' <summary>
    ''' Finds or opens a text window for a project item whose file supports a code model; HasText
    ''' reports whether the item qualified. WasOpen is True only when an existing text window was
    ''' found, which lets the caller tell that case apart from a window this call opened. Wnd is not
    ''' reset, so it keeps its incoming value when no text window turns up.
    ''' </summary>
    Friend Sub GetTextWindow(ByVal Pit As ProjectItem, _
                             ByRef TW As TextWindow, _
                             ByRef Doc As Document, _
                             ByRef Wnd As Window, _
                             ByRef HasText As Boolean, _
                             ByRef WasOpen As Boolean)
        Dim W As Window
        HasText = False
        WasOpen = False
        TW = Nothing
        Doc = Nothing
        If SupportsFileCodeModel(Pit) Then
            HasText = True
            ' Only the item's first file name is used.
            Dim FileFullPath As String = Pit.FileNames(0)
            Doc = Pit.Document
            If Doc Is Nothing Then
                Try
                    ' Item throws when the document is not open, and that is treated as not open.
                    Doc = oDte.Documents.Item(FileFullPath)
                Catch ex As Exception
                    Doc = Nothing
                End Try
            End If
            If Doc IsNot Nothing Then
                For Each W In Doc.Windows
                    If TypeOf W.Object Is TextWindow Then
                        WasOpen = True
                        Wnd = W
                        TW = CType(Wnd.Object, TextWindow)
                        Exit For
                    End If
                Next
            End If
            If Not WasOpen Then
                ' The path is wrapped in quote characters so that spaces in it stay within one
                ' command argument. The document is then looked up again by path.
                oDte.ExecuteCommand("File.OpenFile " & Chr(Asc(ControlChars.Quote)) & FileFullPath & Chr(Asc(ControlChars.Quote)), "")
                ' point doc at the after-the-fact document
                Doc = oDte.Documents.Item(FileFullPath)
                For Each W In Doc.Windows
                    If TypeOf W.Object Is TextWindow Then
                        Wnd = W
                        TW = CType(Wnd.Object, TextWindow)
                        Exit Sub
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tries a direct lookup first; Item throws for an unknown name, and that is treated as no
    ''' match. Failing that, it searches each child's sub-items depth first and returns the first
    ''' hit, or Nothing.
    ''' </summary>
    Friend Function GetPitRecursive(ByVal Pits As ProjectItems, _
                                    ByVal FileName As String) As ProjectItem
        Dim Pit As ProjectItem
        Dim TryPit As ProjectItem
        Try
            Pit = Pits.Item(FileName)
        Catch ex As Exception
            Pit = Nothing
        End Try
        If Pit Is Nothing Then
            For Each TryPit In Pits
                If TryPit IsNot Nothing AndAlso TryPit.ProjectItems IsNot Nothing AndAlso TryPit.ProjectItems.Count > 0 Then
                    Pit = GetPitRecursive(TryPit.ProjectItems, FileName)
                    If Pit IsNot Nothing Then Return Pit
                End If
            Next
        End If
        Return Pit
    End Function
    ''' <summary>
    ''' Checks every item at this level for ItemType "ApplicationDefinition" before recursing into
    ''' any child. Items whose properties cannot be read are skipped, so a match directly in this
    ''' collection wins over one inside a subfolder.
    ''' </summary>
    Friend Function GetApplicationDefinitionPitRecursive(ByVal Pits As ProjectItems) As ProjectItem
        Dim Pit As ProjectItem
        For Each Pit In Pits
            Try
                If Pit.Properties.Item("ItemType").Value = "ApplicationDefinition" Then Return Pit
            Catch ex As Exception
            End Try
        Next
        For Each Pit In Pits
            If Pit Is Nothing OrElse Pit.ProjectItems Is Nothing Then Continue For
            Dim TryPit As ProjectItem = GetApplicationDefinitionPitRecursive(Pit.ProjectItems)
            If TryPit IsNot Nothing Then Return TryPit
        Next
        Return Nothing
    End Function
End Module
