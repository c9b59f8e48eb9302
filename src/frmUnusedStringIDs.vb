' Lets the user pick and delete string IDs that no scanned project uses. ShowUnusedIDs builds the
' grid's list from the used-ID map it is given and then shows the form modally. btDelete_Click
' removes the checked entries from their translation stores, records each one in mRemoved and
' drops its row. Once the dialog closes, RemoveReferencesToRemovedIDs clears those IDs from the
' global tree grids, and the return value depends only on whether anything was deleted. The
' selection buttons only change the check state of the rows.
Option Explicit On

Imports System.Windows.Forms
Imports MlRuntime.MlRuntime

Friend Class frmUnusedStringIDs

    Private Enum enumCheckBoxImages
        cbiChecked = 0
        cbiUnchecked = 1
    End Enum

    Private Enum enumUpDownImages
        imageUp = 0
        imageDown = 1
    End Enum

    ''' <summary>
    ''' Pairs a deleted ID with its store, because the same numeric ID can exist in several stores
    ''' and a later match must check both.
    ''' </summary>
    Private Class UnusedID
        Public TransStore As ITranslationStore
        Public StringID As Integer
        Public Sub New(ByVal ts As ITranslationStore, ByVal id As Integer)
            TransStore = ts
            StringID = id
        End Sub
    End Class

#Region "Variables"
    ''' <summary>
    ''' Set by ShowUnusedIDs and used by btDelete_Click to reach each store's projects; its keys are
    ''' every store that gets put into bulk mode.
    ''' </summary>
    Private mMapOfUsedIDs As Dictionary(Of ITranslationStore, UsedIDsInStore)
    ''' <summary>
    ''' Filled by btDelete_Click and read after the dialog closes; it starts empty on each
    ''' ShowUnusedIDs call.
    ''' </summary>
    Private mRemoved As List(Of UnusedID)
    Private mBlTranslations As SortableBindingList(Of clsBooleanAndTranslation)
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs once here for the first captions, then again on every LanguageChanged until the
        ' form is disposed.
        ml_UpdateControls()

        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        AddHandler LanguageChanged, AddressOf ml_UpdateControls

    End Sub
#End Region

#Region "Interface Methods"
    ''' <summary>
    ''' The map has one entry per store, and UsedIDs is indexed by string ID to say whether that ID
    ''' is referenced.
    ''' </summary>
    Public Function ShowUnusedIDs(ByVal MapOfUsedIDs As Dictionary(Of ITranslationStore, UsedIDsInStore)) As DialogResult
        mMapOfUsedIDs = MapOfUsedIDs
        mRemoved = New List(Of UnusedID)()
        mBlTranslations = New SortableBindingList(Of clsBooleanAndTranslation)

        For Each uiis As UsedIDsInStore In MapOfUsedIDs.Values
            ' A store with no projects has no language tag to list translations for, so it is only
            ' logged and skipped.
            If uiis.ProjectList.Count > 0 Then
                Dim iso As String
                ' Only the first project's tag is used, so all projects sharing a store are listed
                ' in that project's language.
                iso = uiis.ProjectList(0).OriginalIetfTag
                Dim ts As ITranslationStore = uiis.TransStore
                Dim trColl As ICollection(Of ITranslation)
                trColl = ts.TranslationsForLang(iso, ITranslationStore.SortTranslations.stStringIDAscending)
                Dim projectNames As String = ""
                ' Builds a comma list, for example projects "A" and "B" give "A,B", which is shown
                ' on every row from this store.
                For Each p As clsProject In uiis.ProjectList
                    If projectNames.Length = 0 Then
                        projectNames = p.ProjectName
                    Else
                        projectNames &= "," & p.ProjectName
                    End If
                Next
                For Each tr As ITranslation In trColl
                    If Not uiis.UsedIDs(tr.ID) Then
                        mBlTranslations.Add(New clsBooleanAndTranslation(tr, ts, projectNames))
                    End If
                Next
            Else
                Log("ShowUnusedIDs: uiis.ProjectList.Count == 0")
            End If
        Next

        dgvStrings.AutoGenerateColumns = False
        dgvStrings.DataSource = mBlTranslations
        dgvStrings.Sort(colStringID, System.ComponentModel.ListSortDirection.Ascending)

        ' The dialog's own result is discarded below; closing by any means leads to the same
        ' cleanup.
        ShowUnusedIDs = Me.ShowDialog(controlToolWindow)

        ' Cleanup has to run after the dialog closes, so the grids are updated once for all
        ' deletions made in this session.
        RemoveReferencesToRemovedIDs(mRemoved)
        ' OK means at least one ID was deleted, so the caller knows something changed.
        If mRemoved.Count = 0 Then
            ShowUnusedIDs = System.Windows.Forms.DialogResult.Cancel
        Else
            ShowUnusedIDs = System.Windows.Forms.DialogResult.OK
        End If

    End Function
#End Region

    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDelete.Click

        Try
            ' Avoid 100000 events for every single change
            For Each ts In mMapOfUsedIDs.Keys
                ts.BulkUpdate = True
            Next

            ' Walks backwards so that RemoveAt(iRow) only shifts rows already visited; going
            ' forwards would skip the row after each removal.
            For iRow As Integer = mBlTranslations.Count - 1 To 0 Step -1
                Dim bt As clsBooleanAndTranslation = mBlTranslations(iRow)
                If bt.Selected Then
                    Dim stringID As Integer = bt.ID
                    Dim ts = bt.TranslationStore

                    ' Clean the SourceScanResults from these values
                    If AddInSettings.CacheAdditionalInformation Then
                        ' Every project sharing the store gets its cached scan rows cleared and is
                        ' saved again, so no cached row keeps pointing at the deleted ID.
                        Dim lts As UsedIDsInStore = mMapOfUsedIDs(bt.TranslationStore)
                        For Each p As clsProject In lts.ProjectList
                            Dim rows = CType(p.GetSourceScanResults().Select("StringID = " & stringID), SourceScanResultsCache.SourceScanResultsRow())
                            For ind As Integer = 0 To rows.Length - 1
                                rows(ind).SetStringIDNull()
                            Next
                            p.SaveSourceScanResults()
                        Next
                    End If

                    ' Remove the StringId from the string table
                    Dim stringIdEntry = ts.GetStringID(stringID)
                    ' If the store no longer holds the ID, removal is skipped, but the ID is still
                    ' recorded and its row dropped.
                    If stringIdEntry IsNot Nothing Then
                        ts.RemoveStringID(stringIdEntry)
                    End If

                    ' Keep track of what we have removed so that we can remove references to it later
                    mRemoved.Add(New UnusedID(ts, stringID))

                    ' We make the project dirty as the already on file translations need to be deleted
                    For Each p In mMapOfUsedIDs(bt.TranslationStore).ProjectList
                        ' Marking the project and each of its languages dirty makes the
                        ' translations already on file get rewritten without the deleted ID.
                        p.Dirty = True
                        For Each pl As MyCultureInfo In p.Languages
                            pl.Dirty = True
                        Next
                    Next

                    ' Remove this from the list
                    mBlTranslations.RemoveAt(iRow)
                End If
            Next
            ' Runs only when every selected row was processed; after an exception the grid keeps
            ' whatever rows were already removed.
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim fError = New frmError
            fError.ShowError(ex, "Unhandled error")
        Finally
            ' Ends the bulk mode set at the start, whether or not every selected row was handled.
            For Each ts In mMapOfUsedIDs.Keys
                ts.BulkUpdate = False
            Next
        End Try
    End Sub

    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                ' Refresh below repaints the grid so the changed check states show.
                bt.Selected = True
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim fError = New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                bt.Selected = False
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim fError = New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInvert.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                bt.Selected = Not bt.Selected
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim fError = New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

#Region "Language handling"

    ''' <summary>
    ''' Overridable and re-run on LanguageChanged, so every caption follows the current UI language;
    ''' each text comes from a numbered string with an English default.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(494, "Unused String IDs")
        btAll.Text = ml_string(123, "All")
        btClose.Text = ml_string(63, "Close")
        btDelete.Text = ml_string(493, "Delete selected String IDs")
        btHelp.Text = ml_string(44, "Help")
        btInvert.Text = ml_string(125, "Invert")
        btNone.Text = ml_string(124, "None")
        colStringID.HeaderText = ml_string(1172, "String ID")
        colText.HeaderText = ml_string(984, "Text")
        lblTitle.Text = ml_string(492, "Delete unused String IDs")
        Projects.HeaderText = ml_string(1606, "Projects")

    End Sub

#End Region

#Region "Event handlers"

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim fError = New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub frmUnusedStringIDs_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches the handler added in the constructor, so a disposed form no longer gets
        ' LanguageChanged calls.
        RemoveHandler LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub RemoveReferencesToRemovedIDs(ByVal lr As List(Of UnusedID))
        Dim rows As New List(Of clsLanguageGridRow)()
        ' Gathers rows from all three global tree grids into one list, so a deleted ID is cleared
        ' wherever it appears.
        GetTranslatableNodes(tgvControlsGlobal.Nodes, rows)
        GetTranslatableNodes(tgvSourceGlobal.Nodes, rows)
        GetTranslatableNodes(tgvResourcesGlobal.Nodes, rows)

        For Each r As clsLanguageGridRow In rows
            ' Only rows that pass IsNotEnabled and still hold an ID (not -1) are checked against
            ' the removed list.
            If IsNotEnabled(r.NodeType) AndAlso r.StringId <> -1 Then
                Dim ts As ITranslationStore = r.MLProject.TranslationStore
                For Each uid As UnusedID In lr
                    ' Stores are compared by reference, so with (storeA, 42) removed, a storeA row
                    ' with 42 is reset to -1 and repainted while a storeB row with 42 stays as it
                    ' is.
                    If uid.TransStore Is ts Then
                        If uid.StringID = r.StringId Then
                            r.StringId = -1
                            r.InvalidateRow()
                        End If
                    End If
                Next
            End If
        Next
    End Sub
#End Region


End Class
