''' <summary>
''' 描画：グリッドが表示する画像（BackgroundImage）の点で確かめます。行は20px、列は50px（規定値）。
''' </summary>
Public Class DrawTests
    Inherits GridTest

    ''' <summary>
    ''' Pixel returns Color.ToArgb values, so the expected colours are kept as ARGB integers and
    ''' compared as plain numbers.
    ''' </summary>
    Private ReadOnly White As Integer = Color.White.ToArgb()
    Private ReadOnly Red As Integer = Color.Red.ToArgb()

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from rows 0-3 at y 0-79 and
    ''' columns 0-2 at x 0-149; every pixel outside that block is grid background.
    ''' </summary>
    Public Sub New()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
    End Sub

    <Fact>
    Public Sub CellsShowStyleSelectionAndGridBackColor()
        g.SelectedMode = FlickGrid.FlickGrid.enmSelectedMode.SingleCell
        g.Cells(1, 1).StyleNew.BackColor = Color.Red
        ' The press at (125,50) falls in column 2 (x 100-149) and row 2 (y 40-59), so that cell is
        ' drawn in the Navy selection colour, while cell (1,1) at x 50-99, y 20-39 keeps its own
        ' Red.
        g.Down(125, 50)
        Assert.Equal(Red, g.Pixel(75, 30))
        Assert.Equal(Color.Navy.ToArgb(), g.Pixel(120, 50))
        Assert.Equal(White, g.Pixel(25, 10))
        ' y 90 lies below row 3's bottom at y 80 and x 200 lies right of column 2's edge at x 150,
        ' so both show the DarkGray grid back colour rather than white cell colour.
        Assert.Equal(Color.DarkGray.ToArgb(), g.Pixel(25, 90))
        Assert.Equal(Color.DarkGray.ToArgb(), g.Pixel(200, 10))
        ' x 49 is the last pixel of column 0 and y 19 the last pixel of row 0, so a cell's Gray
        ' grid line is drawn on its own right and bottom pixels.
        Assert.Equal(Color.Gray.ToArgb(), g.Pixel(49, 10))
        Assert.Equal(Color.Gray.ToArgb(), g.Pixel(25, 19))
    End Sub

    <Fact>
    Public Sub StylesApplyInCellStyleOrderThenDefault()
        g.Cells(1, 1).StyleNew.BackColor = Color.Red
        g.Cols.Cols(1).StyleNew.BackColor = Color.Blue
        g.Rows.Rows(1).StyleNew.BackColor = Color.Lime
        ' With the default order the cell style wins over the column's Blue and the row's Lime.
        ' The enum names give the lookup sequence, so Col_Cell_Row_Def asks the column first and
        ' Row_Col_Cell_Def the row.
        Assert.Equal(Red, g.Pixel(75, 30))
        g.CellStyleOrder = FlickGrid.FlickGrid.enmStyleOrder.Col_Cell_Row_Def
        Assert.Equal(Color.Blue.ToArgb(), g.Pixel(75, 30))
        g.CellStyleOrder = FlickGrid.FlickGrid.enmStyleOrder.Row_Col_Cell_Def
        Assert.Equal(Color.Lime.ToArgb(), g.Pixel(75, 30))
        ' Cell (3,2) at (125,70) has no cell, column or row style, so its colour falls through to
        ' DefaultStyle, the last source in every order.
        g.DefaultStyle.BackColor = Color.Yellow
        Assert.Equal(Color.Yellow.ToArgb(), g.Pixel(125, 70))
    End Sub

    <Fact>
    Public Sub HeadersAreNeverSelectedAndUseHeadBorderColor()
        ' Row 0 becomes a header, so the click at (75,10) selects the whole of column 1 in
        ' SingleCol mode. The header cell itself stays White while data cell (2,1) turns Navy.
        g.Rows.HeaderBottomRowIndex = 0
        g.SelectedMode = FlickGrid.FlickGrid.enmSelectedMode.SingleCol
        g.Cells.HeadBorderUnderColor = Color.Red
        g.Down(75, 10)
        Assert.Equal(White, g.Pixel(75, 10))
        Assert.Equal(Color.Navy.ToArgb(), g.Pixel(75, 50))
        ' The header row's bottom line at y 19 uses HeadBorderUnderColor, while the data row's
        ' line at y 39 keeps the ordinary Gray.
        Assert.Equal(Red, g.Pixel(75, 19))
        Assert.Equal(Color.Gray.ToArgb(), g.Pixel(75, 39))
    End Sub

    <Fact>
    Public Sub SuspendLayoutHoldsBackTheDrawUntilResumeLayout()
        ' While layout is suspended, a style change does not reach the BackgroundImage, so the
        ' cell reads White until ResumeLayout redraws it.
        g.SuspendLayout()
        g.Cells(1, 1).StyleNew.BackColor = Color.Red
        Assert.Equal(White, g.Pixel(75, 30))
        g.ResumeLayout()
        Assert.Equal(Red, g.Pixel(75, 30))
        '内部の中断（Clean、Clear）の後もレイアウトは再開している
        g.SuspendLayout()
        ' Clean and Clear suspend layout internally. The docked Panel added afterwards gets the
        ' full ClientSize only if layout is running again once they return.
        g.Clean(True)
        g.ResumeLayout()
        g.Clear(True)
        Dim pnlFill As New Panel With {.Dock = DockStyle.Fill}
        g.Controls.Add(pnlFill)
        Assert.Equal(g.ClientSize, pnlFill.Size)
    End Sub

    <Fact>
    Public Sub HiddenRowTakesNoSpace()
        g.Rows.Rows(2).StyleNew.BackColor = Color.Red
        ' With row 1 hidden, row 2 moves up to y 20-39, so the Red shows at (25,30). Row 3 moves
        ' to y 40-59, and everything from y 60 down is back colour.
        g.Rows.Rows(1).Visible = False
        Assert.Equal(Red, g.Pixel(25, 30))
        Assert.Equal(White, g.Pixel(25, 50))
        Assert.Equal(Color.DarkGray.ToArgb(), g.Pixel(25, 70))
    End Sub

    <Fact>
    Public Sub MergeIsDrawnOverItsSpanEvenWhenItsTopIsScrolledOut()
        g.Cells(1, 1).StyleNew.BackColor = Color.Red
        ' The merge covers x 50-149, y 20-59 and is painted in its top-left cell's style. The
        ' inner lines at x 99 and y 39 are painted over in Red, while the outer right edge at x
        ' 149 keeps its Gray line.
        g.AddMergeFromTo(1, 1, 2, 2)
        Assert.Equal(Red, g.Pixel(99, 30))
        Assert.Equal(Red, g.Pixel(75, 39))
        Assert.Equal(Red, g.Pixel(140, 55))
        Assert.Equal(Color.Gray.ToArgb(), g.Pixel(149, 45))
        ' With row 2 as the top row, the merge's first row 1 is off the view. The visible half at
        ' y 0-19 is still painted Red and still gets its bottom line at y 19.
        g.Rows.MostIndex = 2
        Assert.Equal(Red, g.Pixel(75, 10))
        Assert.Equal(Color.Gray.ToArgb(), g.Pixel(75, 19))
    End Sub

    <Fact>
    Public Sub BackgroundGradientAndImageFollowTheStyle()
        With g.Cells(2, 1).StyleNew
            .BackColor = Color.Red
            .BackColor2 = Color.Blue
        End With
        ' The gradient runs from BackColor on the left to BackColor2 on the right across x 50-99,
        ' so x 52 is mostly red and x 97 mostly blue.
        Assert.True(Color.FromArgb(g.Pixel(52, 50)).R > 200)
        Assert.True(Color.FromArgb(g.Pixel(97, 50)).B > 200)
        Dim bmpBack As New Bitmap(10, 6)
        Using grpBack = Graphics.FromImage(bmpBack)
            grpBack.Clear(Color.Lime)
        End Using
        g.Cells(3, 1).BackImage = bmpBack
        ' A 10x6 image centred in cell (3,1) (x 50-99, y 60-79) covers x 70-79, y 67-72. So
        ' (75,70) is lime, and (60,62), outside the image, stays White.
        g.Cells(3, 1).StyleNew.BackImgLayout = ImageLayout.Center
        Assert.Equal(Color.Lime.ToArgb(), g.Pixel(75, 70))
        Assert.Equal(White, g.Pixel(60, 62))
        g.Cells(3, 1).Style.BackImgBorder = True
        ' (70,70) is the image's left edge, which BackImgBorder draws in LightGray. Stretch then
        ' spreads the image over the whole cell, so (60,62) turns lime.
        Assert.Equal(Color.LightGray.ToArgb(), g.Pixel(70, 70))
        g.Cells(3, 1).Style.BackImgLayout = ImageLayout.Stretch
        Assert.Equal(Color.Lime.ToArgb(), g.Pixel(60, 62))
    End Sub

    <Fact>
    Public Sub ActiveCellFrameAndDebugAddressFollowTheirSettings()
        ' This counts black pixels on line y over x 101-147, inside column 2 (x 100-149) and clear
        ' of its grid lines. Active cell (1,2) spans y 20-39, so y 21 crosses the top of its
        ' frame.
        Dim fncBlack = Function(y As Integer) Enumerable.Range(101, 47).Count(Function(x) g.Pixel(x, y) = Color.Black.ToArgb())
        g.ActiveCellAddress = New FlickGrid.FlickGrid.Address(1, 2)
        Assert.Equal(0, fncBlack(21))
        g.ActiveCellDraw = FlickGrid.FlickGrid.enmActiveCellDraw.Always
        Assert.InRange(fncBlack(21), 10, 47)
        ' Lines y 41-57 lie inside cell (2,2) under the active cell. They hold no black until
        ' DebugMode draws something there.
        Assert.Equal(0, Enumerable.Range(41, 17).Sum(fncBlack))
        g.DebugMode = True
        Assert.NotEqual(0, Enumerable.Range(41, 17).Sum(fncBlack))
    End Sub

    <Fact>
    Public Sub ForeImageAndTextShareTheCellByWrap()
        Dim bmpFore As New Bitmap(10, 10)
        Using grpFore = Graphics.FromImage(bmpFore)
            grpFore.Clear(Color.Lime)
        End Using
        ' Text and image are both aligned MiddleLeft in cell (1,1), so with wrap None the text
        ' "WW" is drawn over part of the 10x10 image and hides 1 to 99 of its 100 lime pixels.
        g(1, 1) = "WW"
        g.Cells(1, 1).ForeImage = bmpFore
        With g.Cells(1, 1).StyleNew
            .TextAlign = ContentAlignment.MiddleLeft
            .ImageAlign = ContentAlignment.MiddleLeft
            .ForeTxtImgWrap = FlickGrid.FlickGrid.enmTextImageWrap.None
        End With
        '画像の既定位置（左端、x52-61, y25-34）の緑の点の数
        Dim fncLime = Function() (From x In Enumerable.Range(52, 10), y In Enumerable.Range(25, 10) Where g.Pixel(x, y) = Color.Lime.ToArgb()).Count()
        Assert.InRange(fncLime(), 1, 99)
        g.Cells(1, 1).Style.ForeTxtImgWrap = FlickGrid.FlickGrid.enmTextImageWrap.MostImage
        ' MostImage shows all 100 lime pixels at the image's default place.
        Assert.Equal(100, fncLime())
        g.Cells(1, 1).Style.ForeTxtImgWrap = FlickGrid.FlickGrid.enmTextImageWrap.MostText
        ' MostText keeps the text at the left and pushes the image right, out of x 52-61 into the
        ' range x 62-97.
        Assert.Equal(0, fncLime())
        Assert.Contains(Enumerable.Range(62, 36), Function(x) g.Pixel(x, 30) = Color.Lime.ToArgb())
        '同じ画像を持つ他のセルと呼び出し側は、Clean後もその画像を使える
        g.Cells(2, 1).ForeImage = bmpFore
        g.Cells(1, 1).Clean()
        g.Clean(True)
        g.Cells(2, 1).ForeImage = bmpFore
        g.Cells(3, 1).ForeImage = bmpFore
        g.Rows.Remove(2)
        Assert.Equal(Color.Lime.ToArgb(), bmpFore.GetPixel(0, 0).ToArgb())
        ' Removing row 2 moves row 3's image into row 2 (y 40-59), where it must still be drawn.
        Assert.Contains(Enumerable.Range(50, 50), Function(x) g.Pixel(x, 50) = Color.Lime.ToArgb())
    End Sub

    <Fact>
    Public Sub NumericTextDrawsAGraphBarAndOtherTextNone()
        ' GraphColor on column 1 draws a bar for the numeric 100 that reaches x 90. The text "abc"
        ' in row 2 draws no bar, so that row stays White at x 90.
        g.Cols.Cols(1).StyleNew.GraphColor = Color.Red
        g(1, 1) = 100
        g(2, 1) = "abc"
        Assert.NotEqual(White, g.Pixel(90, 30))
        Assert.Equal(White, g.Pixel(90, 50))
    End Sub

    <Fact>
    Public Sub CheckBoxShowsTheCellsBooleanValue()
        With g.Cols.Cols(1).StyleNew
            .InputControlType = FlickGrid.FlickGrid.enmInputControlType.CheckBox
            ' InputControlAllWaysDraw draws the check box without an editor open. The checked row
            ' 1 and unchecked row 2 must differ at x 70-79, and the unchecked box must still leave
            ' a non-white mark.
            .InputControlAllWaysDraw = True
        End With
        g(1, 1) = True
        g(2, 1) = False
        Dim lstChecked = Enumerable.Range(70, 10).Select(Function(x) g.Pixel(x, 30)).ToList()
        Dim lstUnchecked = Enumerable.Range(70, 10).Select(Function(x) g.Pixel(x, 50)).ToList()
        Assert.NotEqual(lstUnchecked, lstChecked)
        Assert.Contains(Enumerable.Range(60, 30).Select(Function(x) g.Pixel(x, 50)), Function(c) c <> White)
    End Sub

    <Fact>
    Public Sub EmptiedGridShowsBackColorAndDrawsAgain()
        ' MaxIndex -1 leaves no rows at all, so even (25,10) shows back colour. Growing back to 4
        ' rows must draw the cells again.
        g.Rows.MaxIndex = -1
        Assert.Equal(Color.DarkGray.ToArgb(), g.Pixel(25, 10))
        g.Rows.MaxIndex = 4
        Assert.Equal(White, g.Pixel(25, 10))
    End Sub

    <Fact>
    Public Sub TopRowPastTheLastRowKeepsTheScrollBarInRangeAndDrawing()
        g.ScrollBar = True
        g.Rows.HeaderBottomRowIndex = 0
        g.Rows.MaxIndex = 50
        g.Rows.MostIndex = 40
        ' Shrinking to 30 rows leaves the top row 40 past the end, and 999 is far beyond it. A
        ' WinForms ScrollBar throws if its Value is set outside its range, so these lines only
        ' pass if the grid keeps its bar value in range.
        g.Rows.MaxIndex = 30
        g.Rows.MostIndex = 999
        g.Rows.Rows(21).StyleNew.BackColor = Color.Red
        g.Rows.MostIndex = 20
        ' With header row 0 at y 0-19 and top row 20 below it at y 20-39, row 21 lands at y 40-59,
        ' so it holds (25,45).
        Assert.Equal(Red, g.Pixel(25, 45))
    End Sub

    <Fact>
    Public Sub GridsLeftToTheFinalizerDoNotEndTheProgram()
        ' These grids are never shown or disposed. An exception thrown on the finalizer thread
        ' would end the test process, so the test only needs the collection and finalizers to
        ' finish.
        For i As Integer = 1 To 20
            Dim grdLeft As New FlickGrid.FlickGrid
            grdLeft.Rows.MaxIndex = 5
        Next
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    <Fact>
    Public Sub VerticalScrollBarAppearsWhenRowsOutgrowTheHeight()
        ' The 200 px grid holds ten 20 px rows. Rows 0-3 (80 px) and rows 0-5 fit without the bar,
        ' while rows 0-20 (420 px) need it.
        g.ScrollBar = True
        Dim vsbRows As VScrollBar = g.Controls.OfType(Of VScrollBar)().Single()
        Assert.False(vsbRows.Visible)
        g.Rows.MaxIndex = 20
        Assert.True(vsbRows.Visible)
        g.Rows.MaxIndex = 5
        Assert.False(vsbRows.Visible)
    End Sub
End Class
