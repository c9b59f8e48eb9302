Imports System.IO
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>What the tests that work on a copy of a solution share.</summary>
Friend Module HostDriver

    ''' <summary>Copies a folder of the repository (given from its root) with all its files into Target.</summary>
    Friend Sub CopyFromRepository(ByVal RelativePath As String, ByVal Target As String)
        Dim Source As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../..", RelativePath))
        For Each f In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Dim FileTarget = Path.Combine(Target, f.Substring(Source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(FileTarget))
            File.Copy(f, FileTarget)
        Next
    End Sub

    ''' <summary>
    ''' Shows VsHost's main window and opens the tool window (Options runs before). Until the main window
    ''' is disposed, each modal dialog goes to Answer first; one it leaves (False) is accepted as Enter would.
    ''' </summary>
    Friend Function OpenToolWindow(ByVal Session As VsHost.HostSession, ByVal Main As VsHost.MainForm, ByVal Answer As Func(Of Form, Boolean), Optional ByVal Options As Action = Nothing) As ctlToolWindow
        Dim Answerer As New Timer With {.Interval = 200}
        AddHandler Answerer.Tick, Sub()
                                      For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                                          If Answer(Dialog) Then
                                          ElseIf Dialog.AcceptButton IsNot Nothing Then
                                              Dialog.AcceptButton.PerformClick()
                                          Else
                                              Dialog.DialogResult = DialogResult.OK
                                          End If
                                      Next
                                  End Sub
        ' Disposed, not FormClosed: a test that fails before it closes the window must not leave the
        ' timer answering the dialogs of the tests after it.
        AddHandler Main.Disposed, Sub() Answerer.Dispose()
        Answerer.Start()
        Main.Show()
        If Options IsNot Nothing Then Options()
        Main.mnuToolsMultiLanguage.PerformClick()
        Return Assert.IsType(Of ctlToolWindow)(Assert.Single(Session.ShownToolWindows).Window)
    End Function

    ''' <summary>Picks IetfTag in frmAddLanguage and presses OK (True); any other dialog is left (False).</summary>
    Friend Function ChooseLanguage(ByVal Dialog As Form, ByVal IetfTag As String) As Boolean
        Dim AddLanguage = TryCast(Dialog, frmAddLanguage)
        If AddLanguage Is Nothing Then Return False
        AddLanguage.LocaleList.SelectedIetfTag = IetfTag
        AddLanguage.BeginInvoke(New Action(AddressOf AddLanguage.cmdOK.PerformClick))
        Return True
    End Function

    ''' <summary>Every row under Nodes, the rows of collapsed nodes included.</summary>
    Friend Function AllRows(ByVal Nodes As TreeGridNodeCollection) As List(Of clsLanguageGridRow)
        Dim Rows As New List(Of clsLanguageGridRow)
        For Each Node As clsLanguageGridRow In Nodes
            Rows.Add(Node)
            Rows.AddRange(AllRows(Node.Nodes))
        Next
        Return Rows
    End Function

    ''' <summary>Opens a toolbar menu (its opening handler picks the project it acts on), chooses an item and closes the menu.</summary>
    Friend Sub ChooseAndClose(ByVal Menu As ToolStripDropDownItem, ByVal Item As ToolStripItem)
        Menu.ShowDropDown()
        Item.PerformClick()
        Menu.HideDropDown()
    End Sub
End Module

''' <summary>
''' A test class's copy of a folder of the repository (given from its root) in a temporary folder, with a VsHost
''' session on its solution; both go on Dispose.
''' </summary>
Public MustInherit Class SolutionCopyFixture
    Implements IDisposable

    Protected ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Me.GetType().Name & "-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly mSession As VsHost.HostSession

    Protected Sub New(ByVal RelativePath As String, ByVal Solution As String)
        CopyFromRepository(RelativePath, mFolder)
        mSession = New VsHost.HostSession(Path.Combine(mFolder, Solution))
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        mSession.Dispose()
        Directory.Delete(mFolder, True)
    End Sub
End Class
