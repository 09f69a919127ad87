Imports FlickGrid.FlickGrid

''' <summary>
''' セル内編集：利用者のダブルクリック（Clicks=2）でアクティブセルの入力コントロールが開き、
''' Enter・フォーカス移動で確定、Escapeで取消。列1は(1,1)が x50-100, y20-40。
''' </summary>
Public Class EditTests
    Inherits GridTest

    Public Sub New()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
        ' SingleCell mode lets the double-click make (1,1) the active cell whose editor opens.
        g.SelectedMode = enmSelectedMode.SingleCell
    End Sub

    Private Function OpenEditor(enmType As enmInputControlType) As Control
        g.Cols.Cols(1).StyleNew.InputControlType = enmType
        ' Clicks=2 stands for the double-click. (75,30) is cell (1,1), and Editor returns Nothing
        ' when no input control opens.
        g.Down(75, 30, 2)
        Return g.Editor()
    End Function

    <Fact>
    Public Sub TextBoxEditsTheCellAndEnterCommits()
        g(1, 1) = "old"
        Dim txtEditor = Assert.IsType(Of TextBox)(OpenEditor(enmInputControlType.Text))
        Assert.Equal("old", txtEditor.Text)
        Assert.Equal(BorderStyle.None, txtEditor.BorderStyle)
        ' The box sits at the cell's top-left (50,20) with no border, so it lies over the cell
        ' itself.
        Assert.Equal(New Point(50, 20), txtEditor.Location)
        txtEditor.Text = "new"
        ' Raise calls the protected OnKeyDown directly, taking the same route a real key press
        ' would.
        TestGrid.Raise(txtEditor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal("new", g(1, 1))
        Assert.Null(g.Editor())
        Assert.True(txtEditor.IsDisposed)
    End Sub

    <Fact>
    Public Sub PullDownListSetsValueMemberAndItem()
        Dim tblKind As New DataTable
        tblKind.Columns.Add("Id", GetType(Integer))
        tblKind.Columns.Add("Name")
        tblKind.Rows.Add(7, "seven")
        tblKind.Rows.Add(8, "eight")
        ' The list shows Name and stores Id. The value 7 matches the first row, so the combo opens
        ' on index 0.
        g.Cols.Cols(1).StyleNew.PullDownList = New PullDownList(tblKind, "Name", "Id")
        g(1, 1) = 7
        Dim cmbEditor = Assert.IsType(Of ComboBox)(OpenEditor(enmInputControlType.PullDownList))
        Assert.Equal(ComboBoxStyle.DropDownList, cmbEditor.DropDownStyle)
        Assert.Equal(0, cmbEditor.SelectedIndex)
        cmbEditor.SelectedIndex = 1
        TestGrid.Raise(cmbEditor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        ' Choosing index 1 stores that row's Id, 8, keeps the DataRow itself as DataItem, and
        ' takes the DataText from its Name.
        Assert.Equal(8, g(1, 1))
        Assert.Same(tblKind.Rows(1), g.Cells(1, 1).DataItem)
        Assert.Equal("eight", g.Cells(1, 1).DataText)
    End Sub

    <Fact>
    Public Sub CheckBoxTurnsTheValueOverWithoutAControl()
        ' CheckBox opens no control at all. Each double-click turns the value over: first from
        ' Nothing to True, then from True to False.
        Assert.Null(OpenEditor(enmInputControlType.CheckBox))
        Assert.Equal(True, g(1, 1))
        g.Down(75, 30, 2)
        Assert.Equal(False, g(1, 1))
    End Sub

    <Fact>
    Public Sub NoEditorForPlainButtonAndHeaderCells()
        Assert.Null(OpenEditor(enmInputControlType.None))
        Assert.Null(OpenEditor(enmInputControlType.Button))
        ' Row 1 becomes a header, so the same double-click on (1,1) opens no editor even with a
        ' Text input type.
        g.Rows.HeaderBottomRowIndex = 1
        g.Cols.Cols(1).StyleNew.InputControlType = enmInputControlType.Text
        g.Down(75, 30, 2)
        Assert.Null(g.Editor())
    End Sub

    <Fact>
    Public Sub CancelledValueChangeKeepsTheOldValue()
        g(1, 1) = "old"
        ' Cancelling CellDataValueChange when the editor loses focus keeps "old", yet the editor
        ' still closes.
        AddHandler g.CellDataValueChange, Sub(s, e) e.Cancel = True
        Dim txtEditor = OpenEditor(enmInputControlType.Text)
        txtEditor.Text = "new"
        TestGrid.Raise(txtEditor, "OnLeave", EventArgs.Empty)
        Assert.Equal("old", g(1, 1))
        Assert.Null(g.Editor())
    End Sub

    <Fact>
    Public Sub EscapeClosesWithoutAChange()
        g(1, 1) = 5D
        Dim nudEditor = Assert.IsType(Of NumericUpDown)(OpenEditor(enmInputControlType.NumericUpDown))
        Assert.Equal(5D, nudEditor.Value)
        nudEditor.Value = 9D
        ' Escape closes the NumericUpDown and drops its 9, so the cell keeps 5.
        TestGrid.Raise(nudEditor, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.Equal(5D, g(1, 1))
        Assert.Null(g.Editor())
    End Sub
End Class
