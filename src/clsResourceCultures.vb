' Collects the culture tags of a project's localized .resx files by walking every project item
' and, recursively, its nested items; each file named like name.tag.resx adds its tag through
' AddIetfTag.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports EnvDTE
Partial Friend Class clsResourceCultures
    Inherits MyCultureInfoCollection

    ''' <summary>
    ''' The greedy .* makes the group the last dotted part before .resx, e.g. Form1.de-DE.resx gives
    ''' de-DE, while Strings.resx doesn't match.
    ''' </summary>
    Private mRegExResFile As New Regex(".*\.([a-z\-]*)\.resx", RegexOptions.IgnoreCase)

    Public Sub New(ByVal Pits As ProjectItems)
        FindCulturesRecursive(Pits)
    End Sub

    Private Sub FindCulturesRecursive(ByVal Pits As ProjectItems)
        For Each Pit As ProjectItem In Pits
            If Pit IsNot Nothing Then
                If Pit.Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}" Then     'File
                    Dim Match As Match = mRegExResFile.Match(Pit.Name)
                    If Match.Success Then
                        Dim IetfTag As String = Match.Groups(1).ToString
                        Select Case IetfTag.ToLower
                            Case "ascx", "aspx", "master"
                                '* Not necessarily invalid
                            Case Else
                                AddIetfTag(IetfTag)
                        End Select
                    End If
                End If
                If Pit.ProjectItems IsNot Nothing Then
                    FindCulturesRecursive(Pit.ProjectItems)
                End If
            End If
        Next
    End Sub
End Class
