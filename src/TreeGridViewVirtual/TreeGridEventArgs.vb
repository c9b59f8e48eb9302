Option Strict On

Imports System.ComponentModel

Namespace Global.TreeGridViewVirtual

  ''' <summary>
  ''' NodeExpanding: raised before a node opens; Cancel keeps it closed.
  ''' </summary>
  Public Class ExpandingEventArgs
    Inherits CancelEventArgs

    Private ReadOnly mNode As TreeGridNode

    Public Sub New(ByVal Node As TreeGridNode)
      mNode = Node
    End Sub

    Public ReadOnly Property Node As TreeGridNode
      Get
        Return mNode
      End Get
    End Property
  End Class

  ''' <summary>
  ''' NodeCollapsing: raised before a node closes; Cancel keeps it open.
  ''' </summary>
  Public Class CollapsingEventArgs
    Inherits CancelEventArgs

    Private ReadOnly mNode As TreeGridNode

    Public Sub New(ByVal Node As TreeGridNode)
      mNode = Node
    End Sub

    Public ReadOnly Property Node As TreeGridNode
      Get
        Return mNode
      End Get
    End Property
  End Class

  ''' <summary>
  ''' TreeGridCellImageClick: the node image in a tree cell was clicked.
  ''' </summary>
  Public Class TreeGridCellImageClickEventArgs
    Inherits EventArgs

    Private ReadOnly mNode As TreeGridNode
    Private ReadOnly mRow As DataGridViewRow

    Public Sub New(ByVal Node As TreeGridNode, ByVal Row As DataGridViewRow)
      mNode = Node
      mRow = Row
    End Sub

    Public ReadOnly Property Node As TreeGridNode
      Get
        Return mNode
      End Get
    End Property

    Public ReadOnly Property Row As DataGridViewRow
      Get
        Return mRow
      End Get
    End Property
  End Class

End Namespace
