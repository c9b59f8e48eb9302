Option Strict On

Imports System.ComponentModel

Namespace Global.TreeGridViewVirtual

  ''' <summary>
  ''' A DataGridView in virtual mode that shows a tree: its rows are the visible nodes, flattened
  ''' in tree order. The host fills the cells in CellValueNeeded and saves edits in
  ''' CellValuePushed; GetNodeForVirtualIndex gives the node of a row.
  ''' </summary>
  Public Class TreeGridView
    Inherits DataGridView

    Public Event NodeExpanding(ByVal sender As Object, ByVal e As ExpandingEventArgs)
    Public Event NodeCollapsing(ByVal sender As Object, ByVal e As CollapsingEventArgs)
    Public Event TreeGridCellImageClick(ByVal sender As Object, ByVal e As TreeGridCellImageClickEventArgs)
    ''' <summary>
    ''' CurrentCellChanged, raised only for changes the user makes with mouse or keyboard, and only
    ''' once the current cell has stayed put for a moment.
    ''' </summary>
    Public Event DelayedCellChangedInteractive(ByVal sender As Object, ByVal e As EventArgs)

    Private ReadOnly mRoot As TreeGridNode
    Private mRows As New List(Of TreeGridNode)
    Private mShowHiddenNodes As Boolean
    Private mImageList As ImageList
    Private mSuspendCount As Integer
    Private mInUnsiting As Boolean
    Private mUserAction As Boolean
    Private WithEvents mCellChangedTimer As New System.Windows.Forms.Timer With {.Interval = 300}


    '   ==================================================================================================


    Public Sub New()
      MyBase.New()
      mRoot = New TreeGridNode(Me)
      VirtualMode = True
      AllowUserToAddRows = False
    End Sub


    '   ==================================================================================================


    ''' <summary>
    ''' The top-level nodes (level 1).
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Nodes As TreeGridNodeCollection
      Get
        Return mRoot.Nodes
      End Get
    End Property

    ''' <summary>
    ''' Images for the nodes, chosen by TreeGridNode.ImageIndex.
    ''' </summary>
    Public Property ImageList As ImageList
      Get
        Return mImageList
      End Get
      Set(ByVal value As ImageList)
        mImageList = value
        Invalidate()
      End Set
    End Property

    ''' <summary>
    ''' False leaves hidden nodes (and their children) out of the rows. Setting it renumbers.
    ''' </summary>
    <DefaultValue(False)>
    Public Property ShowHiddenNodes As Boolean
      Get
        Return mShowHiddenNodes
      End Get
      Set(ByVal value As Boolean)
        mShowHiddenNodes = value
        RenumberIfNotSuspended()
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property CurrentNode As TreeGridNode
      Get
        Return GetNodeForVirtualIndex(CurrentCellAddress.Y)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RenumberingSuspended As Boolean
      Get
        Return mSuspendCount > 0
      End Get
    End Property

    ''' <summary>
    ''' True while renumbering adds or removes rows.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property InUnsiting As Boolean
      Get
        Return mInUnsiting
      End Get
    End Property


    '   ==================================================================================================


    ''' <summary>
    ''' The node shown in a row, or Nothing for an index outside the rows.
    ''' </summary>
    Public Function GetNodeForVirtualIndex(ByVal Index As Integer) As TreeGridNode
      If Index >= 0 AndAlso Index < mRows.Count Then Return mRows(Index)
      Return Nothing
    End Function

    ''' <summary>
    ''' Stops the automatic renumbering after tree changes until the matching ResumeRenumbering.
    ''' </summary>
    Public Sub SuspendRenumbering()
      mSuspendCount += 1
    End Sub

    ''' <summary>
    ''' Ends one SuspendRenumbering; the last one renumbers. Extra calls do no harm.
    ''' </summary>
    Public Sub ResumeRenumbering()
      If mSuspendCount > 0 Then mSuspendCount -= 1
      If mSuspendCount = 0 Then NumberVirtualRows()
    End Sub

    ''' <summary>
    ''' Gives every visible node its row index (others get -1), sets RowCount and repaints. The
    ''' current node keeps the current cell when it still has a row.
    ''' </summary>
    Public Sub NumberVirtualRows()
      Dim OldCurrent As TreeGridNode = CurrentNode
      Dim CurrentColumn As Integer = CurrentCellAddress.X

      For Each Node As TreeGridNode In mRows
        Node.mVirtualIndex = -1
      Next
      Dim NewRows As New List(Of TreeGridNode)
      AddVisibleNodes(mRoot, NewRows)
      mRows = NewRows

      If ColumnCount > 0 AndAlso RowCount <> mRows.Count Then
        mInUnsiting = True
        Try
          ' A current cell in a row that goes is let go first (its edit is dropped: the row's node has
          ' no row any more), so the grid does not move it through the rows it removes one by one.
          If CurrentCellAddress.Y >= mRows.Count Then
            CancelEdit()
            CurrentCell = Nothing
          End If
          RowCount = mRows.Count
        Finally
          mInUnsiting = False
        End Try
      End If

      If OldCurrent IsNot Nothing AndAlso OldCurrent.mVirtualIndex >= 0 AndAlso CurrentColumn >= 0 _
         AndAlso OldCurrent.mVirtualIndex <> CurrentCellAddress.Y AndAlso OldCurrent.mVirtualIndex < RowCount Then
        Try
          CurrentCell = Rows(OldCurrent.mVirtualIndex).Cells(CurrentColumn)
        Catch ex As InvalidOperationException
          ' The current cell cannot leave a cell whose edit does not commit; it stays.
        End Try
      End If
      Invalidate()
    End Sub

    Public Sub ExpandAll()
      ExpandAll(mRoot)
    End Sub

    ''' <summary>
    ''' Opens the node and every node below it.
    ''' </summary>
    Public Sub ExpandAll(ByVal Node As TreeGridNode)
      SuspendRenumbering()
      Try
        ExpandRecursive(Node)
      Finally
        ResumeRenumbering()
      End Try
    End Sub

    Public Sub CollapseAll()
      SuspendRenumbering()
      Try
        CollapseRecursive(mRoot)
      Finally
        ResumeRenumbering()
      End Try
    End Sub

    ''' <summary>
    ''' Opens, Levels times, every shown node that has children and is closed, so each step
    ''' shows one more level of the tree.
    ''' </summary>
    Public Sub ExpandLevels(ByVal Levels As Integer)
      For i As Integer = 1 To Levels
        Dim Closed As List(Of TreeGridNode) = mRows.Where(Function(n) Not n.IsExpanded AndAlso n.HasChildren).ToList()
        If Closed.Count = 0 Then Exit For
        SuspendRenumbering()
        Try
          For Each Node As TreeGridNode In Closed
            Node.SetExpanded()
          Next
        Finally
          ResumeRenumbering()
        End Try
      Next
    End Sub

    ''' <summary>
    ''' Moves the current cell one row up, as the Up key does.
    ''' </summary>
    Public Sub SimulateUpKey()
      MoveCurrentRow(-1)
    End Sub

    ''' <summary>
    ''' Moves the current cell one row down, as the Down key does.
    ''' </summary>
    Public Sub SimulateDownKey()
      MoveCurrentRow(1)
    End Sub


    '   ==================================================================================================


    Friend Sub RenumberIfNotSuspended()
      If mSuspendCount = 0 Then NumberVirtualRows()
    End Sub

    ''' <summary>
    ''' Rows need a column; nodes added before the first column get their rows with it.
    ''' </summary>
    Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
      MyBase.OnColumnAdded(e)
      If RowCount = 0 AndAlso mRows.Count > 0 AndAlso mSuspendCount = 0 Then RowCount = mRows.Count
    End Sub

    Friend Sub RaiseNodeExpanding(ByVal e As ExpandingEventArgs)
      RaiseEvent NodeExpanding(Me, e)
    End Sub

    Friend Sub RaiseNodeCollapsing(ByVal e As CollapsingEventArgs)
      RaiseEvent NodeCollapsing(Me, e)
    End Sub

    Friend Sub RaiseTreeGridCellImageClick(ByVal e As TreeGridCellImageClickEventArgs)
      RaiseEvent TreeGridCellImageClick(Me, e)
    End Sub

    Private Sub AddVisibleNodes(ByVal Parent As TreeGridNode, ByVal Result As List(Of TreeGridNode))
      If Not Parent.HasChildren Then Return
      For Each Node As TreeGridNode In Parent.Nodes
        If mShowHiddenNodes OrElse Not Node.HiddenInGrid Then
          Node.mVirtualIndex = Result.Count
          Result.Add(Node)
          If Node.IsExpanded Then AddVisibleNodes(Node, Result)
        End If
      Next
    End Sub

    Private Sub ExpandRecursive(ByVal Node As TreeGridNode)
      If Node.HasChildren Then
        Node.SetExpanded()
        For Each Child As TreeGridNode In Node.Nodes
          ExpandRecursive(Child)
        Next
      End If
    End Sub

    Private Sub CollapseRecursive(ByVal Node As TreeGridNode)
      If Node.HasChildren Then
        For Each Child As TreeGridNode In Node.Nodes
          CollapseRecursive(Child)
        Next
        Node.SetCollapsed()
      End If
    End Sub

    Private Sub MoveCurrentRow(ByVal Offset As Integer)
      Dim Target As Integer = CurrentCellAddress.Y + Offset
      If CurrentCellAddress.X < 0 OrElse Target < 0 OrElse Target >= RowCount Then Return
      mUserAction = True
      Try
        If IsCurrentCellInEditMode Then EndEdit()
        CurrentCell = Rows(Target).Cells(CurrentCellAddress.X)
      Finally
        mUserAction = False
      End Try
    End Sub


    '   ==================================================================================================
    '   User-only, delayed CurrentCellChanged


    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      mUserAction = True
      Try
        MyBase.OnMouseDown(e)
      Finally
        mUserAction = False
      End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
      mUserAction = True
      Try
        MyBase.OnKeyDown(e)
      Finally
        mUserAction = False
      End Try
    End Sub

    Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
      mUserAction = True
      Try
        Return MyBase.ProcessDataGridViewKey(e)
      Finally
        mUserAction = False
      End Try
    End Function

    Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
      MyBase.OnCurrentCellChanged(e)
      If mUserAction AndAlso Not mInUnsiting Then
        mCellChangedTimer.Stop()
        mCellChangedTimer.Start()
      End If
    End Sub

    Private Sub mCellChangedTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mCellChangedTimer.Tick
      mCellChangedTimer.Stop()
      RaiseEvent DelayedCellChangedInteractive(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then mCellChangedTimer.Dispose()
      MyBase.Dispose(disposing)
    End Sub

  End Class

End Namespace
