' Part of the Visual Studio stand-in (VsHost): the Tools > Options dialog for the package's pages (its
' ProvideOptionPage attributes): each page (GetDialogPage) in a property grid; OK applies and saves the
' pages that were shown, Cancel puts back their stored values.
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell

Public Class OptionsForm

    Private ReadOnly mSession As HostSession
    Private ReadOnly mShown As New List(Of DialogPage)

    Public Sub New(session As HostSession, selectPageType As Type)
        InitializeComponent()
        mSession = session
        For Each page In session.OptionPages()
            Dim category = tvPages.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Text = page.CategoryName)
            If category Is Nothing Then category = tvPages.Nodes.Add(page.CategoryName)
            Dim node = category.Nodes.Add(page.PageName)
            node.Tag = page.PageType
            If page.PageType Is selectPageType OrElse (selectPageType Is Nothing AndAlso tvPages.SelectedNode Is Nothing) Then tvPages.SelectedNode = node
        Next
        tvPages.ExpandAll()
    End Sub

    Private Sub tvPages_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvPages.AfterSelect
        Dim pageType = TryCast(e.Node.Tag, Type)
        If pageType Is Nothing Then Return
        Dim page = mSession.Package.GetDialogPage(pageType)
        If Not mShown.Contains(page) Then mShown.Add(page)
        pgPage.SelectedObject = page
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        For Each page In mShown
            If Not page.ApplyFromHost() Then Return
        Next
        DialogResult = DialogResult.OK
    End Sub

    Private Sub OptionsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult <> DialogResult.OK Then
            For Each page In mShown
                page.CancelFromHost()
            Next
        End If
    End Sub

End Class
