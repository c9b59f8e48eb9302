Imports System.Windows.Forms

''' <summary>
''' The dialogs are driven as a user would: a timer, started before the modal dialog opens, runs one
''' step per tick inside the dialog's message loop (set controls, click a button, close a message).
''' </summary>
Public Class DialogTests

    Friend Shared Sub InitSettings()
        If GeneralSettings Is Nothing Then GeneralSettings = New GeneralOptions()
        If AddInSettings Is Nothing Then AddInSettings = New clsAddInSettings()
        If MultiLangRoot Is Nothing Then MultiLangRoot = AppDomain.CurrentDomain.BaseDirectory
        ' The dialogs open over the tool window; one that another test closed cannot own them.
        If controlToolWindow IsNot Nothing AndAlso controlToolWindow.IsDisposed Then controlToolWindow = Nothing
    End Sub

    ''' <summary>
    ''' Runs the steps one per tick; a step that returns False is tried again on the next tick.
    ''' The timer stops after the last step; after 10 seconds every window still open is closed so
    ''' that no test can hang.
    ''' </summary>
    Friend Shared Sub Drive(ParamArray Steps() As Func(Of Boolean))
        Dim Index As Integer = 0
        Dim Started As DateTime = DateTime.Now
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               If (DateTime.Now - Started).TotalSeconds < 10 Then
                                   If Steps(Index)() Then Index += 1
                                   If Index = Steps.Length Then T.Stop()
                               Else
                                   T.Stop()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       f.Close()
                                   Next
                               End If
                           End Sub
        T.Start()
    End Sub

    ''' <summary>Clicks a button after the current tick, so a modal message it opens does not block the timer.</summary>
    Friend Shared Function Click(ByVal Button As Button) As Boolean
        Button.BeginInvoke(New Action(AddressOf Button.PerformClick))
        Return True
    End Function

    ''' <summary>Closes the message box that is open; False while there is none yet.</summary>
    Private Shared Function CloseMessageBox(ByVal Dialog As Form) As Boolean
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f IsNot Dialog AndAlso f.Visible Then
                f.Close()
                Return True
            End If
        Next
        Return False
    End Function

    <Fact>
    Public Sub FilterDialogRefusesAPatternThatDoesNotParse()
        InitSettings()
        Using f As New frmHideByRegEx
            Dim OpenAfterBadPattern As Boolean = False
            Drive(Function() (f.Visible AndAlso SetText(f.cboPattern, "Debug\.(")) AndAlso Click(f.btOK),
                  Function() CloseMessageBox(f),
                  Function()
                      OpenAfterBadPattern = f.Visible
                      f.cboPattern.Text = "^\s*Debug\."
                      f.rbSelect.Checked = True
                      f.rbFullCodeLine.Checked = True
                      f.cbCaseSensitive.Checked = True
                      f.cbPrompt.Checked = False
                      Return Click(f.btOK)
                  End Function)
            Dim Pattern As String = Nothing
            Dim Action As enumFilterAction = enumFilterAction.faHide
            Dim CaseSensitive As Boolean = False
            Dim Prompted As Boolean = True
            Dim CompareTo As enumSearchOption = enumSearchOption.soStringOnly
            Dim Result = f.ShowFilterDialog(Pattern, Action, CaseSensitive, Prompted, CompareTo)

            Assert.True(OpenAfterBadPattern)
            Assert.Equal(DialogResult.OK, Result)
            Assert.Equal("^\s*Debug\.", Pattern)
            Assert.Equal(enumFilterAction.faSelect, Action)
            Assert.True(CaseSensitive)
            Assert.False(Prompted)
            Assert.Equal(enumSearchOption.soFullCodeLine, CompareTo)
        End Using
    End Sub

    Private Shared Function SetText(ByVal c As Control, ByVal Text As String) As Boolean
        c.Text = Text
        Return True
    End Function

    ''' <summary>A project as the dialogs see it: only its name is read.</summary>
    Private Shared Function NamedProject(ByVal Name As String) As clsProject
        Dim p = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(clsProject)), clsProject)
        p.ProjectName = Name
        Return p
    End Function

    <Fact>
    Public Sub RemoveLanguageOffersOneProjectOnlyWhenThereIsAChoice()
        InitSettings()
        Dim App = NamedProject("App"), Lib1 = NamedProject("Lib")

        ' Two active projects: the user limits the removal to the current one.
        Using f As New frmRemoveLanguage
            Drive(Function() f.Visible AndAlso Check(f.rbCurrentProject) AndAlso Click(f.btYes))
            Dim AllProjects As Boolean = True
            Assert.Equal(DialogResult.Yes, f.RemoveLanguage("German", New List(Of clsProject) From {App, Lib1}, App, AllProjects))
            Assert.False(AllProjects)
        End Using

        ' One active project (or none current): nothing to choose, the language goes everywhere.
        Using f As New frmRemoveLanguage
            Dim CanChoose As Boolean = True
            Drive(Function()
                      If Not f.Visible Then Return False
                      CanChoose = f.rbCurrentProject.Enabled
                      Return Click(f.btYes)
                  End Function)
            Dim AllProjects As Boolean = False
            Assert.Equal(DialogResult.Yes, f.RemoveLanguage("German", New List(Of clsProject) From {App}, App, AllProjects))
            Assert.False(CanChoose)
            Assert.True(AllProjects)
        End Using
    End Sub

    Private Shared Function Check(ByVal r As RadioButton) As Boolean
        r.Checked = True
        Return True
    End Function

End Class
