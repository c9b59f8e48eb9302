Imports System.Globalization

''' <summary>
''' List of every culture the system knows (neutral and specific, without the invariant culture),
''' sorted by display name and narrowed by the filter text, which matches the name or the tag.
''' SelectedIetfTag reads and sets the chosen culture; SelectedMyCulture wraps it for the project
''' code, or is Nothing when nothing is chosen.
''' </summary>
Friend Class ctlLanguageList2

    Public Event SelectionChanged As EventHandler

    ''' <summary>
    ''' Built on the first call to Cultures and then shared by every instance for the life of the
    ''' process; it is never rebuilt, so all lists show the same cultures in the same order.
    ''' </summary>
    Private Shared AllCultures As List(Of CultureInfo)
    ''' <summary>
    ''' Keeps the chosen tag apart from the list items, so a filter that hides the chosen culture
    ''' does not lose the choice; FillList selects that culture again when the filter shows it.
    ''' </summary>
    Private mSelectedIetfTag As String = ""
    ''' <summary>
    ''' True only while FillList rebuilds the items, so the selection events caused by Clear and by
    ''' selecting the item again are ignored by lvLanguages_SelectedIndexChanged.
    ''' </summary>
    Private mFilling As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' The column and label texts are set before the first fill, and again on every change of
        ' the UI language.
        ml_UpdateControls()
        FillList()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Shared Function Cultures() As List(Of CultureInfo)
        If AllCultures Is Nothing Then
            Dim List As New List(Of CultureInfo)
            For Each ci As CultureInfo In CultureInfo.GetCultures(CultureTypes.AllCultures)
                ' The invariant culture has an empty Name, so this check leaves it out.
                If ci.Name.Length > 0 Then
                    List.Add(ci)
                End If
            Next
            ' The order follows the display names at the time of the first call; a later change of
            ' UI culture does not sort the cached list again.
            List.Sort(Function(a, b) String.Compare(a.DisplayName, b.DisplayName, StringComparison.CurrentCultureIgnoreCase))
            AllCultures = List
        End If
        Return AllCultures
    End Function

    Private Sub FillList()
        Dim Filter As String = txtFilter.Text.Trim
        lvLanguages.BeginUpdate()
        mFilling = True
        Try
            lvLanguages.Items.Clear()
            For Each ci As CultureInfo In Cultures()
                ' An empty filter shows all cultures. The display name may match anywhere, the tag
                ' only at its start: with filter "de", "de-DE" is listed because of its tag, and
                ' any culture whose display name contains "de" is listed too.
                If Filter.Length = 0 OrElse _
                   ci.DisplayName.IndexOf(Filter, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse _
                   ci.Name.StartsWith(Filter, StringComparison.OrdinalIgnoreCase) Then
                    Dim Item As New ListViewItem(ci.DisplayName)
                    Item.SubItems.Add(ci.Name)
                    Item.Tag = ci
                    lvLanguages.Items.Add(Item)
                    If String.Equals(ci.Name, mSelectedIetfTag, StringComparison.OrdinalIgnoreCase) Then
                        Item.Selected = True
                    End If
                End If
            Next
        Finally
            mFilling = False
            lvLanguages.EndUpdate()
        End Try
        ' This runs after EndUpdate, so the list can scroll to the chosen culture.
        If lvLanguages.SelectedItems.Count > 0 Then
            lvLanguages.SelectedItems(0).EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' The tag of the chosen culture, e.g. "de-DE", or "" when nothing is chosen.
    ''' </summary>
    <System.ComponentModel.DefaultValue("")> _
    Public Property SelectedIetfTag() As String
        Get
            Return mSelectedIetfTag
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as "", which means no culture is chosen.
            If Value Is Nothing Then Value = ""
            mSelectedIetfTag = Value
            For Each Item As ListViewItem In lvLanguages.Items
                ' An item is selected when its tag equals the value, ignoring case; with "" no
                ' item matches.
                Item.Selected = String.Equals(CType(Item.Tag, CultureInfo).Name, Value, StringComparison.OrdinalIgnoreCase)
                If Item.Selected Then Item.EnsureVisible()
            Next
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SelectedCulture() As CultureInfo
        Get
            ' This reads the list, not mSelectedIetfTag, so it is Nothing while the chosen culture
            ' is hidden by the filter.
            If lvLanguages.SelectedItems.Count = 0 Then Return Nothing
            Return CType(lvLanguages.SelectedItems(0).Tag, CultureInfo)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SelectedMyCulture() As MyCultureInfo
        Get
            Dim ci As CultureInfo = SelectedCulture
            If ci Is Nothing Then Return Nothing
            ' Each read makes a new wrapper.
            Return New MyCultureInfo(ci)
        End Get
    End Property

    Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        FillList()
    End Sub

    Private Sub lvLanguages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvLanguages.SelectedIndexChanged
        ' Refilling the list keeps the choice; otherwise it follows the list.
        If mFilling Then Exit Sub
        If lvLanguages.SelectedItems.Count > 0 Then
            mSelectedIetfTag = CType(lvLanguages.SelectedItems(0).Tag, CultureInfo).Name
        Else
            mSelectedIetfTag = ""
        End If
        ' Raised for user changes and for changes through SelectedIetfTag, but never during
        ' FillList.
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        lblFilter.Text = ml_string(9130, "Filter:")
        colName.Text = ml_string(396, "Language")
        colTag.Text = ml_string(9131, "Tag")
    End Sub

    Private Sub ctlLanguageList2_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The shared event would otherwise keep a reference to this control after disposal.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
