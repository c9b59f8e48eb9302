Friend Class frmMultipleUsage2

    ' Resultat unserer Dialogbox
    Private mResponse As enumMultipleUsage

    Private mStringID As Integer            ' StringID, für die die Informationen gelten
    Private mEditedNode As clsLanguageGridRow  ' Bearbeiteter Knoten

    ''' <summary>
    ''' Zeigt einen Dialog an, der den Nutzer Fragt, was mit allen selben Strings passieren soll
    ''' In mResponse gibt es Auskunft.
    ''' </summary>
    ''' <param name="EditedNode">Der Node der Bearbeitet wurde.</param>
    ''' <param name="NodesForStringId">NodeInfo mit allen bekannten Nodes für die Bearbeitete StringId</param>
    ''' <param name="AllowPersistent">Übergebener Parameter auf Übernahme der Antwort erlaubt.</param>
    ''' <param name="TranslationRemoved">Übersetzung für die Bearbeitete Zelle gelöscht</param>
    ''' <param name="WhatWasEdited">Welcher Text wurde geändert</param>
    ''' <param name="NewText">Neuer Text für die Übersetzung wird eingefügt.</param>
    ''' <returns>enumMultipleUsage</returns>
    ''' <remarks></remarks>
    Friend Function ShowMultipleUsage(ByVal EditedNode As clsLanguageGridRow, _
                                      ByVal NodesForStringId As List(Of clsLanguageGridRow), _
                                      ByVal AllowPersistent As Boolean, _
                                      ByVal TranslationRemoved As Boolean, _
                                      ByVal WhatWasEdited As String, _
                                      ByVal NewText As String, _
                                      ByRef SelectedNodes As List(Of clsLanguageGridRow), _
                                      ByRef ApplyToAll As Boolean) _
                                      As enumMultipleUsage


        ' Wir merken uns die Aktuelle SringID und die Bearbeitete Zelle
        mStringID = EditedNode.StringId
        mEditedNode = EditedNode

        ' Den Bearbeiteten Text setzen wir direkt ein
        Me.lblNewText.Text = NewText
        Me.lblLanguage.Text = WhatWasEdited

        ' The checkbox is disabled in the designer and becomes usable only when the caller allows
        ' the answer to be reused.
        Me.cbApplyToAll.Enabled = AllowPersistent

        ' Text im Dialog an die Situation anpassen
        If TranslationRemoved Then
            Me.lblInfoLine1.Text = ml_string(1397, "The translation that you have removed is used at multiple locations in the project.")
            Me.lblInfoLine2.Text = ml_string(1398, "Should the translation be removed at all of these locations?")
            Me.lblNewTextCaption.Text = ml_string(1399, "Fallback text")
        Else
            Me.lblInfoLine1.Text = ml_string(143, "The string that you have edited is used at multiple locations in the project.")
            Me.lblInfoLine2.Text = ml_string(144, "Should the new text be used at all of these locations?")
            Me.lblNewTextCaption.Text = ml_string(1400, "New text")
        End If

        MultipleUsageNodes = New List(Of clsMultipleUsageItem)

        ' With a single node no dialog is shown: the result is muSingleUse, MultipleUsageNodes
        ' stays empty and the caller's ApplyToAll is left as passed in.
        If NodesForStringId.Count = 1 Then
            ' Es gibt nur diese eine Node, daher braucht nicht gefragt zu werden.
            mResponse = enumMultipleUsage.muSingleUse
        Else

            ' There is one item per node, in the order given, and the item for the edited node is
            ' marked through Equals.
            For Each Knoten As clsLanguageGridRow In NodesForStringId
                Me.MultipleUsageNodes.Add( _
                    New clsMultipleUsageItem(Knoten, Knoten.Equals(mEditedNode)))
            Next Knoten

            ' Detaching first means Clear empties only the binding source's own list, not a list
            ' that was bound to it before.
            Me.bsMultipleUsageItem.DataSource = Nothing
            Me.bsMultipleUsageItem.Clear()

            ' Im Anschluß aktivieren wir die Seite mit der Liste unserer Verwendungen
            Me.bsMultipleUsageItem.DataSource = Me.MultipleUsageNodes
            Me.dgvUsage.Refresh()
            ' The return value of ShowDialog is ignored. mResponse is set only by the button Click
            ' handlers, which run before the button's DialogResult closes the form.
            Me.ShowDialog(modGlobal.controlToolWindow)

            ' Wert merken
            ApplyToAll = Me.cbApplyToAll.Checked

            ' Wir brauchen keine neue Bindingsource, der Nutzer kann aus dieser
            ' selektieren.

        End If

        ' A new list is always returned. After muCancel it stays empty.
        SelectedNodes = New List(Of clsLanguageGridRow)

        Select Case mResponse
            Case enumMultipleUsage.muSingleUse, enumMultipleUsage.muHereOnly
                ' Nur die bearbeitete Zelle abspeichern
                SelectedNodes.Add(EditedNode)

            ' Every listed node is added, including the edited one.
            Case enumMultipleUsage.muEverywhere
                ' Liste aller Nodes
                For Each Knoten As clsMultipleUsageItem In Me.MultipleUsageNodes
                    SelectedNodes.Add(Knoten.Node)
                Next Knoten
            Case enumMultipleUsage.muSelectedLocations
                ' Alle Nodes mit ExtendedCheckboxValue = AlwaysTrue
                For Each Knoten As clsMultipleUsageItem In Me.MultipleUsageNodes
                    ' This is a flag test, so any ECBVal that has the AlwaysTrue bit set counts as
                    ' selected.
                    If CBool(Knoten.ECBVal And enumExtendedCheckboxValue.AlwaysTrue) Then
                        SelectedNodes.Add(Knoten.Node)
                    End If
                Next Knoten
        End Select

        ' Auswertung
        Return mResponse

    End Function

    Private MultipleUsageNodes As List(Of clsMultipleUsageItem)

    Public Event NodeClicked As NodeClickedEventHandler
    Public Delegate Sub NodeClickedEventHandler(Node As clsLanguageGridRow)


    ''' <summary>
    ''' Rückgabe auf alle Zellen überschreiben
    ''' </summary>
    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        mResponse = enumMultipleUsage.muEverywhere
    End Sub

    ''' <summary>
    ''' Nur die aktuelle Zelle überschreiben
    ''' </summary>
    Private Sub btSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSingle.Click
        mResponse = enumMultipleUsage.muHereOnly
    End Sub

    ''' <summary>
    ''' Nur Ausgewählte Zellen überschreiben
    ''' </summary>
    Private Sub btSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSelected.Click
        mResponse = enumMultipleUsage.muSelectedLocations
    End Sub

    ''' <summary>
    ''' Abbrechen an den Aufrufer weitergeben.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        mResponse = enumMultipleUsage.muCancel
    End Sub

    Private Sub dgvUsage_RowPrePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles dgvUsage.RowPrePaint
        Dim Node As clsMultipleUsageItem

        ' Errors are swallowed so a failure never escapes the paint cycle.
        Try
            If e.RowIndex >= 0 Then
                Node = TryCast(Me.dgvUsage.Rows(e.RowIndex).DataBoundItem, clsMultipleUsageItem)
                If Not Node Is Nothing Then
                    ' Only rows whose ECBVal equals AlwaysTrue exactly are shaded. Label4 tells
                    ' the user that the grey row is the edited location.
                    If Node.ECBVal = enumExtendedCheckboxValue.AlwaysTrue Then
                        Me.dgvUsage.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Gainsboro
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' This raises NodeClicked with the grid row behind the current line, so a listener can follow
    ''' the user's selection. It can also fire while the list is being bound.
    ''' </summary>
    Private Sub dgvUsage_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvUsage.SelectionChanged
        Dim Node As clsMultipleUsageItem

        Try
            If Not Me.dgvUsage.CurrentRow Is Nothing Then
                Node = CType(Me.dgvUsage.CurrentRow.DataBoundItem, clsMultipleUsageItem)

                RaiseEvent NodeClicked(Node.Node)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()

        Me.Text = ml_string(65, "Multi-Language")

        btAll.Text = ml_string(1152, "Apply to all")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
        btSelected.Text = ml_string(1153, "Apply to selected texts")
        btSingle.Text = ml_string(1151, "Apply to edited text only")
        cbApplyToAll.Text = ml_string(148, "Apply to all strings affected by this operation")
        colComponent.HeaderText = ml_string(190, "Component")
        colLocation.HeaderText = ml_string(1156, "Location")
        colProject.HeaderText = ml_string(1610, "Project")
        colType.HeaderText = ml_string(1155, "Type")
        DataGridViewTextBoxColumn1.HeaderText = ml_string(1155, "Type")
        DataGridViewTextBoxColumn2.HeaderText = ml_string(190, "Component")
        DataGridViewTextBoxColumn3.HeaderText = ml_string(1156, "Location")
        Label1.Text = ml_string(142, "String is used repeatedly")
        Label4.Text = ml_string(147, "Locations where the string is used. (Edited location with grey background).")
        lblInfoLine1.Text = ml_string(143, "The string that you have edited is used at multiple locations in the project.")
        lblInfoLine2.Text = ml_string(144, "Should the new text be used at all of these locations?")
        lblLanguageCaption.Text = ml_string(1154, "Edited:")
        lblNewTextCaption.Text = ml_string(1150, "New text:")

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ml_UpdateControls()

        ' The designer leaves HelpNamespace empty, so the help file is taken from the add-in
        ' settings at runtime.
        Me.HelpProvider1.HelpNamespace = modGlobal.AddInSettings.HelpFileName
        ' The handler re-applies all captions when the UI language changes. It is removed again on
        ' Disposed.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub frmMultipleUsage2_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
