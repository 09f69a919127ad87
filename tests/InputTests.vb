Imports FlickGrid.FlickGrid

''' <summary>
''' マウスとキーの操作：選択、キー移動、スクロール、フリック、サイズ変更、自動追加。行は20px、列は50px。
''' </summary>
Public Class InputTests
    Inherits GridTest

    Public Sub New()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
    End Sub

    ''' <summary>
    ''' Selected lists the selected addresses as "row,col" separated by spaces. A -1 appears where a
    ''' whole row or column is selected, as in "3,-1".
    ''' </summary>
    Private Function Selected() As String
        Return String.Join(" ", g.SelectedCells.Cells.Select(Function(a) a.Row & "," & a.Col))
    End Function

    <Fact>
    Public Sub ClickSelectsACellAndRaisesSelectCellChange()
        g.SelectedMode = enmSelectedMode.SingleCell
        Dim lstTypes As New List(Of FlickGridEventArgs.enmEventType)
        ' The first click raises exactly one Change_ActiveAndSelectCell event. The cancelling
        ' handler added afterwards then stops the click at (125,50) from moving the selection or
        ' the active cell away from (1,1).
        AddHandler g.SelectCellChange, Sub(s, e) lstTypes.Add(e.EventType)
        g.Down(75, 30)
        Assert.Equal("1,1", Selected())
        Assert.Equal({1, 1}, {g.Row, g.Col})
        Assert.Equal({FlickGridEventArgs.enmEventType.Change_ActiveAndSelectCell}, lstTypes.ToArray())
        AddHandler g.SelectCellChange, Sub(s, e) e.Cancel = True
        g.Down(125, 50)
        Assert.Equal("1,1", Selected())
        Assert.Equal({1, 1}, {g.Row, g.Col})
    End Sub

    <Fact>
    Public Sub PressRaisesCellMouceClickFirstAndCancelSkipsTheSelection()
        ' With headers at row 0 and column 0, (175,50) is cell (2,3), since column 3 spans x
        ' 150-199 and row 2 spans y 40-59. One press and release raise one CellMouceClick carrying
        ' the cell's value as OldValue.
        g.Rows.MaxIndex = 5
        g.Cols.MaxIndex = 5
        g.Rows.HeaderBottomRowIndex = 0
        g.Cols.HeaderRightColIndex = 0
        g.SelectedMode = enmSelectedMode.RangeCell
        g(2, 3) = "abc"
        Dim lstArgs As New List(Of FlickGridEventArgs)
        AddHandler g.CellMouceClick, Sub(s, e) lstArgs.Add(e)
        g.Down(175, 50)
        g.Up(175, 50)
        With lstArgs.Single()
            Assert.Equal({2, 3}, {.Row, .Col})
            Assert.Equal("abc", .OldValue)
            Assert.Equal(FlickGridEventArgs.enmEventType.MouceLeftButtonSingleClick, .EventType)
        End With
        Assert.Equal({2, 3}, {g.Row, g.Col})
        Dim intSelectChanges As Integer = 0
        AddHandler g.SelectCellChange, Sub(s, e) intSelectChanges += 1
        ' Cancelling CellMouceClick at (225,90), cell (4,4), still records the event. But it
        ' leaves the active cell at (2,3) and raises no SelectCellChange.
        AddHandler g.CellMouceClick, Sub(s, e) e.Cancel = True
        g.Down(225, 90)
        g.Up(225, 90)
        Assert.Equal(2, lstArgs.Count)
        Assert.Equal({2, 3}, {g.Row, g.Col})
        Assert.Equal(0, intSelectChanges)
    End Sub

    <Fact>
    Public Sub DragSelectsARangeFromTheActiveCell()
        g.SelectedMode = enmSelectedMode.RangeCell
        g.Down(75, 30)
        ' Dragging from (1,1) to (2,2) selects their rectangle. After Up, moving the mouse no
        ' longer extends the selection.
        g.MoveTo(125, 50)
        Assert.Equal("1,1 1,2 2,1 2,2", Selected())
        g.Up(125, 50)
        g.MoveTo(25, 70)
        Assert.Equal("1,1 1,2 2,1 2,2", Selected())
        '最終行より下の空き領域の押下は何も選択しない
        g.Down(75, 150)
        Assert.Equal("1,1 1,2 2,1 2,2", Selected())
    End Sub

    <Fact>
    Public Sub HeaderClicksSelectWholeRowsOrColumnsByMode()
        g.Rows.HeaderBottomRowIndex = 0
        g.Cols.HeaderRightColIndex = 0
        g.SelectedMode = enmSelectedMode.SingleRow
        ' In SingleRow mode a click on the header column at row 3 selects the whole row ("3,-1").
        ' A click on the header row is ignored, and SingleCol mode is the mirror case.
        g.Down(25, 70)
        Assert.Equal("3,-1", Selected())
        g.Down(75, 10)
        Assert.Equal("3,-1", Selected())
        g.SelectedMode = enmSelectedMode.SingleCol
        g.Down(125, 10)
        Assert.Equal("-1,2", Selected())
        g.Down(25, 50)
        Assert.Equal("-1,2", Selected())
    End Sub

    <Fact>
    Public Sub HeaderClicksAModeCannotTakeAreIgnored()
        g.Rows.HeaderBottomRowIndex = 0
        g.Cols.HeaderRightColIndex = 0
        ' Each tuple is a mode plus a header point that mode cannot use; (25,10) is the corner
        ' cell (0,0). The test first clicks (125,50) to make (2,2) active, then checks that the
        ' header click changes neither the selection nor the active cell.
        For Each objCase In {(enmSelectedMode.SingleCell, 25, 70), (enmSelectedMode.SingleCell, 75, 10),
                             (enmSelectedMode.SingleRow, 25, 10), (enmSelectedMode.SingleCol, 25, 10),
                             (enmSelectedMode.MultiRow, 75, 10), (enmSelectedMode.MultiCol, 25, 70)}
            g.SelectedMode = objCase.Item1
            g.Down(125, 50)
            Dim strSelected As String = Selected()
            g.Down(objCase.Item2, objCase.Item3)
            Assert.Equal(strSelected, Selected())
            Assert.Equal({2, 2}, {g.Row, g.Col})
        Next
    End Sub

    <Fact>
    Public Sub ArrowHomeAndEndKeysMoveTheActiveCell()
        g.SelectedMode = enmSelectedMode.SingleCell
        ' With row 2 hidden, Down from row 1 goes straight to row 3 and Up comes straight back.
        ' End and Home move to the last and first columns, and the selection follows the active
        ' cell.
        g.Rows.Rows(2).Visible = False
        g.Down(75, 30)
        g.Key(Keys.Down)
        Assert.Equal({3, 1}, {g.Row, g.Col})
        g.Key(Keys.End)
        Assert.Equal({3, 2}, {g.Row, g.Col})
        g.Key(Keys.Home)
        Assert.Equal({3, 0}, {g.Row, g.Col})
        g.Key(Keys.Up)
        Assert.Equal({1, 0}, {g.Row, g.Col})
        Assert.Equal("1,0", Selected())
        ' Cancelling CellPreviewKeyDown stops the key from moving the active cell.
        AddHandler g.CellPreviewKeyDown, Sub(s, e) e.Cancel = True
        g.Key(Keys.Down)
        Assert.Equal({1, 0}, {g.Row, g.Col})
    End Sub

    <Fact>
    Public Sub HomeAndEndInNoneModeStayOnDataCells()
        g.Rows.HeaderBottomRowIndex = 0
        g.Cols.HeaderRightColIndex = 0
        ' No SelectedMode is set here. With header row 0 and column 0, End goes to the last data
        ' cell (3,2) and Home to the first data cell (1,1), not to (0,0).
        g.ActiveCellAddress = New Address(2, 1)
        g.Key(Keys.End)
        Assert.Equal({3, 2}, {g.Row, g.Col})
        g.Key(Keys.Home)
        Assert.Equal({1, 1}, {g.Row, g.Col})
    End Sub

    <Fact>
    Public Sub PageDownFromAPartlyScrolledTopMovesDown()
        g.Rows.MaxIndex = 50
        ' 30 px rows give 200 px room for six full rows plus 20 px of a seventh. Six Downs reach
        ' row 6 at y 180-209, which the test name takes as a partly scrolled top row; PageDown
        ' must still land on row 7.
        g.Rows.DefaultHeight = 30
        g.SelectedMode = enmSelectedMode.SingleCell
        g.Down(25, 10)
        For i As Integer = 1 To 6
            g.Key(Keys.Down)
        Next
        g.Key(Keys.PageDown)
        Assert.Equal(7, g.Row)
    End Sub

    <Fact>
    Public Sub WheelScrollbarAndPageDownScrollTheRows()
        g.Rows.MaxIndex = -1
        ' With no rows, a wheel notch leaves the top row at 0.
        g.Wheel(-120)
        Assert.Equal(0, g.Rows.MostIndex)
        g.Rows.MaxIndex = 50
        g.Wheel(-120)
        ' With 51 rows, one notch of -120 moves the top row by 6. A huge delta stops at 50, the
        ' last row, and 20 notches back stop at 0.
        Assert.Equal(6, g.Rows.MostIndex)
        g.Wheel(-12000)
        Assert.Equal(50, g.Rows.MostIndex)
        g.Wheel(120 * 20)
        Assert.Equal(0, g.Rows.MostIndex)
        g.ScrollBar = True
        ' Bar value 50 gives top row 2, and the Red row 3 is then found at y 15. This fits 50 px
        ' meaning two 20 px rows plus 10 px, which puts row 3 at y 10-29.
        TestGrid.Raise(g.Controls.OfType(Of VScrollBar)().Single(), "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, 50))
        Assert.Equal(2, g.Rows.MostIndex)
        g.Rows.Rows(3).StyleNew.BackColor = Color.Red
        Assert.Equal(Color.Red.ToArgb(), g.Pixel(25, 15))
        g.SelectedMode = enmSelectedMode.SingleCell
        g.ActiveCellAddress = New Address(5, 0)
        g.Key(Keys.PageDown)
        Assert.True(g.Rows.MostIndex > 2)
    End Sub

    <Fact>
    Public Sub FlickDragScrollsAndKeepsGoingAfterRelease()
        g.Rows.MaxIndex = 100
        g.FlickScroll = True
        ' Dragging up 60 px moves the top row by 3, which is three 20 px rows.
        g.DragUp(60)
        Assert.Equal(3, g.Rows.MostIndex)
        g.Up(100, 90)
        '離した後も減速しながらスクロールし、止まる
        Dim intLast As Integer = -1
        Dim dtStill As Date = Now
        ' The loop keeps pumping messages until MostIndex has stayed put for 300 ms. The glide
        ' must carry the top row past 10 but stop before the end.
        While Now < dtStill.AddMilliseconds(300)
            Application.DoEvents()
            If g.Rows.MostIndex <> intLast Then intLast = g.Rows.MostIndex : dtStill = Now
        End While
        Assert.InRange(g.Rows.MostIndex, 10, 99)
    End Sub

    <Fact>
    Public Sub ClosingTheFormDuringAFlickGlideEndsTheGlide()
        g.Rows.MaxIndex = 100
        g.FlickScroll = True
        g.DragUp(60)
        g.Up(100, 90)
        ' The form and the grid are disposed mid-glide. Pumping messages for 300 ms afterwards
        ' must raise nothing, and the grid must be disposed.
        g.FindForm().Dispose()
        Dim dtEnd As Date = Now.AddMilliseconds(300)
        While Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(g.IsDisposed)
    End Sub

    <Fact>
    Public Sub AGlideTickOnAGridWithoutItsWindowHandleDoesNothing()
        g.Rows.MaxIndex = 100
        g.FlickScroll = True
        g.DragUp(60)
        g.Up(100, 90)
        Dim frmHost As Form = g.FindForm()
        g.TakeOffFormAndDestroyHandle()
        ' After the handle is gone, the top row is expected to stay where it was for the whole
        ' wait.
        Dim intMost As Integer = g.Rows.MostIndex
        '20 msごとの刻みを十数回待つ間、ハンドルのないグリッドは動かず、実行も終わらない
        Threading.Thread.Sleep(300)
        Assert.Equal(intMost, g.Rows.MostIndex)
        ' TakeOffFormAndDestroyHandle leaves GridTest's Dispose with no form to reach, so the grid
        ' and the saved form are disposed here.
        g.Dispose()
        frmHost.Dispose()
    End Sub

    <Fact>
    Public Sub RowsTrimmedAtTheTopDuringAFlickKeepTheViewInPlace()
        g.Rows.MaxIndex = 20
        g.Rows.AutoAddCount = 5
        g.Rows.AutoAddMaxIndex = 22
        ' There are 21 rows, the top row is 11, and five rows are added at a time up to a cap of
        ' 22. A 10 px flick adds rows at the end and trims rows at the top.
        g.Rows.MostIndex = 11
        g(11, 0) = "top"
        g.FlickScroll = True
        g.DragUp(10)
        Assert.Equal(22, g.Rows.MaxIndex)
        ' After the trim the top row index shifts down by the trimmed count, so "top" is still the
        ' top row.
        Assert.Equal("top", g(g.Rows.MostIndex, 0))
    End Sub

    <Fact>
    Public Sub DraggingARowEdgeResizesItAndCancelRestoresIt()
        Dim lstArgs As New List(Of FlickGridEventArgs)
        AddHandler g.RowColResize, Sub(s, e) lstArgs.Add(e)
        ' Row 1's bottom edge is y 39, so pressing there and dragging 10 px down gives height 30.
        ' The RowColResize event carries 20 as OldValue and 30 as NewValue.
        g.MoveTo(10, 39)
        g.Down(10, 39)
        g.MoveTo(10, 49)
        g.Up(10, 49)
        Assert.Equal(30, g.Rows.Rows(1).Height)
        Assert.Equal({20, 30}, {lstArgs(0).OldValue, lstArgs(0).NewValue})
        Assert.Equal(FlickGridEventArgs.enmEventType.Change_Row_Height, lstArgs(0).EventType)
        AddHandler g.RowColResize, Sub(s, e) e.Cancel = True
        ' The second drag starts from the new edge at y 49. Cancelling it keeps height 30.
        g.MoveTo(10, 49)
        g.Down(10, 49)
        g.MoveTo(10, 59)
        g.Up(10, 59)
        Assert.Equal(30, g.Rows.Rows(1).Height)
        ' Column 1's right edge at x 99, moved 20 px left, already reads width 30 before any Up,
        ' so the width follows the move while the button is held.
        g.MoveTo(99, 10)
        g.Down(99, 10)
        g.MoveTo(79, 10)
        Assert.Equal(30, g.Cols.Cols(1).Width)
    End Sub

    <Fact>
    Public Sub KeyPastTheLastRowAddsRowsUnlessCancelled()
        g.SelectedMode = enmSelectedMode.SingleCell
        g.Rows.AutoAddCount = 2
        Dim lstTypes As New List(Of FlickGridEventArgs.enmEventType)
        AddHandler g.CellAutoAdd, Sub(s, e) lstTypes.Add(e.EventType)
        ' (25,70) is row 3, the last row. Down past it adds AutoAddCount=2 rows (MaxIndex 5) and
        ' moves to row 4, raising AutoAddBegin and then AutoAddAfter.
        g.Down(25, 70)
        g.Key(Keys.Down)
        Assert.Equal(5, g.Rows.MaxIndex)
        Assert.Equal(4, g.Row)
        Assert.Equal({FlickGridEventArgs.enmEventType.AutoAddBegin, FlickGridEventArgs.enmEventType.AutoAddAfter}, lstTypes.ToArray())
        g.Cols.AutoAddCount = 1
        ' (125,10) is column 2, the last column. Right past it adds one column.
        g.Down(125, 10)
        g.Key(Keys.Right)
        Assert.Equal(3, g.Cols.MaxIndex)
        AddHandler g.CellAutoAdd, Sub(s, e) e.Cancel = True
        ' (25,110) is the new last row 5 at y 100-119. With CellAutoAdd cancelled, Down adds
        ' nothing.
        g.Down(25, 110)
        g.Key(Keys.Down)
        Assert.Equal(5, g.Rows.MaxIndex)
    End Sub

    <Fact>
    Public Sub RowsAddedAtTheEndTrimTheFirstDataRowsNotTheHeader()
        g.Rows.HeaderBottomRowIndex = 0
        g.SelectedMode = enmSelectedMode.SingleCell
        g.Rows.AutoAddCount = 2
        g.Rows.AutoAddMaxIndex = 4
        ' Two rows added after row 3 would make MaxIndex 5, but the cap is 4. So one row is
        ' trimmed from the first data row 1, not from header row 0, and "two" moves up to row 1.
        g(0, 0) = "head"
        g(2, 0) = "two"
        g.Down(25, 70)
        g.Key(Keys.Down)
        Assert.Equal(4, g.Rows.MaxIndex)
        Assert.Equal({"head", "two"}, {g(0, 0), g(1, 0)})
    End Sub

    <Fact>
    Public Sub RowsAddedAtTheTopTrimTheEndThroughCellAutoRemove()
        g.SelectedMode = enmSelectedMode.SingleCell
        g.Rows.AutoAddCount = 2
        g.Rows.AutoAddMaxIndex = 4
        Dim lstRemove As New List(Of FlickGridEventArgs)
        AddHandler g.CellAutoRemove, Sub(s, e) lstRemove.Add(e)
        g(0, 0) = "top"
        g.Down(25, 10)
        ' Up from row 0 adds two rows at the top, so "top" moves to row 2. The rows past the cap
        ' of 4 are trimmed from the end, announced by one AutoRemoveBegin.
        g.Key(Keys.Up)
        Assert.Equal(4, g.Rows.MaxIndex)
        Assert.Equal("top", g(2, 0))
        Assert.Equal(FlickGridEventArgs.enmEventType.AutoRemoveBegin, lstRemove.Single().EventType)
        AddHandler g.CellAutoRemove, Sub(s, e) e.Cancel = True
        g.Rows.MostIndex = 0
        g.Down(25, 10)
        ' With CellAutoRemove cancelled, nothing is trimmed: 5 rows plus 2 added make MaxIndex 6.
        g.Key(Keys.Up)
        Assert.Equal(6, g.Rows.MaxIndex)
    End Sub
End Class
