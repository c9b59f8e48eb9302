' Records which source-code localization mode each class in a project uses, and moves XAML nodes
' that use XStatic or Binding localization to named resources. GetSuppportModeInClass walks the
' enabled rows under the source root and adds entries to the dictionary returned by
' SuppportModeInClass. RemoveOldStyleXamlLocalization finds the old-style XAML nodes and asks the
' user once. If the user agrees, it assigns resource names, reselects the nodes in each WPF file,
' and removes language-switching statements from that file's code-behind before saving. Both
' methods pass any exception to ShowErrorAndCleanUp.
Imports MultiLangUtil
Imports Microsoft.Data.ConnectionUI
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio
Imports Wintellect.PowerCollections

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "ctlGrid subroutine section"

#Region "Subroutines while filling the Language Grid"

#Region "Comparers"

    ''' <summary>
    ''' Only the first source row seen for a class sets its mode, and later rows for that class are
    ''' skipped. Example: rows for class Form1 marked first as a named resource and then as a
    ''' localizer leave Form1 mapped to NamedResources.
    ''' </summary>
    Private Sub GetSuppportModeInClass(MLProject As clsProject)
        Try
            Dim DictSuppportModeInClass As Dictionary(Of String, enumSourceCodeSupport) = MLProject.SuppportModeInClass
            Dim SourceRowList As New List(Of clsLanguageGridRow)
            ' GetEnabledNodes appends the enabled rows under RootNodeSource to SourceRowList,
            ' which the loop below then filters.
            Call GetEnabledNodes(MLProject.RootNodeSource, SourceRowList)
            For Each row As clsLanguageGridRow In SourceRowList
                If IsSourceCode(row.NodeType) Then
                    Dim scRow As clsSourceNode = TryCast(row, clsSourceNode)
                    If scRow IsNot Nothing Then
                        Dim className As String = scRow.ClassName
                        ' Empty class names are skipped. The ContainsKey check keeps Add from
                        ' throwing on a class that is already recorded, whether from an earlier
                        ' row or an earlier call.
                        If HasContent(className) AndAlso Not DictSuppportModeInClass.ContainsKey(className) Then
                            If IsNamedResource(row.NodeType) Then
                                DictSuppportModeInClass.Add(className, enumSourceCodeSupport.NamedResources)
                            ElseIf IsLocalizer(row.NodeType) Then
                                DictSuppportModeInClass.Add(className, enumSourceCodeSupport.StringLocalizer)
                            Else
                                ' Source rows that are neither named-resource nor localizer rows
                                ' fall back to MLString.
                                DictSuppportModeInClass.Add(className, enumSourceCodeSupport.MLString)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' NOTE: we can't display a MessageBox here. It will hang unless there is a Microsoft environment message loop.
            Call ShowErrorAndCleanUp(ex, "Unhandled error in GetSuppportModeInClass", True)
        End Try
    End Sub

#End Region

#End Region


    Private Sub RemoveOldStyleXamlLocalization(MLProject As clsProject)
        Try
            Dim RootNode As clsLanguageGridRow = MLProject.RootNodeControls
            ' Collects every XAML node under the controls root whose localization method is
            ' XStatic or Binding. Other node types and other methods are excluded.
            Dim list As List(Of clsLanguageGridRow) = Where(RootNode, Function(x As clsLanguageGridRow)
                                                                          Dim xamlNode As clsXamlNode = TryCast(x, clsXamlNode)
                                                                          If xamlNode Is Nothing Then
                                                                              Return False
                                                                          ElseIf xamlNode.LocalizationMethod = clsXamlNode.XamlLocalizationMethod.XStatic Then
                                                                              Return True
                                                                          ElseIf xamlNode.LocalizationMethod = clsXamlNode.XamlLocalizationMethod.Binding Then
                                                                              Return True
                                                                          Else
                                                                              Return False
                                                                          End If
                                                                      End Function)

            ' The Integer count converts to Boolean, so any non-zero count enters this block. An
            ' empty list skips straight to clearing the project flag.
            If list.Count Then
                ' Get the XAML form nodes
                Dim ListComponents As New OrderedSet(Of String)

                ' OrderedSet drops duplicate component names and keeps them in first-seen order.
                ' Only translatable rows of this project add a name. Example: three matching rows
                ' spread over two XAML files give two names, and the log below reports 3 node(s)
                ' in 2 XAML file(s).
                For Each row As clsLanguageGridRow In list
                    If (IsTranslatable(row.NodeType) AndAlso row.MLProject Is MLProject) Then
                        ListComponents.Add(row.ComponentName)
                    End If
                Next

                Dim Result As Boolean? = modWpfWindows.QueryUpdateOldXamlLocalization(ListComponents)

                ' Result is nullable, and in a VB If a value of Nothing takes the same path as
                ' False, skipping the migration.
                If Result Then
                    For Each row As clsLanguageGridRow In list
                        Dim xamlRow As clsXamlNode = TryCast(row, clsXamlNode)
                        If xamlRow IsNot Nothing Then
                            Dim ResourceName As String = Nothing

                            ' Each XAML row in the list gets a resource name, either an existing
                            ' one or one made from its StringId and original text.
                            ResourceName = MLProject.GetOrFabricateResourceName(row.StringId, row.OriginalText)

                            ' Note that ComponentName and FullName.... the new "FullName" will be "ComponentName.ResourceName"
                            xamlRow.ResourceName = ResourceName

                            ' Change the ComponentName (which points to a ProjectInfo row or resxFile row) into a FullName (which
                            ' includes the Resx file and can be used in the Shared code).
                            Dim ctlPropertyRow As IControlProperty = GetPropertyRow(MLProject, row.ComponentName, row.FullName)
                            ' The same name is written to the matching project info property row,
                            ' so the grid row and the project info hold the same resource name.
                            MLProject.ProjectInfo.SetResourceName(ctlPropertyRow, ResourceName)
                        End If
                    Next row

                    Log($"Replacing numbered resources with named resources for {list.Count} node(s) in {ListComponents.Count} XAML file(s)")

                    For Each component As String In ListComponents
                        Dim uiForm As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(component)

                        If uiForm IsNot Nothing Then
                            Log($"Processing {component}")
                            If IsWPF(uiForm.UiType) Then
                                ' The listed nodes are selected in this WPF form through the XAML
                                ' parser before its code-behind is edited.
                                Call XamlParser.SelectOrDeselectNodes(True, list, uiForm)

                                ' NOTE: WPF windows and controls all have associated code
                                Dim projItm As EnvDTE.ProjectItem = uiForm.UserCodePit

                                If Not projItm Is Nothing Then
                                    ' The Using blocks dispose the text view and the class array
                                    ' even when one of the removals throws.
                                    Using projectItemTVW As TextViewWrapper = New TextViewWrapper(projItm, False)
                                        Using uiStruct As clsClassArray = New clsClassArray(projItm)
                                            Dim projElmt As EnvDTE.CodeElement = uiStruct.FormControlPageClass

                                            If Not projElmt Is Nothing Then
                                                ' I don't intend to write new code; just remove obsolete code
                                                Dim pi As clsLanguageSwitchingCompListItem = New clsLanguageSwitchingCompListItem(uiForm, Name)
                                                pi.ClassName = projElmt.FullName
                                                Call RemoveMlUpdateControlsProjectItem(projectItemTVW, projElmt, pi)
                                                Call RemoveAddHandlerStatementProjectItem(MLProject, projectItemTVW, projElmt, pi)
                                                Call RemoveRemoveHandlerStatementProjectItem(MLProject, projectItemTVW, projElmt, pi)
                                                ' All three removals edit the same text view, and
                                                ' Save runs once after them so the code-behind is
                                                ' written in a single step.
                                                projectItemTVW.Save()
                                            End If
                                        End Using ' uiStruct
                                    End Using ' projectItemTVW
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            ' NOTE: whether user clicked OK or Cancel, we don't wish to see this dialog again
            MLProject.OldStyleXamlLocalization = False
        Catch ex As Exception
            ' NOTE: we can't display a MessageBox here. It will hang unless there is a Microsoft environment message loop.
            Call ShowErrorAndCleanUp(ex, "Unhandled error updating old style XAML localization", True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Delegate signature for a method that takes an integer StringId and returns nothing.
    ''' </summary>
    Private Delegate Sub MarkDirtyDelegate(StringId As Integer)

    ''' <summary>
    ''' The explicit values fix the numeric codes at 0, 1 and 2, so integers stored or compared
    ''' against this enum stay the same if its members are reordered.
    ''' </summary>
    Private Enum enumUpdateSource As Integer
        OriginalText = 0
        TextForUpdate = 1
        Language = 2
    End Enum

End Class
