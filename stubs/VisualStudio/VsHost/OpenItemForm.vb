' Part of the Visual Studio stand-in (VsHost): File > Open Item, the host's small Solution Explorer: the
' solution's project items with a file, opened in the designer view (a form's designer) or the code view.
Imports System.Windows.Forms

Public Class OpenItemForm

    ''' <summary>The item chosen, and the view it opens in (EnvDTE.Constants.vsViewKindDesigner or vsViewKindCode).</summary>
    Public Property SelectedItem As EnvDTE.ProjectItem
    Public Property ViewKind As String

    Private ReadOnly mItems As New List(Of EnvDTE.ProjectItem)

    Public Sub New(projects As IEnumerable(Of ProjectStandIn))
        InitializeComponent()
        For Each Project As EnvDTE.Project In projects
            If Project.ProjectItems IsNot Nothing Then AddItems(Project.Name, Project.ProjectItems)
        Next
    End Sub

    Private Sub AddItems(path As String, items As EnvDTE.ProjectItems)
        For Each Item As EnvDTE.ProjectItem In items
            If Item.SubProject Is Nothing AndAlso Item.Kind <> EnvDTE.Constants.vsProjectItemKindPhysicalFolder Then
                mItems.Add(Item)
                lstItems.Items.Add(path & "\" & Item.Name)
            End If
            If Item.ProjectItems IsNot Nothing Then AddItems(path & "\" & Item.Name, Item.ProjectItems)
        Next
    End Sub

    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged
        btnDesigner.Enabled = lstItems.SelectedIndex >= 0
        btnCode.Enabled = lstItems.SelectedIndex >= 0
    End Sub

    Private Sub btnDesigner_Click(sender As Object, e As EventArgs) Handles btnDesigner.Click
        Choose(EnvDTE.Constants.vsViewKindDesigner)
    End Sub

    Private Sub btnCode_Click(sender As Object, e As EventArgs) Handles btnCode.Click
        Choose(EnvDTE.Constants.vsViewKindCode)
    End Sub

    Private Sub Choose(kind As String)
        SelectedItem = mItems(lstItems.SelectedIndex)
        ViewKind = kind
        DialogResult = DialogResult.OK
    End Sub

End Class
