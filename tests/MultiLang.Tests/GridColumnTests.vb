Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The extended check box column as the multiple-usage and merge dialogs use it: a click on the
''' icon flips Checked/Unchecked and leaves fixed values alone, or only reports the click.
''' </summary>
Public Class GridColumnTests

    ''' <summary>
    ''' Calls the grid's protected mouse handlers by reflection, in the order a real left click
    ''' produces them, at the centre of column 0's cell in the given row, so the column reacts as it
    ''' would to the user.
    ''' </summary>
    Private Shared Sub ClickCell(ByVal Grid As DataGridView, ByVal Row As Integer)
        Dim r = Grid.GetCellDisplayRectangle(0, Row, False)
        Dim Click = New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        For Each Name In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            GetType(DataGridView).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {Click})
        Next
    End Sub

    <Fact>
    Public Sub ExtendedCheckboxTogglesOnlyChangeableValuesOrReportsTheClick()
        ' The backing store of the virtual-mode grid, with one value per row: a checked row, a
        ' fixed value and an unchecked row.
        Dim Values As New List(Of enumExtendedCheckboxValue) From {
            enumExtendedCheckboxValue.Checked, enumExtendedCheckboxValue.AlwaysTrue, enumExtendedCheckboxValue.Unchecked}
        Using f As New Form()
            Dim Grid As New DataGridView() With {.VirtualMode = True, .AllowUserToAddRows = False, .Dock = DockStyle.Fill}
            Dim Column As New clsDgvExtendedCheckboxColumn() With {.Width = 40}
            Grid.Columns.Add(Column)
            ' The grid reads each cell from Values and writes each toggle back into it, so the
            ' asserts can check Values directly.
            AddHandler Grid.CellValueNeeded, Sub(s, e) e.Value = Values(e.RowIndex)
            AddHandler Grid.CellValuePushed, Sub(s, e) Values(e.RowIndex) = CType(e.Value, enumExtendedCheckboxValue)
            Dim Clicked As New List(Of Integer)
            AddHandler Grid.CellContentClick, Sub(s, e) Clicked.Add(e.RowIndex)
            f.Controls.Add(Grid)
            Grid.RowCount = Values.Count
            ' The form is shown and its messages pumped so the grid is laid out; otherwise
            ' GetCellDisplayRectangle would return empty rectangles.
            f.Show()
            Application.DoEvents()

            ClickCell(Grid, 0)
            ClickCell(Grid, 1)
            ClickCell(Grid, 2)
            ' Row 0 goes from Checked to Unchecked, row 2 from Unchecked to Checked, and
            ' AlwaysTrue stays as it is.
            Assert.Equal({enumExtendedCheckboxValue.Unchecked, enumExtendedCheckboxValue.AlwaysTrue, enumExtendedCheckboxValue.Checked}, Values.ToArray())
            Assert.Empty(Clicked)

            ' Once the column only reports clicks, row 2 keeps Checked and only its index 2 is
            ' recorded.
            Column.RaiseClickEvent = True
            ClickCell(Grid, 2)
            Assert.Equal(enumExtendedCheckboxValue.Checked, Values(2))
            Assert.Equal({2}, Clicked)
        End Using
    End Sub

End Class
