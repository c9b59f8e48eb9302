Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' The virtual tree grid as the translation-memory, sync and merge dialogs fill it: rows are the
''' visible nodes in tree order, and every node knows its row.
''' </summary>
Public Class TreeGridTests

    ''' <summary>
    ''' The tree column comes first, where it draws the indentation and the expand box, and a plain
    ''' text column follows it.
    ''' </summary>
    Private Shared Function NewGrid() As TreeGridView
        Dim Grid As New TreeGridView()
        Grid.Columns.Add(New TreeGridColumn())
        Grid.Columns.Add(New DataGridViewTextBoxColumn())
        Return Grid
    End Function

    ''' <summary>
    ''' NumberOfWords is the key that the sort comparer used in SortingKeepsChildrenWithTheirParent
    ''' orders by.
    ''' </summary>
    Private Shared Function Item(ByVal Text As String, ByVal Words As Integer) As clsTransMemoryGridItem
        Return New clsTransMemoryGridItem() With {.OriginalText = Text, .NumberOfWords = Words}
    End Function

    ''' <summary>The original texts of the rows, top to bottom, read through the row index.</summary>
    Private Shared Function RowTexts(ByVal Grid As TreeGridView) As String()
        ' The texts are read through GetNodeForVirtualIndex, so the check covers the mapping from
        ' rows to nodes and not only the node lists.
        Return Enumerable.Range(0, Grid.RowCount).Select(
            Function(i) CType(Grid.GetNodeForVirtualIndex(i), clsTransMemoryGridItem).OriginalText).ToArray()
    End Function

    <Fact>
    Public Sub ExpandingAndCollapsingRenumbersTheRows()
        Using Grid = NewGrid()
            Dim A = Item("A", 1), A1 = Item("A1", 0), A2 = Item("A2", 0), B = Item("B", 2), B1 = Item("B1", 0)
            Grid.Nodes.Add(A)
            Grid.Nodes.Add(B)
            A.Nodes.Add(A1)
            A.Nodes.Add(A2)
            B.Nodes.Add(B1)
            ' Children of a collapsed node have no row, which shows as VirtualIndex -1, and
            ' top-level nodes are level 1 because the grid's root is level 0.
            Assert.Equal({"A", "B"}, RowTexts(Grid))
            Assert.Equal(-1, A1.VirtualIndex)
            Assert.Equal(1, A.Level)
            Assert.Equal(2, A1.Level)

            Dim Expanding As New List(Of TreeGridNode)
            ' This records every node that raises NodeExpanding, so the test can check which
            ' expansions fired the event.
            AddHandler Grid.NodeExpanding, Sub(s, e) Expanding.Add(e.Node)
            A.Expand()
            Assert.Equal({"A", "A1", "A2", "B"}, RowTexts(Grid))
            ' After the expansion the rows are A 0, A1 1, A2 2, which pushes B down to 3.
            Assert.Equal(3, B.VirtualIndex)
            Assert.Same(A2, Grid.GetNodeForVirtualIndex(2))
            Assert.True(A2.IsSited)

            Grid.ExpandAll()
            Assert.Equal({"A", "A1", "A2", "B", "B1"}, RowTexts(Grid))
            ' ExpandAll raised the event only for B: A was already open, and the leaf nodes have
            ' nothing to expand.
            Assert.Equal({A, B}, Expanding)

            A.Collapse()
            Assert.Equal({"A", "B", "B1"}, RowTexts(Grid))
            Assert.Equal(-1, A2.VirtualIndex)
            Assert.False(A2.IsSited)
            ' With A closed, the rows are A 0, B 1, B1 2, so there is no row 3.
            Assert.Null(Grid.GetNodeForVirtualIndex(3))

            ' A cancelled NodeCollapsing keeps the node open.
            AddHandler Grid.NodeCollapsing, Sub(s, e) e.Cancel = (e.Node Is B)
            ' A is already closed and B's collapse is cancelled, so CollapseAll changes no rows.
            Grid.CollapseAll()
            Assert.Equal({"A", "B", "B1"}, RowTexts(Grid))

            ' Opening a parent from a child: ExpandParent gives the child its row.
            A2.ExpandParent()
            ' Expanding A again gives A 0, A1 1, A2 2.
            Assert.Equal(2, A2.VirtualIndex)
        End Using
    End Sub

    <Fact>
    Public Sub HiddenTextsKeepTheirRowUntilThePendingMarksAreClearedAndGoUnlessShown()
        Using Grid = NewGrid()
            Dim Project As New clsLanguageGridRow(enumNodeType.ntProject, Nothing, "P", "", Nothing, Nothing)
            Dim Kept As New clsLanguageGridRow(enumNodeType.ntResourceDisabled, Nothing, "a", "Res", Nothing, Nothing)
            Dim Hidden As New clsLanguageGridRow(enumNodeType.ntResourceDisabled, Nothing, "b", "Res", Nothing, Nothing)
            modNewGridsUtil.InsertNodeAlphabetically(Grid.Nodes, Project)
            Project.Nodes.Add(Kept)
            Project.Nodes.Add(Hidden)
            Project.Expand()
            ' The rows are the project and its two children.
            Assert.Equal(3, Grid.RowCount)

            ' Hiding a text in the shown grid only marks it, so its row stays where the user is.
            Hidden.IsHidden = True
            ' Renumbering with a pending hide keeps Hidden at row 2.
            Grid.NumberVirtualRows()
            Assert.True(Hidden.HiddenPending)
            Assert.Equal(2, Hidden.VirtualIndex)

            ' The hide button clears the marks and applies the setting (SetHiddenStateOfNodes).
            modNewGridsUtil.ClearHiddenPendingNodes(Grid)
            Grid.ShowHiddenNodes = False
            ' With the marks cleared and hidden nodes not shown, only the project and Kept have
            ' rows.
            Assert.Equal(2, Grid.RowCount)
            Assert.Equal(-1, Hidden.VirtualIndex)
            Grid.ShowHiddenNodes = True
            Assert.Equal(2, Hidden.VirtualIndex)

            ' While a scan has renumbering suspended, hiding takes effect at once.
            Grid.ShowHiddenNodes = False
            ' Suspended renumbering stands for a scan in progress, and in that state IsHidden
            ' hides the node without a pending mark.
            Grid.SuspendRenumbering()
            Kept.IsHidden = True
            Grid.ResumeRenumbering()
            Assert.False(Kept.HiddenPending)
            ' Resuming renumbers the rows, and only the project is left with one.
            Assert.Equal(1, Grid.RowCount)
            Assert.Same(Project, Grid.GetNodeForVirtualIndex(0))
        End Using
    End Sub

    <Fact>
    Public Sub RowsFollowNestedInsertsAndRemovals()
        Using Grid = NewGrid()
            Dim Group As New clsMergeItem("group", "Solution", Nothing)
            Dim Other As New clsMergeItem("other", "Solution", Nothing)
            Grid.Nodes.Add(Group)
            Grid.Nodes.Add(Other)
            ' Group is expanded while it is still empty, so each child added later gets a row at
            ' once.
            Group.Expand()
            Dim Children = Enumerable.Range(1, 3).Select(Function(i) New clsMergeItem("t" & i, "P", Nothing)).ToList()
            For Each c In Children
                Group.Nodes.Add(c)
            Next
            Dim Nested As New clsMergeItem("nested", "P", Nothing)
            Children(1).Nodes.Add(Nested)
            Children(1).Expand()
            ' The rows are group 0, t1 1, t2 2, nested 3, t3 4 and other 5.
            Assert.Equal(6, Grid.RowCount)
            Assert.Same(Nested, Grid.GetNodeForVirtualIndex(3))

            Dim Inserted As New clsMergeItem("inserted", "P", Nothing)
            ' Inserting at the front moves every later row down by one: inserted 1, nested 4,
            ' other 6.
            Group.Nodes.Insert(0, Inserted)
            Assert.Same(Inserted, Grid.GetNodeForVirtualIndex(1))
            Assert.Same(Nested, Grid.GetNodeForVirtualIndex(4))
            Assert.Equal(6, Other.VirtualIndex)

            ' Removing a subtree takes its rows with it and detaches it from the grid.
            Group.Nodes.Remove(Children(1))
            ' Removing t2 takes nested with it, which leaves group, inserted, t1, t3 and other,
            ' with t3 now at row 3.
            Assert.Equal(5, Grid.RowCount)
            Assert.Same(Children(2), Grid.GetNodeForVirtualIndex(3))
            Assert.Null(Children(1).Parent)
            Assert.Null(Nested.Grid)
            Assert.Equal(-1, Nested.VirtualIndex)

            ' The top-level nodes hang below the grid's root.
            Assert.True(Group.Parent.IsRoot)
            Grid.Nodes.RemoveAt(0)
            Assert.Same(Other, Grid.GetNodeForVirtualIndex(0))
            Assert.Equal(1, Grid.RowCount)

            ' While renumbering is suspended the rows stay as they were.
            Grid.SuspendRenumbering()
            ' Group is added back after Other, still expanded, but no rows are created until
            ' renumbering resumes.
            Grid.Nodes.Add(Group)
            Assert.Equal(1, Grid.RowCount)
            Assert.True(Grid.RenumberingSuspended)
            Grid.ResumeRenumbering()
            ' On resume, Group's children get their rows back because Group stayed expanded.
            Assert.Equal({"other", "group", "inserted", "t1", "t3"},
                         Enumerable.Range(0, Grid.RowCount).Select(Function(i) CType(Grid.GetNodeForVirtualIndex(i), clsMergeItem).OriginalText))
        End Using
    End Sub

    <Fact>
    Public Sub ClickOnTheBoxTogglesAndOnTheImageIsReported()
        Using f As New Form()
            ' The image list holds one 16×16 bitmap, so A's image index 0 has something to draw
            ' beside the box.
            Dim Grid As New TreeGridView() With {.Dock = DockStyle.Fill, .ImageList = New ImageList()}
            Grid.ImageList.Images.Add(New Drawing.Bitmap(16, 16))
            Grid.Columns.Add(New clsDgvTransMemTreeColumn() With {.Width = 200})
            f.Controls.Add(Grid)
            Dim A = Item("A", 1), A1 = Item("A1", 0)
            A.ImageIndex = 0
            Grid.Nodes.Add(A)
            A.Nodes.Add(A1)
            Dim Clicked As New List(Of TreeGridNode)
            AddHandler Grid.TreeGridCellImageClick, Sub(s, e) Clicked.Add(e.Node)
            ' Showing the form and pumping messages lays out the grid, so the cell rectangle below
            ' is the real one.
            f.Show()
            Application.DoEvents()

            ' Level 1: the box takes the first 16 pixels of the cell, the image the next 16.
            Dim r = Grid.GetCellDisplayRectangle(0, 0, False)
            ' OnMouseDown is protected on DataGridView, so it is called through reflection, with x
            ' measured from the cell's left edge and y set to the cell's middle.
            Dim Press = Sub(x As Integer) GetType(DataGridView).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                Grid, {New MouseEventArgs(MouseButtons.Left, 1, r.X + x, r.Y + r.Height \ 2, 0)})
            ' x = 8 falls inside the box, which expands A and gives A1 a row.
            Press(8)
            Assert.True(A.IsExpanded)
            Assert.Equal(2, Grid.RowCount)
            ' x = 24 falls on the image, which raises TreeGridCellImageClick without toggling A.
            Press(24)
            Assert.Equal({A}, Clicked)
            Assert.True(A.IsExpanded)
            ' A second press on the box collapses A again.
            Press(8)
            Assert.Equal(1, Grid.RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub SortingKeepsChildrenWithTheirParent()
        Using Grid = NewGrid()
            ' The word counts 1, 9 and 5 set the descending order: large, medium, small.
            Dim Small = Item("small", 1), Large = Item("large", 9), Medium = Item("medium", 5)
            For Each n In {Small, Large, Medium}
                Grid.Nodes.Add(n)
            Next
            Small.Nodes.Add(Item("small.b", 2))
            Small.Nodes.Add(Item("small.a", 3))
            Large.Nodes.Add(Item("large.x", 1))
            Grid.ExpandAll()

            ' Sort reorders only the top level, so each parent's children move with it and keep
            ' their insertion order: small.b (2) before small.a (3).
            Grid.Nodes.Sort(AddressOf clsTransMemoryGridItem.CompareNumberOfWordsDesc)
            Assert.Equal({"large", "large.x", "medium", "small", "small.b", "small.a"}, RowTexts(Grid))

            ' SortRecursive also sorts the children, which puts small.a (3) before small.b (2).
            Grid.Nodes.SortRecursive(AddressOf clsTransMemoryGridItem.CompareNumberOfWordsDesc)
            Assert.Equal({"large", "large.x", "medium", "small", "small.a", "small.b"}, RowTexts(Grid))
            ' The rows are large 0, large.x 1, medium 2, small 3, which places small.a at 4.
            Assert.Equal(4, Small.Nodes(0).VirtualIndex)
        End Using
    End Sub

End Class
