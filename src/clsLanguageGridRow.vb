' Represents one row of the virtual language tree grid, tied to a project, an optional source file
' and an associated parser object. The node type drives the row's check-box image, whether it may
' be hidden and which tooltip text PrePaint builds; PrePaint needs the row to be attached to a
' grid at its virtual index. Visibility is combined from three hide flags, a pending flag and the
' enabled state, and every setter that touches them recomputes the base IsHidden with the same
' formula. Shared comparers sort rows by sort key, name, relative path or inner text position.
Option Strict On
Imports TreeGridViewVirtual

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
''' Grid row for languages.
''' </summary>
Friend Class clsLanguageGridRow
  Inherits TreeGridNode

  ''' <summary>
  ''' Changed only through the NodeType property, even in the constructor, so the image and hidden
  ''' state stay in step with it.
  ''' </summary>
  Private mNodeType As enumNodeType = enumNodeType.ntUndefined
  ''' <summary>
  ''' Stays -1 until an ID is assigned; changes go through StringId so the project's ID index learns
  ''' the old value.
  ''' </summary>
  Private mStringID As Integer = -1
  Private mOriginalText As String = ""
  Protected mAssociatedObject As Object = Nothing
  Private mSortKey As String = "" 'vermutlich nicht notwendig
  Private mName As String = ""
  Private mComponentName As String
  Private mRelativeName As String
  Private mFullName As String = ""
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <remarks>Reference to project. Don't use inside class to get project, use MLProject instead</remarks>
    Protected mProject As clsProject
  Private mTextForUpdate As String

  Private mOnSameLine As List(Of clsLanguageGridRow) = Nothing 'vermutlich nicht notwendig
  Private mIsVerbatim As Boolean = False  'Master
  ''' <summary>
  ''' Kept in step with mOriginalText only by the OriginalText setter.
  ''' </summary>
  Private mContainsLineBreak As Boolean = False
  Private mComment As String = ""         'Master

  ''' <summary>
  ''' The three IsHidden* flags record why a row is hidden, and mNodeHiddenPending defers hiding
  ''' while the grid is live; the effective state is written to MyBase.IsHidden.
  ''' </summary>
  Private mNodeHiddenPending As Boolean = False
  Private mNodeIsHidden As Boolean = False
  Private mNodeIsHiddenString As Boolean = False
  Private mNodeIsHiddenBlock As Boolean = False

  Private mTextIsDuplicate_CI As Boolean = False
  Private mTextIsDuplicate_CS As Boolean = False

    Public Property TextForOnlineTranslation As String = Nothing
    Public Property EscapesForOnlineTranslation As MatchCollection = Nothing
    Public Property AspNetCoreResx As Boolean = False
    Public Property ClassName As String = Nothing

    ''' <summary>
    ''' Either passed in or looked up by component name in the constructor; read-only from outside
    ''' through File.
    ''' </summary>
    Private mFile As clsFile

  ''' <summary>
  ''' Initialisiert neue Node.
  ''' </summary>
  Public Sub New(ByVal NType As enumNodeType, ByVal Project As clsProject, ByVal [Name] As String, ByVal ComponentName As String, ByVal FileObject As clsFile, ByVal AssociatedObject As Object)
    MyBase.New()
    ' Assigned through the property so the check-box image is set; all hide flags are still False
    ' here, so the row starts visible.
    Me.NodeType = NType
    mProject = Project
    mFile = FileObject
    mName = [Name]
    mSortKey = [Name]
    mFullName = [Name]
    mComponentName = ComponentName
    mAssociatedObject = AssociatedObject
    ' Project rows keep their passed name and get no file lookup or relative name.
    If Me.NodeType <> enumNodeType.ntProject Then
      If mFile Is Nothing Then
        ' Without a file, look it up in the project's forms and controls by the component's
        ' internal name.
        If MLProject IsNot Nothing Then
          mFile = MLProject.FormsAndControls.Files.FindByInternalName(mComponentName)
        End If
      End If
      ' When no file is found, the component name is used as the relative name.
      If mFile Is Nothing Then
        mRelativeName = mComponentName
      Else
        mRelativeName = mFile.RelativePath
      End If
      ' Undefined rows show their relative path as Name, for example the RelativePath of a file
      ' found by the lookup above.
      If Me.NodeType = enumNodeType.ntUndefined Then
        mName = mRelativeName
      End If
    End If
  End Sub

  ''' <summary>
  ''' Eindeutige Stringnummer
  ''' </summary>
  Public Property StringId() As Integer
    Get
      StringId = mStringID
    End Get
    Set(ByVal Value As Integer)
      ' Only a real change updates the index, and the old ID is passed along; setting the same
      ' value again does nothing. A change needs mProject to be set.
      If Value <> mStringID Then
        Dim OldStringId As Integer = mStringID
        mStringID = Value
        mProject.AddToStringIDIndex(Me, OldStringId)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Ursprünglicher Text. Aus der Datei geholt.
  ''' </summary>
  ''' <remarks>OriginalText ist etwas irreführend, da es immer der letzte Text ist, der aus der 
  ''' Quelle (Form, Module, ...) kommt, vorausgesetzt er wird überhaupt eingelesen.</remarks>
  Public Property OriginalText() As String
    Get
      OriginalText = mOriginalText
    End Get
    Set(ByVal Value As String)
      ' Nothing is stored as an empty string, so the getter never returns Nothing.
      If Value Is Nothing Then
        mOriginalText = ""
        mContainsLineBreak = False
      Else
        mOriginalText = Value
        ' Any CR or LF counts: "a" & vbLf & "b" gives True, a string with neither gives False.
        mContainsLineBreak = (mOriginalText.IndexOfAny(vbCrLf.ToCharArray) >= 0)
      End If
    End Set
  End Property

  Public Property TextForUpdate() As String
    Get
      Return mTextForUpdate
    End Get
    Set(ByVal value As String)
      mTextForUpdate = value
    End Set
  End Property

  Public Property NodeType() As enumNodeType
    Get
      Return mNodeType
    End Get
    Set(value As enumNodeType)
      mNodeType = value
      ' Only translatable types change the image; other types keep whatever ImageIndex they
      ' already had.
      If IsTranslatable(mNodeType) Then
        ' Required is tested first, so it takes precedence over enabled.
        If IsRequired(mNodeType) Then
          ImageIndex = enumToolbarImages.tiCheckedDisabled
        ElseIf IsEnabled(mNodeType) Then
          ImageIndex = enumToolbarImages.tiChecked
        Else
          ImageIndex = enumToolbarImages.tiUnchecked
        End If
      End If
      ' Hidden only when nothing is pending, the type is not enabled and at least one hide flag is
      ' set. For example, a disabled row with IsHiddenString True and no pending hide is hidden;
      ' the same row is shown once its type is enabled.
      MyBase.IsHidden = Not mNodeHiddenPending AndAlso
        Not IsEnabled(mNodeType) AndAlso (mNodeIsHiddenString OrElse mNodeIsHidden OrElse mNodeIsHiddenBlock)
    End Set
  End Property

  Public Property AssociatedObject() As Object
    Get
      AssociatedObject = mAssociatedObject
    End Get
    Set(ByVal Value As Object)
      mAssociatedObject = Value
    End Set
  End Property

  ''' <summary>
  ''' Sort key is immutable.
  ''' For parser elements it must be initialized to the value in TextAsName.
  ''' For others it can be initialized in any way.
  ''' </summary>
  Public Property SortKey() As String
    Get
      SortKey = mSortKey
    End Get
    Set(ByVal Value As String)
      mSortKey = Value
    End Set
  End Property

  ''' <summary>
  ''' Kurzer Name
  ''' </summary>
  Public Property Name() As String
    Get
      Name = mName
    End Get
    Set(ByVal Value As String)
      mName = Value
    End Set
  End Property

  ''' <summary>
  ''' Voller Name der Eigenschaft im Aufrufmodus.
  ''' </summary>
  Public Property FullName() As String
    Get
      FullName = mFullName
    End Get
    Set(ByVal Value As String)
      mFullName = Value
    End Set
  End Property

  ''' <summary>
  ''' Komponente, die den String enthält.
  ''' </summary>
  Public Property ComponentName() As String
    Get
      Return mComponentName
    End Get
    Set(ByVal Value As String)
      mComponentName = Value
    End Set
  End Property

  ''' <summary>
  ''' Returns the relative path, if a file is assigned.
  ''' Otherwize returns the ComponentName, which should be the relative path.
  ''' </summary>
  Public ReadOnly Property RelativeComponentName As String
    Get
      ' Evaluated on each read, so it follows later changes to ComponentName while no file is set.
      If File Is Nothing Then
        RelativeComponentName = mComponentName
      Else
        RelativeComponentName = File.RelativePath
      End If
    End Get
  End Property

  Public Property IsVerbatim As Boolean
    Get
      Return mIsVerbatim
    End Get
    Set(value As Boolean)
      mIsVerbatim = value
    End Set
  End Property

  ''' <summary>
  ''' Sets or returns whether this element's text is a duplicate translation.
  ''' </summary>
  ''' <value>True, if the culture for the view is specific, the language case-
  ''' insensitive duplicate check is on, and this text is one of two or more translations
  ''' that differ only in case. False, otherwise.</value>
  ''' <returns>True or False.</returns>
  Public Property TextIsDuplicate_CI() As Boolean
    Get
      Return mTextIsDuplicate_CI
    End Get
    Set(ByVal Value As Boolean)
      ' Repaints only on a real change, so repeated duplicate checks do not invalidate rows
      ' needlessly.
      If mTextIsDuplicate_CI <> Value Then
        mTextIsDuplicate_CI = Value
        InvalidateRow()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Sets or returns whether this element's text is a duplicate translation.
  ''' </summary>
  ''' <value>True if the culture for the view is invariant or a specific
  ''' language, the language case-sensitive duplicate check is on, and this text
  ''' is one of two or more translations which differ by case only. False,
  ''' otherwise.</value>
  ''' <returns>True or Flase.</returns>
  Public Property TextIsDuplicate_CS() As Boolean
    Get
      Return mTextIsDuplicate_CS
    End Get
    Set(ByVal Value As Boolean)
      ' Same change-only invalidation as TextIsDuplicate_CI.
      If mTextIsDuplicate_CS <> Value Then
        mTextIsDuplicate_CS = Value
        InvalidateRow()
      End If
    End Set
  End Property

  Public Property Comment() As String
    Get
      Comment = mComment
    End Get
    Set(ByVal Value As String)
      mComment = Value
    End Set
  End Property

  Public ReadOnly Property ContainsLineBreak() As Boolean
    Get
      ContainsLineBreak = mContainsLineBreak
    End Get
  End Property

  Public Property OnSameLine() As List(Of clsLanguageGridRow)
    Get
      Return mOnSameLine
    End Get
    Set(ByVal Value As List(Of clsLanguageGridRow))
      mOnSameLine = Value
    End Set
  End Property

  Public ReadOnly Property MLProject() As clsProject
    Get
      Return mProject
    End Get
  End Property

  Public Property Enabled() As Boolean
    Get
      ' Enabled has no field of its own: it is derived from the node type on each read and set
      ' through ModifyEnabled on the node type.
      Return IsEnabled(NodeType)
    End Get
    Set(value As Boolean)
      ModifyEnabled(NodeType, value)
    End Set
  End Property

  Public Property HiddenPending() As Boolean
    Get
      Return mNodeHiddenPending
    End Get
    Set(value As Boolean)
      mNodeHiddenPending = value
      ' Clearing the pending flag is what finally applies a deferred hide, using the same formula
      ' as the NodeType setter.
      MyBase.IsHidden = Not mNodeHiddenPending AndAlso
          Not IsEnabled(mNodeType) AndAlso (mNodeIsHiddenString OrElse mNodeIsHidden OrElse mNodeIsHiddenBlock)
    End Set
  End Property

  Public Overrides Property IsHidden() As Boolean
    Get
      ' Returns the stored flag only, not the combined state held in MyBase.IsHidden.
      Return mNodeIsHidden
    End Get
    Set(value As Boolean)
      mNodeIsHidden = value
      ' With a live grid that is not suspended for renumbering, a hide is only marked pending, so
      ' MyBase.IsHidden stays False until HiddenPending is cleared; setting True on a disabled row
      ' therefore keeps it visible for now. Without a grid, or while renumbering is suspended, the
      ' hide applies at once.
      mNodeHiddenPending = If(_grid Is Nothing OrElse _grid.RenumberingSuspended, False, value)
      MyBase.IsHidden = Not mNodeHiddenPending AndAlso
          Not IsEnabled(mNodeType) AndAlso (mNodeIsHiddenString OrElse mNodeIsHidden OrElse mNodeIsHiddenBlock)
    End Set
  End Property

  Public Property IsHiddenString() As Boolean
    Get
      Return mNodeIsHiddenString
    End Get
    Set(value As Boolean)
      mNodeIsHiddenString = value
      ' Same deferral as IsHidden: with a live grid the new value also becomes the pending flag.
      mNodeHiddenPending = If(_grid Is Nothing OrElse _grid.RenumberingSuspended, False, value)
      MyBase.IsHidden = Not mNodeHiddenPending AndAlso
          Not IsEnabled(mNodeType) AndAlso (mNodeIsHiddenString OrElse mNodeIsHidden OrElse mNodeIsHiddenBlock)
    End Set
  End Property

  Public Property IsHiddenBlock() As Boolean
    Get
      Return mNodeIsHiddenBlock
    End Get
    Set(value As Boolean)
      mNodeIsHiddenBlock = value
      mNodeHiddenPending = If(_grid Is Nothing OrElse _grid.RenumberingSuspended, False, value)
      MyBase.IsHidden = Not mNodeHiddenPending AndAlso
          Not IsEnabled(mNodeType) AndAlso (mNodeIsHiddenString OrElse mNodeIsHidden OrElse mNodeIsHiddenBlock)
    End Set
  End Property

  Public ReadOnly Property File As clsFile
    Get
      Return mFile
    End Get
  End Property

  ''' <summary>
  ''' Builds the tooltips for cell 1 (action hints plus where the text comes from) and cell 0
  ''' (hide-symbol hints) from the node type, hidden state and enabled state. It reads _grid and
  ''' mVirtualIndex, so the row must be attached to a grid.
  ''' </summary>
  Public Sub PrePaint()
    Dim IsIgnoredModule As Boolean = mProject.ProjectInfo.IsIgnoredModule(ComponentName)
    Dim StrB As New StringBuilder

    ' A hidden row is offered unhiding, a visible disabled row is offered hiding, and an enabled
    ' row only gets the disable hint.
    If IsTranslatable(mNodeType) Then
      If IsHidden Then
        StrB.AppendLine(ml_string(1648, "Click on check box to enable translation of this text (Space)"))
        StrB.AppendLine(ml_string(1649, "Click on moon symbol to unhide the text (Shift+Space)"))
      ElseIf IsEnabled(mNodeType) Then
        StrB.AppendLine(ml_string(1650, "Click on check box to disable translation of this text (Space)"))
      Else
        StrB.AppendLine(ml_string(1648, "Click on check box to enable translation of this text (Space)"))
        StrB.AppendLine(ml_string(1651, "Click on sun symbol to hide the text (Shift+Space)"))
      End If
      If IsIgnoredModule Then
        StrB.AppendLine(ml_string(1652, "Use the context menu to stop ignoring this file (Ctrl+Shift+Space)"))
      Else
        StrB.AppendLine(ml_string(1653, "Use the context menu to ignore the whole file (Ctrl+Shift+Space)"))
      End If
      StrB.AppendLine()
    ElseIf mNodeType = enumNodeType.ntUndefined Then
      If IsIgnoredModule Then
        StrB.AppendLine(ml_string(1652, "Use the context menu to stop ignoring this file (Ctrl+Shift+Space)"))
      Else
        StrB.AppendLine(ml_string(1653, "Use the context menu to ignore the whole file (Ctrl+Shift+Space)"))
      End If
      StrB.AppendLine()
    End If

    If IsControls(mNodeType) Then
      ' p supplies the resource, compiler and class names used below.
      Dim p As clsControlsNodeBase = TryCast(Me, clsControlsNodeBase)
      ' Managed projects show the resource and compiler names, plus the XPath for XAML nodes;
      ' other projects show the class ProgID.
      If mProject.ManagedCode Then
        If IsTranslatable(mNodeType) Then
          StrB.AppendLine(ml_string(2179, "Component: ") & mComponentName)
          StrB.AppendLine(ml_string(2180, "Property: ") & mFullName)
          ' The resource name appears only for enabled rows.
          If IsEnabled(mNodeType) Then StrB.AppendLine(ml_string(2181, "Resource: ") & p.ResourceName)
          StrB.Append(ml_string(2182, "Compiler: ") & p.CompilerName)
          Dim xamlNode As clsXamlNode = TryCast(Me, clsXamlNode)
          If xamlNode IsNot Nothing Then
            StrB.AppendLine()
            StrB.Append("XPath: " & xamlNode.XPath)
          End If
        End If
      Else
        If IsTranslatable(mNodeType) Then
          StrB.AppendLine(ml_string(2179, "Component: ") & mComponentName)
          StrB.AppendLine(ml_string(2180, "Property: ") & mFullName)
          StrB.Append(ml_string(2183, "Class: ") & p.ProgID)
          If IsEnabled(mNodeType) Then
            StrB.AppendLine()
            StrB.Append(ml_string(2181, "Resource: ") & p.ResourceName)
          End If
        End If
      End If
    ElseIf IsAsp(mNodeType) Then
      ' CType requires the associated object of an ASP row to be an HtmlStringInfo.
      Dim HtmlString As HtmlStringInfo = CType(mAssociatedObject, HtmlStringInfo)
      StrB.AppendLine(ml_string(2179, "Component: ") & mComponentName)
      If IsEnabled(mNodeType) Then
        StrB.AppendLine(ml_string(2180, "Property: ") & mFullName)
        StrB.AppendLine(ml_string(2181, "Resource: ") & HtmlString.ResourceName)
      End If
      StrB.Append("Tag: " & HtmlString.Tag)
    ElseIf IsRazor(mNodeType) Then
      StrB.Append(ml_string(2179, "Component: ") & mComponentName)
    ElseIf IsSourceCode(mNodeType) Then
      StrB.Append(ml_string(2179, "Component: ") & mComponentName)
    End If
    ' Overwritten on every paint; for types that match no branch above, the tooltip is an empty
    ' string.
    _grid.Rows(mVirtualIndex).Cells(1).ToolTipText = StrB.ToString

    StrB = New StringBuilder
    ' Second tooltip for the symbol column, left empty for enabled visible rows and for
    ' non-translatable types.
    If IsTranslatable(mNodeType) Then
      If IsHidden Then
        StrB.AppendLine(ml_string(1649, "Click on moon symbol to unhide the text (Shift+Space)"))
        StrB.AppendLine(ml_string(1653, "Use the context menu to ignore the whole file (Ctrl+Shift+Space)"))
      ElseIf IsNotEnabled(mNodeType) Then
        StrB.AppendLine(ml_string(1651, "Click on sun symbol to hide the text (Shift+Space)"))
        StrB.AppendLine(ml_string(1653, "Use the context menu to ignore the whole file (Ctrl+Shift+Space)"))
      End If
    End If
    _grid.Rows(mVirtualIndex).Cells(0).ToolTipText = StrB.ToString
  End Sub

  ''' <summary>
  ''' String.Compare is culture-sensitive and orders Nothing before any string.
  ''' </summary>
  Public Shared Function CompareSortKeys(ByVal r1 As clsLanguageGridRow, ByVal r2 As clsLanguageGridRow) As Integer
    Return String.Compare(r1.SortKey, r2.SortKey)
  End Function

  Public Shared Function CompareNames(ByVal r1 As clsLanguageGridRow, ByVal r2 As clsLanguageGridRow) As Integer
    Return String.Compare(r1.Name, r2.Name)
  End Function

  Public Shared Function CompareRelativePath(ByVal r1 As clsLanguageGridRow, ByVal r2 As clsLanguageGridRow) As Integer
    Return String.Compare(r1.RelativeComponentName, r2.RelativeComponentName)
  End Function

  ''' <summary>
  ''' Reads the text position from an HtmlStringInfo or SubStringInfo associated object; for any
  ''' other object the ByRef arguments are left unchanged.
  ''' </summary>
  Private Sub GetLineCol(ByRef Line As Integer, ByRef Column As Integer)
    Dim Html As HtmlStringInfo
    Dim SubString As SubStringInfo

    Html = TryCast(mAssociatedObject, HtmlStringInfo)
    If Html IsNot Nothing Then
      Line = Html.InnerPos.Line
      Column = Html.InnerPos.Column
    Else
      SubString = TryCast(mAssociatedObject, SubStringInfo)
      If SubString IsNot Nothing Then
        Line = SubString.InnerLine
        Column = SubString.InnerChar
      End If
    End If
  End Sub

  Public Shared Function CompareInnerPosAscending2(ByVal r1 As clsLanguageGridRow, ByVal r2 As clsLanguageGridRow) As Integer
    Dim ln1 As Integer = 0
    Dim ln2 As Integer = 0
    Dim col1 As Integer = 0
    Dim col2 As Integer = 0

    r1.GetLineCol(ln1, col1)
    r2.GetLineCol(ln2, col2)
    If ln1 = ln2 Then
      Return col1 - col2
    Else
      Return ln1 - ln2
    End If
  End Function

  ''' <summary>
  ''' Mirror of the ascending comparer with the operands swapped: the same example gives 4, putting
  ''' r2 first.
  ''' </summary>
  Public Shared Function CompareInnerPosDescending2(ByVal r1 As clsLanguageGridRow, ByVal r2 As clsLanguageGridRow) As Integer
    Dim ln1 As Integer = 0
    Dim ln2 As Integer = 0
    Dim col1 As Integer = 0
    Dim col2 As Integer = 0

    r1.GetLineCol(ln1, col1)
    r2.GetLineCol(ln2, col2)
    If ln1 = ln2 Then
      Return col2 - col1
    Else
      Return ln2 - ln1
    End If
  End Function

  ''' <summary>
  ''' The image a new row of this type gets: for translatable types the one the NodeType setter
  ''' gives, a component (resource file) row the resource file image.
  ''' </summary>
  Public Shared Function ImageIndexOfType(ByVal NType As enumNodeType) As Integer
    ' Same precedence as the NodeType setter: required before enabled.
    If IsTranslatable(NType) Then
      If IsRequired(NType) Then Return 108
      If IsEnabled(NType) Then Return 89
      Return 88
    ElseIf NType = enumNodeType.ntComponent Then
      Return 87
    End If
    ' Any other type gets the project image.
    Return enumImageIndex.iiProject
  End Function

End Class
