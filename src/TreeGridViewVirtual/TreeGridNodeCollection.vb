Option Strict On

Namespace Global.TreeGridViewVirtual

  ''' <summary>
  ''' The children of a node (or the top-level nodes of a grid). Adding and removing sets the
  ''' node's parent and grid, and renumbers the grid's rows when the change is visible.
  ''' </summary>
  Public Class TreeGridNodeCollection
    Implements IEnumerable(Of TreeGridNode)

    Private ReadOnly mOwner As TreeGridNode
    Private mList As New List(Of TreeGridNode)


    '   ==================================================================================================


    Friend Sub New(ByVal Owner As TreeGridNode)
      mOwner = Owner
    End Sub


    '   ==================================================================================================


    Public ReadOnly Property Count As Integer
      Get
        Return mList.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As TreeGridNode
      Get
        Return mList(Index)
      End Get
    End Property

    Friend Function IndexOf(ByVal Node As TreeGridNode) As Integer
      Return mList.IndexOf(Node)
    End Function

    Public Sub Add(ByVal Node As TreeGridNode)
      Insert(mList.Count, Node)
    End Sub

    ''' <summary>
    ''' A node that is still in another collection is taken out of it first.
    ''' </summary>
    Public Sub Insert(ByVal Index As Integer, ByVal Node As TreeGridNode)
      If Node.Parent IsNot Nothing Then
        Node.Parent.Nodes.Remove(Node)
        If Index > mList.Count Then Index = mList.Count
      End If
      mList.Insert(Index, Node)
      Node.SetParent(mOwner)
      mOwner.RenumberIfShowingChildren()
    End Sub

    Public Sub Remove(ByVal Node As TreeGridNode)
      Dim i As Integer = mList.IndexOf(Node)
      If i >= 0 Then RemoveAt(i)
    End Sub

    Public Sub RemoveAt(ByVal Index As Integer)
      Dim Node As TreeGridNode = mList(Index)
      mList.RemoveAt(Index)
      Node.SetParent(Nothing)
      mOwner.RenumberIfShowingChildren()
    End Sub

    Public Sub Clear()
      If mList.Count = 0 Then Return
      Dim Removed As List(Of TreeGridNode) = mList
      mList = New List(Of TreeGridNode)
      For Each Node As TreeGridNode In Removed
        Node.SetParent(Nothing)
      Next
      mOwner.RenumberIfShowingChildren()
    End Sub

    ''' <summary>
    ''' Orders these nodes; each keeps its own children. Nodes that compare equal keep their order.
    ''' </summary>
    Public Sub Sort(ByVal Comparison As Comparison(Of TreeGridNode))
      SortList(Comparison)
      mOwner.RenumberIfShowingChildren()
    End Sub

    ''' <summary>
    ''' Orders these nodes and, below them, the children of every node, at each level by the
    ''' same comparison.
    ''' </summary>
    Public Sub SortRecursive(ByVal Comparison As Comparison(Of TreeGridNode))
      SortListRecursive(Comparison)
      mOwner.RenumberIfShowingChildren()
    End Sub


    '   ==================================================================================================


    Private Sub SortList(ByVal Comparison As Comparison(Of TreeGridNode))
      mList = mList.OrderBy(Function(n) n, Comparer(Of TreeGridNode).Create(Comparison)).ToList()
    End Sub

    Private Sub SortListRecursive(ByVal Comparison As Comparison(Of TreeGridNode))
      SortList(Comparison)
      For Each Node As TreeGridNode In mList
        If Node.HasChildren Then Node.Nodes.SortListRecursive(Comparison)
      Next
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of TreeGridNode) Implements IEnumerable(Of TreeGridNode).GetEnumerator
      Return mList.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return mList.GetEnumerator()
    End Function

  End Class

End Namespace
