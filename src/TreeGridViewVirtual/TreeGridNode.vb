Option Strict On

Namespace Global.TreeGridViewVirtual

  ''' <summary>
  ''' One node of the tree shown in a TreeGridView. A node is no grid row: the grid shows the
  ''' visible nodes, flattened, and each shown node knows its row (VirtualIndex; -1 when it has none).
  ''' </summary>
  Public Class TreeGridNode

    ''' <summary>Grid the node's tree belongs to; Nothing while the node is in no grid.</summary>
    Protected Friend _grid As TreeGridView
    ''' <summary>Row of the node in the grid; -1 when the node is not shown.</summary>
    Protected Friend mVirtualIndex As Integer = -1

    Private mParent As TreeGridNode
    Private mNodes As TreeGridNodeCollection
    Private mIsExpanded As Boolean
    Private mIsHidden As Boolean
    Private mImageIndex As Integer = -1
    Private mIsRoot As Boolean


    '   ==================================================================================================


    Public Sub New()
    End Sub

    ''' <summary>
    ''' The invisible root of a grid; its children are the grid's top-level nodes (Level 1).
    ''' </summary>
    Friend Sub New(ByVal Grid As TreeGridView)
      _grid = Grid
      mIsRoot = True
      mIsExpanded = True
    End Sub


    '   ==================================================================================================


    Public ReadOnly Property Grid As TreeGridView
      Get
        Return _grid
      End Get
    End Property

    Public ReadOnly Property VirtualIndex As Integer
      Get
        Return mVirtualIndex
      End Get
    End Property

    Public ReadOnly Property Nodes As TreeGridNodeCollection
      Get
        If mNodes Is Nothing Then mNodes = New TreeGridNodeCollection(Me)
        Return mNodes
      End Get
    End Property

    ''' <summary>
    ''' Parent node. The top-level nodes of a grid have the grid's root as parent; a node that is
    ''' in no collection has none.
    ''' </summary>
    Public ReadOnly Property Parent As TreeGridNode
      Get
        Return mParent
      End Get
    End Property

    ''' <summary>
    ''' Position in the parent's collection, -1 without a parent.
    ''' </summary>
    Public ReadOnly Property Index As Integer
      Get
        If mParent Is Nothing Then Return -1
        Return mParent.Nodes.IndexOf(Me)
      End Get
    End Property

    ''' <summary>
    ''' Depth in the tree: the grid's top-level nodes are at level 1, their children at 2.
    ''' </summary>
    Public ReadOnly Property Level As Integer
      Get
        If mParent Is Nothing Then Return 0
        Return mParent.Level + 1
      End Get
    End Property

    Public ReadOnly Property IsExpanded As Boolean
      Get
        Return mIsExpanded
      End Get
    End Property

    Public ReadOnly Property HasChildren As Boolean
      Get
        Return mNodes IsNot Nothing AndAlso mNodes.Count > 0
      End Get
    End Property

    Public ReadOnly Property IsRoot As Boolean
      Get
        Return mIsRoot
      End Get
    End Property

    ''' <summary>
    ''' True while the node has a row in its grid.
    ''' </summary>
    Public ReadOnly Property IsSited As Boolean
      Get
        Return _grid IsNot Nothing AndAlso mVirtualIndex >= 0
      End Get
    End Property

    ''' <summary>
    ''' Index into the grid's ImageList; -1 for no image (the column's DefaultNodeImage is drawn).
    ''' </summary>
    Public Property ImageIndex As Integer
      Get
        Return mImageIndex
      End Get
      Set(ByVal value As Integer)
        If mImageIndex <> value Then
          mImageIndex = value
          InvalidateRow()
        End If
      End Set
    End Property

    ''' <summary>
    ''' A hidden node and its children get no row unless the grid shows hidden nodes. Setting it
    ''' does not renumber; the caller renumbers (NumberVirtualRows, ShowHiddenNodes, ResumeRenumbering).
    ''' </summary>
    Public Overridable Property IsHidden As Boolean
      Get
        Return mIsHidden
      End Get
      Set(ByVal value As Boolean)
        mIsHidden = value
      End Set
    End Property

    ''' <summary>
    ''' The hidden state the grid works with; not affected by overrides of IsHidden.
    ''' </summary>
    Friend ReadOnly Property HiddenInGrid As Boolean
      Get
        Return mIsHidden
      End Get
    End Property

    ''' <summary>
    ''' Selection state of the node's row; a node without a row is not selected.
    ''' </summary>
    Public Property Selected As Boolean
      Get
        Return IsSited AndAlso mVirtualIndex < _grid.RowCount AndAlso _grid.Rows(mVirtualIndex).Selected
      End Get
      Set(ByVal value As Boolean)
        If IsSited AndAlso mVirtualIndex < _grid.RowCount Then
          ' A node selected while nothing else is (the callers clear the selection first) becomes the
          ' grid's current node, scrolled into view; the searches go on from the current node.
          If value AndAlso _grid.SelectedCells.Count = 0 Then _grid.CurrentCell = _grid.Rows(mVirtualIndex).Cells(Math.Max(0, _grid.CurrentCellAddress.X))
          _grid.Rows(mVirtualIndex).Selected = value
        End If
      End Set
    End Property


    '   ==================================================================================================


    ''' <summary>
    ''' Opens the node. The grid raises NodeExpanding first; a cancelled event leaves it closed.
    ''' </summary>
    Public Sub Expand()
      If SetExpanded() Then RenumberIfShowingChildren()
    End Sub

    ''' <summary>
    ''' Closes the node. The grid raises NodeCollapsing first; a cancelled event leaves it open.
    ''' </summary>
    Public Sub Collapse()
      Dim WasShowingChildren As Boolean = ShowsChildren()
      If SetCollapsed() AndAlso WasShowingChildren Then _grid.RenumberIfNotSuspended()
    End Sub

    ''' <summary>
    ''' Opens every ancestor, so that the node gets a row unless it or an ancestor is hidden, and
    ''' renumbers the grid's rows.
    ''' </summary>
    Public Sub ExpandParent()
      Dim p As TreeGridNode = mParent
      While p IsNot Nothing
        p.SetExpanded()
        p = p.mParent
      End While
      If _grid IsNot Nothing Then _grid.RenumberIfNotSuspended()
    End Sub

    Public Sub ClearNodes()
      If mNodes IsNot Nothing Then mNodes.Clear()
    End Sub

    ''' <summary>
    ''' Repaints the node's row, if it has one.
    ''' </summary>
    Public Sub InvalidateRow()
      If IsSited AndAlso mVirtualIndex < _grid.RowCount Then
        _grid.InvalidateRow(mVirtualIndex)
      End If
    End Sub


    '   ==================================================================================================


    ''' <summary>
    ''' Opens the node without renumbering. Returns True when the state changed.
    ''' </summary>
    Friend Function SetExpanded() As Boolean
      If mIsExpanded Then Return False
      If _grid IsNot Nothing Then
        Dim e As New ExpandingEventArgs(Me)
        _grid.RaiseNodeExpanding(e)
        If e.Cancel Then Return False
      End If
      mIsExpanded = True
      Return True
    End Function

    ''' <summary>
    ''' Closes the node without renumbering. Returns True when the state changed.
    ''' </summary>
    Friend Function SetCollapsed() As Boolean
      If mIsRoot OrElse Not mIsExpanded Then Return False
      If _grid IsNot Nothing Then
        Dim e As New CollapsingEventArgs(Me)
        _grid.RaiseNodeCollapsing(e)
        If e.Cancel Then Return False
      End If
      mIsExpanded = False
      Return True
    End Function

    ''' <summary>
    ''' True when the node's children are part of the grid's rows: the node is the root, or it is
    ''' shown and open.
    ''' </summary>
    Friend Function ShowsChildren() As Boolean
      Return _grid IsNot Nothing AndAlso mIsExpanded AndAlso (mIsRoot OrElse mVirtualIndex >= 0)
    End Function

    Friend Sub RenumberIfShowingChildren()
      If ShowsChildren() Then _grid.RenumberIfNotSuspended()
    End Sub

    Friend Sub SetParent(ByVal NewParent As TreeGridNode)
      mParent = NewParent
      SetGridRecursive(If(NewParent Is Nothing, Nothing, NewParent._grid))
    End Sub

    ''' <summary>
    ''' Hands the grid on to the whole subtree. Nodes leaving a grid lose their rows.
    ''' </summary>
    Private Sub SetGridRecursive(ByVal Grid As TreeGridView)
      _grid = Grid
      If Grid Is Nothing Then mVirtualIndex = -1
      If mNodes IsNot Nothing Then
        For Each Child As TreeGridNode In mNodes
          Child.SetGridRecursive(Grid)
        Next
      End If
    End Sub

  End Class

End Namespace
