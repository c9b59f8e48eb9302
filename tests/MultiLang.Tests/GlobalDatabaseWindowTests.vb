Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Tools → View Global Database as VsHost runs it: the tool window's start-up opens the global
''' database the options name, and the window shows its languages, opens its Excel dialog and closes
''' again, leaving the main window usable.
''' </summary>
Public Class GlobalDatabaseWindowTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
    End Sub

    <Fact>
    Public Sub ViewGlobalDatabase_ShowsItsLanguagesOpensTheExcelDialogAndClosesLeavingTheMainWindowEnabled()
        Using Main As New VsHost.MainForm(mSession)
            Main.Show()
            Main.mnuToolsMultiLanguage.PerformClick()
            Dim Ctl As ctlToolWindow = Assert.IsType(Of ctlToolWindow)(Assert.Single(mSession.ShownToolWindows).Window)
            Assert.NotNull(gdb)
            Assert.Equal(Data.ConnectionState.Open, gdb.State)
            gdb.AddCultureInfoToGlobalDb(New Globalization.CultureInfo("de"))

            Dim LanguagesShown As Integer = -1, ExcelRequested As Boolean = False, ExcelDialogShown As Boolean = False
            Using Frm As New frmGlobalTranslations(), Driver As New Timer With {.Interval = 200}
                ' The user looks at the languages, opens the Excel dialog and cancels it, then leaves
                ' the window with its exit button. Any other dialog (an error) is dismissed.
                AddHandler Driver.Tick,
                    Sub()
                        For Each Dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso f IsNot Frm).ToList()
                            If TypeOf Dialog Is frmGlobalExcel Then
                                ExcelDialogShown = True
                                DirectCast(Dialog, frmGlobalExcel).btCancel.PerformClick()
                            Else
                                Dialog.DialogResult = DialogResult.Cancel
                            End If
                            Return
                        Next
                        If Not Frm.Visible Then Return
                        If Not ExcelRequested Then LanguagesShown = Frm.dgvLanguages.RowCount
                        Dim Button = If(ExcelRequested, Frm.tbbExitDialog, Frm.tbbExcel)
                        ExcelRequested = True
                        ' Clicked after this tick returns, so the timer keeps ticking while the Excel dialog runs.
                        Frm.BeginInvoke(Sub() GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Frm.tbMain, {New ToolBarButtonClickEventArgs(Button)}))
                    End Sub
                Driver.Start()
                Frm.ShowGlobalDatabase()
            End Using

            Assert.True(LanguagesShown >= 1)
            Assert.True(ExcelDialogShown)
            Assert.True(Main.Enabled)
            Main.Close()
        End Using
    End Sub
End Class
