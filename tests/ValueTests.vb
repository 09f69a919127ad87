''' <summary>値、サイズ、挿入・削除、データバインド、検索、結合：グリッドの公開メンバーを通して。</summary>
Public Class ValueTests
    Inherits GridTest

    <Fact>
    Public Sub DefaultPropertySetsAndReadsCellValues()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
        g(2, 1) = "pear"
        ' The default property reads and writes a cell's value; a cell never set reads Nothing.
        Assert.Equal("pear", g(2, 1))
        Assert.Equal("pear", g.Cells(2, 1).DataText)
        Assert.Null(g(1, 1))
    End Sub

    <Fact>
    Public Sub ValueChangeEventCarriesOldAndNewAndCanCancel()
        Dim lstArgs As New List(Of FlickGrid.FlickGrid.FlickGridEventArgs)
        ' This value is set before the handler exists, so it raises no event that the handler
        ' could record.
        g(0, 0) = 1
        AddHandler g.CellDataValueChange, Sub(s, e)
                                              lstArgs.Add(e)
                                              e.Cancel = CInt(e.NewValue) > 5
                                          End Sub
        g(0, 0) = 2
        ' Both changes raise the event with old and new values, but 9 is over 5 and is cancelled,
        ' so the cell keeps 2.
        g(0, 0) = 9
        Assert.Equal(2, g(0, 0))
        Assert.Equal({1, 2}, lstArgs.Select(Function(e) CInt(e.OldValue)))
        Assert.Equal({2, 9}, lstArgs.Select(Function(e) CInt(e.NewValue)))
    End Sub

    <Fact>
    Public Sub FormatAndPullDownListShapeDataText()
        g.Rows.MaxIndex = 2
        g.Cols.MaxIndex = 2
        g.Cols.Cols(1).StyleNew.Format = "0.00"
        g(1, 1) = 1.5
        ' The expected text goes through ToString with the same format, so it follows the current
        ' culture's decimal mark.
        Assert.Equal((1.5).ToString("0.00"), g.Cells(1, 1).DataText)
        Dim tblKind As New DataTable
        tblKind.Columns.Add("Id", GetType(Integer))
        tblKind.Columns.Add("Name")
        tblKind.Rows.Add(7, "seven")
        g.Cols.Cols(2).StyleNew.PullDownList = New FlickGrid.FlickGrid.PullDownList(tblKind, "Name", "Id")
        g(1, 2) = 7
        ' Under a PullDownList the value alone gives no text. The text comes from the display
        ' member of DataItem.
        Assert.Equal("", g.Cells(1, 2).DataText)
        g.Cells(1, 2).DataItem = tblKind.Rows(0)
        Assert.Equal("seven", g.Cells(1, 2).DataText)
        g.Cols.Cols(2).Style.PullDownList = New FlickGrid.FlickGrid.PullDownList({New Fruit With {.Qty = 1}}, "Name", "Qty")
        g.Cells(1, 2).DataItem = New Fruit With {.Qty = 1}
        ' This Fruit has no Name set, so its DataText is empty.
        Assert.Equal("", g.Cells(1, 2).DataText)
        g.Cols.Cols(2).StyleNew.InputControlType = FlickGrid.FlickGrid.enmInputControlType.CheckBox
        ' A CheckBox input type leaves DataText empty whatever the value.
        Assert.Equal("", g.Cells(1, 2).DataText)
    End Sub

    <Fact>
    Public Sub DefaultStyleIsTheLastSourceOfDataText()
        ' No cell, row or column style exists here, so both Format and InputControlType are taken
        ' from DefaultStyle.
        g.DefaultStyle.Format = "0.000"
        g(0, 0) = 1.5
        Assert.Equal((1.5).ToString("0.000"), g.Cells(0, 0).DataText)
        g.DefaultStyle.InputControlType = FlickGrid.FlickGrid.enmInputControlType.CheckBox
        g(0, 0) = True
        Assert.Equal("", g.Cells(0, 0).DataText)
    End Sub

    <Fact>
    Public Sub CopyToCopiesEverySetting()
        Dim clsStyle As New FlickGrid.FlickGrid.Style(g) With {.GraphDirection = FlickGrid.FlickGrid.enmGraphDirection.RightToLeft,
            .BackImgBorder = True, .BackImgBorderColor = Color.Red, .InputControlAllWaysDraw = True}
        ' These settings are less common ones, and CopyTo must carry each of them into the cell's
        ' new style.
        clsStyle.CopyTo(g.Cells(0, 0).StyleNew)
        With g.Cells(0, 0).Style
            Assert.Equal(FlickGrid.FlickGrid.enmGraphDirection.RightToLeft, .GraphDirection)
            Assert.Equal({True, True}, {.BackImgBorder, .InputControlAllWaysDraw})
            Assert.Equal(Color.Red, .BackImgBorderColor)
        End With
    End Sub

    <Fact>
    Public Sub HeaderSizeFollowsItsRowsAndColumnsAndSizesBelowOneAreUnset()
        g.Rows.MaxIndex = 4
        g.Cols.MaxIndex = 4
        g.Rows.HeaderBottomRowIndex = 1
        g.Cols.HeaderRightColIndex = 2
        g.Rows.Rows(0).Height = 25
        g.Cols.Cols(0).Width = 70
        ' Header rows 0-1 give 25+20=45 px, and header columns 0-2 give 70+50+50=170 px. Hiding
        ' row 0 and column 0 leaves 20 and 100.
        Assert.Equal({45, 170}, {g.Rows.HeaderHeight, g.Cols.HeaderWidth})
        g.Rows.Rows(0).Visible = False
        g.Cols.Cols(0).Visible = False
        Assert.Equal({20, 100}, {g.Rows.HeaderHeight, g.Cols.HeaderWidth})
        ' Sizes below 1 read back as 0, and such a row still counts at the default 20 px: with row
        ' 0 hidden, HeaderHeight is still 20.
        g.Rows.Rows(1).Height = -5
        g.Cols.Cols(4).Width = -5
        Assert.Equal({0, 0}, {g.Rows.Rows(1).Height, g.Cols.Cols(4).Width})
        Assert.Equal(20, g.Rows.HeaderHeight)
    End Sub

    <Fact>
    Public Sub MaxIndexSizesGridAndShrinkingClearsCells()
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 3
        g(5, 3) = "x"
        ' Reading outside 0..MaxIndex throws IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Function() g(6, 0))
        Assert.Throws(Of IndexOutOfRangeException)(Function() g(0, 4))
        g.Rows.MaxIndex = 4
        ' Shrinking the rows to 4 drops the value in row 5, so growing back gives an empty row.
        g.Rows.MaxIndex = 5
        Assert.Null(g(5, 3))
        ' -1 is allowed for an empty grid (other tests use it), but -2 throws
        ' ApplicationException.
        Assert.Throws(Of ApplicationException)(Sub() g.Cols.MaxIndex = -2)
        AddHandler g.RowColMaxIndexChange, Sub(s, e) e.Cancel = True
        g.Rows.MaxIndex = 9
        ' A cancelled RowColMaxIndexChange keeps the old size.
        Assert.Equal(5, g.Rows.MaxIndex)
    End Sub

    <Fact>
    Public Sub CleanEmptiesTheBodyAndClearShrinksToTheHeader()
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 4
        g.Rows.HeaderBottomRowIndex = 0
        g.Cols.HeaderRightColIndex = 0
        Dim subFill = Sub()
                       For intRow As Integer = 0 To g.Rows.MaxIndex
                           For intCol As Integer = 0 To g.Cols.MaxIndex
                               g(intRow, intCol) = intRow & "," & intCol
                           Next
                       Next
                   End Sub
        subFill()
        g.Rows.Rows(2).Height = 30
        ' Clean(True) empties the body cells and resets body heights to 0, but keeps the header
        ' row and column values and the grid's size.
        g.Clean(True)
        Assert.Equal({Nothing, Nothing, Nothing}, {g(1, 1), g(2, 3), g(5, 4)})
        Assert.Equal(0, g.Rows.Rows(2).Height)
        Assert.Equal({"0,0", "0,3", "2,0"}, {g(0, 0), g(0, 3), g(2, 0)})
        Assert.Equal({5, 4}, {g.Rows.MaxIndex, g.Cols.MaxIndex})
        subFill()
        ' Clear(True) shrinks the grid to header row 0 and column 0, keeping their values. Cells
        ' grown back afterwards start empty, and Clear(False) drops the header value too.
        g.Clear(True)
        Assert.Equal({0, 0}, {g.Rows.MaxIndex, g.Cols.MaxIndex})
        Assert.Equal("0,0", g(0, 0))
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 4
        Assert.Null(g(2, 3))
        g.Clear(False)
        Assert.Equal({0, 0}, {g.Rows.MaxIndex, g.Cols.MaxIndex})
        Assert.Null(g(0, 0))
    End Sub

    <Fact>
    Public Sub InsertAndRemoveShiftValuesSettingsAndActiveCell()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
        For intRow As Integer = 0 To 3
            g(intRow, 0) = intRow
        Next
        g.Rows.Rows(2).Height = 30
        g.ActiveCellAddress = New FlickGrid.FlickGrid.Address(3, 0)
        ' Insert(1) puts a blank row 1 in place. The rows below shift down together with their
        ' settings, so row 2's height 30 moves to row 3 and the active row 3 becomes 4.
        g.Rows.Insert(1)
        Assert.Equal(4, g.Rows.MaxIndex)
        Assert.Null(g(1, 0))
        Assert.Equal({0, 1, 2, 3}, {g(0, 0), g(2, 0), g(3, 0), g(4, 0)})
        Assert.Equal(30, g.Rows.Rows(3).Height)
        Assert.Equal(4, g.Row)
        ' Remove(0) shifts the rows back up, so the active row 4 becomes 3.
        g.Rows.Remove(0)
        Assert.Equal({1, 2, 3}, {g(1, 0), g(2, 0), g(3, 0)})
        Assert.Equal(3, g.Row)
        g(0, 2) = "c"
        ' Column removal and insertion shift values the same way: "c" goes from column 2 to column
        ' 1 and back to 2.
        g.Cols.Remove(1)
        Assert.Equal("c", g(0, 1))
        g.Cols.Insert(0)
        Assert.Equal("c", g(0, 2))
        ' After the removal MaxIndex is 3, so row 4 does not exist and Remove throws.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() g.Rows.Remove(4))
        AddHandler g.RowColMaxIndexChange, Sub(s, e) e.Cancel = True
        g.Rows.Insert(0)
        Assert.Equal(3, g.Rows.MaxIndex)
    End Sub

    <Fact>
    Public Sub InsertAtMinusOneAppendsAndShiftsNothing()
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 5
        g.Cols.Cols(2).Width = 70
        g.ActiveCellAddress = New FlickGrid.FlickGrid.Address(4, 4)
        ' Insert(-1) appends at the end and shifts nothing, so the active cell stays at (4,4) and
        ' column 2 keeps width 70. The new column reads width 0, the unset size.
        g.Rows.Insert(-1)
        g.Cols.Insert(-1)
        Assert.Equal({6, 6}, {g.Rows.MaxIndex, g.Cols.MaxIndex})
        Assert.Equal({4, 4}, {g.Row, g.Col})
        Assert.Equal({70, 0}, {g.Cols.Cols(2).Width, g.Cols.Cols(3).Width})
    End Sub

    <Fact>
    Public Sub DataTableSourceFillsHeadersAndRows()
        Dim tblFruit As New DataTable
        tblFruit.Columns.Add("Name")
        tblFruit.Columns.Add("Qty", GetType(Integer)).Caption = "Count"
        tblFruit.Rows.Add("apple", 3)
        tblFruit.Rows.Add("pear", DBNull.Value)
        g.DataSource = tblFruit
        ' A DataTable adds header row 0 and column 0. Row 0 holds "Row" and the column captions
        ' (Caption "Count" rather than the name "Qty"), while column 0 numbers the rows from 1.
        Assert.Equal({2, 2, 0, 0}, {g.Rows.MaxIndex, g.Cols.MaxIndex, g.Rows.HeaderBottomRowIndex, g.Cols.HeaderRightColIndex})
        Assert.Equal({"Row", "Name", "Count"}, {g(0, 0), g(0, 1), g(0, 2)})
        ' DBNull is stored as it is, not turned into Nothing.
        Assert.Equal({2, "pear", DBNull.Value}, {g(2, 0), g(2, 1), g(2, 2)})
        ' An object that is not a list of data throws ApplicationException.
        Assert.Throws(Of ApplicationException)(Sub() g.DataSource = New Object())
    End Sub

    <Fact>
    Public Sub ListSourceHasOneHeaderRowAndColumn()
        ' A list of plain values gives one data column headed with the type name "Int32"; rows 1-3
        ' hold the items.
        g.DataSource = New List(Of Integer) From {10, 20, 30}
        Assert.Equal({3, 1, 0, 0}, {g.Rows.MaxIndex, g.Cols.MaxIndex, g.Rows.HeaderBottomRowIndex, g.Cols.HeaderRightColIndex})
        Assert.Equal({"Int32", 10, 30}, {g(0, 1), g(1, 1), g(3, 1)})
        ' A Queue, which is not an IList, is taken as a source too.
        g.DataSource = New Queue(Of String)({"a", "b"})
        Assert.Equal({"String", "a", "b"}, {g(0, 1), g(1, 1), g(2, 1)})
    End Sub

    Public Class Fruit
        ''' <summary>
        ''' The Description attribute supplies Name's header text. Qty has no such attribute, so its
        ''' header is the property name.
        ''' </summary>
        <System.ComponentModel.Description("名前")>
        Public Property Name As String
        Public Property Qty As Integer
    End Class

    <Fact>
    Public Sub ObjectListSourceMakesAColumnPerProperty()
        g.DataSource = {New Fruit With {.Name = "apple", .Qty = 3}, New Fruit With {.Name = "pear", .Qty = 5}}
        Assert.Equal({"名前", "Qty"}, {g(0, 1), g(0, 2)})
        Assert.Equal({"pear", 5}, {g(2, 1), g(2, 2)})
    End Sub

    <Fact>
    Public Sub FindComparesValuesNotReferences()
        g.Rows.MaxIndex = 4
        g.Cols.MaxIndex = 2
        g.Rows.HeaderBottomRowIndex = 0
        ' "aB" below is built at run time as a new string instance, so FindRow(1, "aB") finding
        ' row 3 shows values are compared, not references.
        g(1, 1) = 4
        g(2, 1) = 5
        g(3, 1) = String.Concat("a", "b".ToUpper())
        g(3, 2) = 5
        Assert.Equal(2, g.FindRow(1, 5))
        Assert.Equal(3, g.FindRow(1, "aB"))
        ' With the fourth argument True, the string "5" finds the integer 5. With the fifth
        ' argument True, the search for 4 is expected to return row 2, not row 1 where 4 was put.
        Assert.Equal(2, g.FindRow(1, "5", -1, True))
        Assert.Equal(2, g.FindRow(1, 4, -1, False, True))
        Assert.Equal(-1, g.FindRow(1, 6))
        Assert.Equal(3, g.FindRow({1, 2}, {"aB", 5}))
        Assert.Equal(2, g.FindCol(3, 5))
        ' X is the row and Y the column, since 5 was first put at row 2, column 1.
        Assert.Equal(New Point(2, 1), g.FindRowCol(5))
        Assert.Equal(New Point(3, 2), g.FindRowCol(5, 2, 2))
        Assert.Equal(New Point(2, 1), g.FindColRow(5))
        '複数条件は全ての条件が揃う行（列）だけを返す
        g(4, 1) = 4
        g(4, 2) = 5
        Assert.Equal(-1, g.FindRow({1, 2}, {5, 5}))
        Assert.Equal(4, g.FindRow({1, 2}, {4, 5}))
        Assert.Equal(-1, g.FindCol({2, 4}, {5, 5}))
        ' Column 3 is past MaxIndex 2, so the search throws. Arrays of different lengths throw
        ' ApplicationException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() g.FindRow(3, 5))
        Assert.Throws(Of ApplicationException)(Function() g.FindRow({1, 2}, {5}))
    End Sub

    <Fact>
    Public Sub MergeStoresSpanAndOffsetsAndIsRemovedWhole()
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 5
        ' The top-left cell stores the span beyond itself (1 row, 2 columns), and the bottom-right
        ' cell stores the negative offset back to the top-left (-1,-2).
        g.AddMergeFromTo(1, 1, 2, 3)
        Assert.Equal({1, 2}, {g.GetMergeInfo(1, 1).Row, g.GetMergeInfo(1, 1).Col})
        Assert.Equal({-1, -2}, {g.GetMergeInfo(2, 3).Row, g.GetMergeInfo(2, 3).Col})
        Assert.Null(g.GetMergeInfo(3, 1))
        ' Deleting over any one cell inside a merge removes the whole merge.
        g.DelMergeFromTo(2, 2, 2, 2)
        Assert.Null(g.GetMergeInfo(1, 1))
        Assert.Null(g.GetMergeInfo(2, 3))
        g.AddMergeFromTo(4, 3, 4, 4)
        ' Row 4, columns 3-4, is already merged, so LeftBottom keeps the full width and cuts the
        ' height. The new merge is row 3, columns 1-4, span (0,3).
        g.AddMergeFromTo(3, 1, 4, 4, FlickGrid.FlickGrid.enmMergePriority.LeftBottom)
        Assert.Equal({0, 3}, {g.GetMergeInfo(3, 1).Row, g.GetMergeInfo(3, 1).Col})
        Assert.Equal({0, 1}, {g.GetMergeInfo(4, 3).Row, g.GetMergeInfo(4, 3).Col})
        ' Without a priority the new block replaces the merges it overlaps: the (3,1) merge is
        ' gone and (3,3)-(4,4) spans (1,1).
        g.AddMergeFromTo(3, 3, 4, 4)
        Assert.Null(g.GetMergeInfo(3, 1))
        Assert.Equal({1, 1}, {g.GetMergeInfo(3, 3).Row, g.GetMergeInfo(3, 3).Col})
    End Sub

    <Fact>
    Public Sub MergePrioritiesCutTheBlockBeforeAnExistingMerge()
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 5
        g.AddMergeFromTo(1, 3, 2, 3)
        ' The existing merge at (1,3)-(2,3) blocks this block under LeftBottom, so no merge starts
        ' at (1,1).
        g.AddMergeFromTo(1, 1, 3, 4, FlickGrid.FlickGrid.enmMergePriority.LeftBottom)
        Assert.Null(g.GetMergeInfo(1, 1))
        g.AddMergeFromTo(4, 3, 4, 4)
        ' BottomLeft keeps the full height and cuts the width before column 3. The result is rows
        ' 3-4, columns 1-2 (span (1,1)), and the (4,3)-(4,4) merge stays.
        g.AddMergeFromTo(3, 1, 4, 4, FlickGrid.FlickGrid.enmMergePriority.BottomLeft)
        Assert.Equal({1, 1}, {g.GetMergeInfo(3, 1).Row, g.GetMergeInfo(3, 1).Col})
        Assert.Equal({0, 1}, {g.GetMergeInfo(4, 3).Row, g.GetMergeInfo(4, 3).Col})
    End Sub

    <Fact>
    Public Sub CellVisibleFollowsRowAndColumn()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 3
        Assert.True(g.Cells(2, 1).Visible)
        ' Hiding row 2 hides its cells but not the cells of other rows.
        g.Rows.Rows(2).Visible = False
        Assert.False(g.Cells(2, 1).Visible)
        Assert.True(g.Cells(1, 1).Visible)
    End Sub
End Class
