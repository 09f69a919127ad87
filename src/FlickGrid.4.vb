Imports System.Drawing.Drawing2D

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "サブルーチン"

    ''' <summary>
    ''' Draws a bar in the cell for the percentage in wS. CDbl throws on text that is not numeric,
    ''' and zero or negative values draw nothing.
    ''' </summary>
    Private Sub DrawGraph(ByVal gcr As Color, ByVal wS As String, ByVal grpDrc As enmGraphDirection, ByVal wRctBk As RectangleF)
        ' DrawCellOne calls this only after Double.TryParse has accepted the same text. Values
        ' above 100 are not capped, so the bar can run past the padded area, and only the clip
        ' that DrawCellOne sets keeps it inside the cell.
        Dim wd As Double = CDbl(wS)
        If wd <= 0 Then Exit Sub

        Dim cellWidth As Single = wRctBk.Width
        ' hsv holds {alpha, hue, saturation, value} in the order ConvertToHSV packs them. In every
        ' ConvertToColor call below, scaling hsv(0) changes alpha, scaling hsv(2) changes
        ' saturation and scaling hsv(3) changes brightness.
        Dim hsv() As Double = ConvertToHSV(gcr)
        ' Entries are left padding, top padding, inner width and inner height of the cell.
        Dim barMargin() As Integer = New Integer() {
            m_clsCells.GraphPadding.Left,
            m_clsCells.GraphPadding.Top,
            cellWidth - (m_clsCells.GraphPadding.Left + m_clsCells.GraphPadding.Right),
            wRctBk.Height - (m_clsCells.GraphPadding.Top + m_clsCells.GraphPadding.Bottom)}
        ' barWidth is the bar's length along whichever axis it grows on, not always its horizontal
        ' size.
        Dim barWidth As Integer
        If grpDrc = enmGraphDirection.LeftToRight OrElse grpDrc = enmGraphDirection.RightToLeft Then
            ' Bar length scales the inner extent by the percentage. An inner width of 80 at 25
            ' gives 20.
            barWidth = CInt(barMargin(2) * (wd / 100))
        Else
            ' Any direction other than the two horizontal ones grows vertically and scales the
            ' inner height: an inner height of 40 at 50 gives 20.
            barWidth = CInt(barMargin(3) * (wd / 100))
        End If

        ' Left-to-right and the vertical directions keep xOffset at 0, so the bar starts at the
        ' left padding.
        Dim xOffset As Integer = 0
        If grpDrc = enmGraphDirection.RightToLeft Then
            ' Right-to-left bars end at the right edge: 80 - 20 = 60 px shift. The bottom-to-top
            ' case below works the same way vertically.
            xOffset = barMargin(2) - barWidth
        End If
        Dim yOffset As Integer = 0
        If grpDrc = enmGraphDirection.BottomToTop Then
            ' With an inner height of 40 and a 10 px bar, the bar is shifted 30 px down so it sits
            ' on the lower edge.
            yOffset = barMargin(3) - barWidth
        End If

        ' From here on the grown dimension holds the bar length, so every rectangle below is sized
        ' to the bar, not the cell.
        If grpDrc = enmGraphDirection.LeftToRight OrElse grpDrc = enmGraphDirection.RightToLeft Then
            barMargin(2) = barWidth
        Else
            barMargin(3) = barWidth
        End If

        ' Thickness of the shading strip drawn under the bar. Horizontal bars use half the bar
        ' thickness, capped by the bottom padding less 2. Vertical bars scale that padding by the
        ' percentage. Never less than 1.
        Dim skewWidth As Integer = 0
        If wd > 0 Then
            If grpDrc = enmGraphDirection.LeftToRight OrElse grpDrc = enmGraphDirection.RightToLeft Then
                ' Horizontal example: an inner height of 16 and a bottom padding of 6 give 8,
                ' which is capped to 6 - 2 = 4. A bottom padding of 2 or less pushes the cap to 0
                ' or below, and the floor that follows lifts it back to 1.
                skewWidth = CInt(barMargin(3) / 2)
                If skewWidth > m_clsCells.GraphPadding.Bottom - 2 Then
                    skewWidth = m_clsCells.GraphPadding.Bottom - 2
                End If
                If skewWidth < 1 Then
                    skewWidth = 1
                End If
            Else
                ' Vertical example: a bottom padding of 6 gives 4, and at 50 percent CInt(4 * 0.5)
                ' = 2.
                skewWidth = m_clsCells.GraphPadding.Bottom - 2
                skewWidth = CInt(skewWidth * (wd / 100))
                If skewWidth < 1 Then
                    skewWidth = 1
                End If
            End If
        End If
        ' This is taken after the overwrite above, so it is half the bar length for horizontal
        ' bars and half the inner width for vertical ones. It can be 0, and the layer loop then
        ' raises the affected rectangles to 1 px.
        Dim highlightWidth As Integer = CInt(barMargin(2) / 2)

        ' A small percentage in a small cell can round barWidth to 0. These floors keep every
        ' layer rectangle built from barMargin at least 1 px.
        If barMargin(2) < 1 Then barMargin(2) = 1
        If barMargin(3) < 1 Then barMargin(3) = 1
        If skewWidth < 1 Then skewWidth = 1

        ' Each row is one layer: start color, end color, brush rectangle, fill rectangle (Nothing
        ' means the same as the brush), gradient mode. Layers are painted in row order, so later
        ' ones cover earlier ones.
        Dim grad(,) As Object
        ' ReDim bounds are inclusive, so this gives 7 layers of 5 entries each. The painting loop
        ' reads the layer count from GetUpperBound(0), so adding a layer only needs a larger first
        ' bound and a new row.
        ReDim grad(6, 4)
        ' Shading fades from 70 % alpha and 30 % saturation down to fully transparent.
        grad(0, 0) = ConvertToColor(hsv(0) * 0.7, hsv(1), hsv(2) * 0.3, hsv(3))
        grad(0, 1) = ConvertToColor(0, hsv(1), hsv(2) * 0.3, hsv(3))
        ' Layer 0 starts 1 px above the bar's lower edge and reaches skewWidth px down into the
        ' bottom padding.
        grad(0, 2) = New Rectangle(m_clsCells.GraphPadding.Left, m_clsCells.GraphPadding.Top + barMargin(3) - 1, barMargin(2), skewWidth)
        grad(0, 3) = Nothing
        grad(0, 4) = LinearGradientMode.Vertical

        ' Layer 1 is the bar body, inset 2 px at top and bottom, shading horizontally from the
        ' half-brightness color to the full color. With a 3 px bar its height would be -1, which
        ' the loop raises to 1.
        grad(1, 0) = ConvertToColor(hsv(0), hsv(1), hsv(2), hsv(3) * 0.5)
        grad(1, 1) = gcr
        grad(1, 2) = New Rectangle(m_clsCells.GraphPadding.Left, m_clsCells.GraphPadding.Top + 2, barMargin(2), barMargin(3) - 4)
        grad(1, 3) = Nothing
        grad(1, 4) = LinearGradientMode.Horizontal

        ' Layers 2 and 3 fill the 2 px bands that the body leaves free above and below it. The top
        ' band fades vertically, the bottom band horizontally.
        grad(2, 0) = gcr
        grad(2, 1) = ConvertToColor(hsv(0), hsv(1), hsv(2), hsv(3) * 0.5)
        grad(2, 2) = New Rectangle(m_clsCells.GraphPadding.Left, m_clsCells.GraphPadding.Top, barMargin(2), 2)
        grad(2, 3) = Nothing
        grad(2, 4) = LinearGradientMode.Vertical

        grad(3, 0) = gcr
        grad(3, 1) = ConvertToColor(hsv(0), hsv(1), hsv(2), hsv(3) * 0.5)
        grad(3, 2) = New Rectangle(m_clsCells.GraphPadding.Left, m_clsCells.GraphPadding.Top + barMargin(3) - 2, barMargin(2), 2)
        grad(3, 3) = Nothing
        grad(3, 4) = LinearGradientMode.Horizontal

        ' Layer 4 is a 1 px highlight one row below the top, running from the bar color to white
        ' over the first half of the bar. Its fill rectangle lies 1 px right of its brush
        ' rectangle, so the painted pixels are offset from the gradient by one pixel.
        grad(4, 0) = gcr
        grad(4, 1) = Color.White
        grad(4, 2) = New Rectangle(m_clsCells.GraphPadding.Left + 1, m_clsCells.GraphPadding.Top + 1, highlightWidth, 1)
        grad(4, 3) = New Rectangle(m_clsCells.GraphPadding.Left + 2, m_clsCells.GraphPadding.Top + 1, highlightWidth, 1)
        grad(4, 4) = LinearGradientMode.Horizontal

        ' Layer 5 mirrors layer 4 at the far end, from white back to the bar color. With an 80 px
        ' bar and a left padding of 2, highlightWidth is 40 and the fill covers x = 42 to 81,
        ' ending on the bar's last column.
        grad(5, 0) = Color.White
        grad(5, 1) = gcr
        grad(5, 2) = New Rectangle(m_clsCells.GraphPadding.Left + barMargin(2) - highlightWidth - 1, m_clsCells.GraphPadding.Top + 1, highlightWidth, 1)
        grad(5, 3) = New Rectangle(m_clsCells.GraphPadding.Left + barMargin(2) - highlightWidth + 0, m_clsCells.GraphPadding.Top + 1, highlightWidth, 1)
        grad(5, 4) = LinearGradientMode.Horizontal

        ' Layer 6 is a 1 px vertical line on the bar's last column, fading downward from the
        ' desaturated color to the half-brightness one. It is painted last, so it lies over the
        ' ends of the earlier layers.
        grad(6, 0) = ConvertToColor(hsv(0), hsv(1), hsv(2) * 0.3, hsv(3))
        grad(6, 1) = ConvertToColor(hsv(0), hsv(1), hsv(2), hsv(3) * 0.5)
        grad(6, 2) = New Rectangle(m_clsCells.GraphPadding.Left + barMargin(2) - 1, m_clsCells.GraphPadding.Top, 1, barMargin(3))
        grad(6, 3) = Nothing
        grad(6, 4) = LinearGradientMode.Vertical

        ' Each slot is read back with CType, so every row must hold Color, Color, Rectangle,
        ' Rectangle or Nothing, and a gradient mode, in that order.
        For i As Integer = 0 To grad.GetUpperBound(0)
            Dim c1 As Color = CType(grad(i, 0), Color)
            Dim c2 As Color = CType(grad(i, 1), Color)
            Dim r1 As Rectangle = CType(grad(i, 2), Rectangle)
            ' LinearGradientBrush throws on a rectangle with zero width or height, hence the 1 px
            ' minimum.
            If r1.Height < 1 Then r1.Height = 1
            ' A vertical bar wider than it is tall, or a tiny bar, can leave a rectangle here with
            ' a non-positive size.
            If r1.Width < 1 Then r1.Width = 1
            Dim r2 As Rectangle = CType(grad(i, 3), Rectangle)
            ' An unset Rectangle in the object array compares equal to Nothing, so the brush
            ' rectangle is reused for the fill.
            If r2 = Nothing Then r2 = r1
            If r2.Height < 1 Then r2.Height = 1
            If r2.Width < 1 Then r2.Width = 1
            ' Layer rectangles are relative to the cell. They are moved to the cell origin plus
            ' the direction offset just before painting.
            r1.X += CInt(wRctBk.X) + xOffset
            r1.Y += CInt(wRctBk.Y) + yOffset
            r2.X += CInt(wRctBk.X) + xOffset
            r2.Y += CInt(wRctBk.Y) + yOffset
            ' The gradient mode is boxed in the Object array, so it is read back as an Integer and
            ' then converted to LinearGradientMode.
            Dim m As LinearGradientMode = CInt(grad(i, 4))
            ' A new brush is made and disposed for every layer.
            Using gb As Drawing2D.LinearGradientBrush = New LinearGradientBrush(r1, c1, c2, m)
                ' m_g is the off-screen Graphics that the resize handler creates over the
                ' control's background bitmap.
                m_g.FillRectangle(gb, r2)
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Returns {alpha 0-255, hue in whole degrees, saturation 0-1, value 0-1}. Hue stays 0 for
    ''' grays and black.
    ''' </summary>
    Private Function ConvertToHSV(ByVal c As Drawing.Color) As Double()
        ' Alpha passes through on its 0-255 scale. Only R, G and B are normalized to 0-1 below.
        Dim a As Integer = c.A
        Dim h As Integer
        Dim s As Double
        Dim v As Double
        Dim R As Double = c.R / 255
        Dim G As Double = c.G / 255
        Dim B As Double = c.B / 255
        Dim max As Double = Math.Max(Math.Max(R, G), B)
        Dim min As Double = Math.Min(Math.Min(R, G), B)
        ' When all three channels are equal the hue has no meaning, so h keeps its default of 0.
        If max - min <> 0 Then
            ' Ties go to the first branch that matches: yellow (255, 255, 0) takes the red branch
            ' and gets 60 * (1 - 0) / 1 = 60.
            If c.R >= c.G AndAlso c.R >= c.B Then
                ' A red-dominant hue can come out negative, down to -60. ConvertToColor handles
                ' this without wrapping: hue -30 gives Floor(-0.5) = -1, VB Mod keeps the sign
                ' (-1), so Case Else applies with f = 0.5, the same as for hue 330.
                h = CInt(60 * (G - B) / (max - min) + 0)
            ElseIf c.G >= c.R AndAlso c.G >= c.B Then
                ' Green-dominant hues fall between 60 and 180. Pure green gives 60 * (0 - 0) / 1 +
                ' 120 = 120.
                h = CInt(60 * (B - R) / (max - min) + 120)
            Else
                ' Blue-dominant hues fall between 180 and 300, and pure blue gives 240. CInt
                ' rounds, so the hue is kept only to whole degrees.
                h = CInt(60 * (R - G) / (max - min) + 240)
            End If
        End If
        ' Black has max 0, so saturation stays 0 and the result is {alpha, 0, 0, 0}.
        If max <> 0 Then
            s = (max - min) / max
        End If
        v = max
        ' The Integer alpha and hue are widened into the Double array. Callers that pass the hue
        ' on to ConvertToColor have it narrowed back to Integer.
        Return New Double() {a, h, s, v}
    End Function
    ''' <summary>
    ''' Takes arguments in the order ConvertToHSV returns them (a, h, s, v). Alpha is on the 0-255
    ''' scale, s and v on 0-1.
    ''' </summary>
    Private Function ConvertToColor(ByVal a As Double, ByVal h As Integer, ByVal s As Double, ByVal v As Double) As Color
        ' Zero saturation means hue does not matter, so every channel equals the value.
        If s = 0 Then Return Color.FromArgb(CInt(a), CInt(v * 255), CInt(v * 255), CInt(v * 255))
        ' The sector chooses one of the channel orders below, and f is the fraction of the way
        ' through it. A hue of 200 gives Floor(3.33) = 3 and f = 0.33.
        Dim iSector As Integer = CInt(Math.Floor(h / 60) Mod 6)
        Dim f As Double = h / 60 - iSector
        ' p, q and t are the low, falling and rising channel levels on 0-255. Floor truncates, so
        ' v = 1 gives iV = 255.
        Dim iP As Integer = CInt(Math.Floor(v * (1 - s) * 255))
        Dim iQ As Integer = CInt(Math.Floor(v * (1 - (f * s)) * 255))
        Dim iT As Integer = CInt(Math.Floor(v * (1 - ((1 - f) * s)) * 255))
        Dim iV As Integer = CInt(Math.Floor(v * 255))
        ' CInt rounds half to even, so the shading layer's alpha 255 * 0.7 = 178.5 becomes 178.
        ' Color.FromArgb throws if any component falls outside 0-255.
        Dim ia As Integer = CInt(a)
        Select Case iSector
            ' Worked case: h = 30, s = 1, v = 1 gives sector 0, f = 0.5, iV = 255, iT =
            ' Floor(127.5) = 127 and iP = 0, so the result is (255, 127, 0).
            Case 0 : Return Color.FromArgb(ia, iV, iT, iP)
            Case 1 : Return Color.FromArgb(ia, iQ, iV, iP)
            Case 2 : Return Color.FromArgb(ia, iP, iV, iT)
            Case 3 : Return Color.FromArgb(ia, iP, iQ, iV)
            Case 4 : Return Color.FromArgb(ia, iT, iP, iV)
            Case Else : Return Color.FromArgb(ia, iV, iP, iQ)
        End Select
    End Function
    ''' <summary>
    ''' 1領域分のセルを描画します。intX,intYは先頭セルの描画位置、intCol,intRowは先頭の列・行、
    ''' intLeft,intTopは領域の左端・上端です。見出し領域は見出しの行・列まで、それ以外はMaxIndexか
    ''' コントロールの端までを描画し、行・列の末端より先はGridBackColorのままとします。
    ''' </summary>
    Private Sub DrawCell(ByVal intX As Integer, ByVal intY As Integer, ByVal intCol As Integer, ByVal intRow As Integer, ByVal intLeft As Integer, ByVal intTop As Integer, ByVal enmHeader As enmIsHeaderCell)
        ' In header areas DrawCellOne draws no selection, active-cell state or input control, and
        ' the header border colors are used when they are set.
        Dim blnHead As Boolean = enmHeader <> enmIsHeaderCell.None
        Dim intEdRow As Integer = m_clsRows.MaxIndex
        Dim intEdCol As Integer = m_clsCols.MaxIndex
        ' A column-header area runs down only to the last header row, a row-header area runs right
        ' only to the last header column, and the corner area is limited both ways.
        If enmHeader = enmIsHeaderCell.RowColHeader OrElse enmHeader = enmIsHeaderCell.ColHeader Then intEdRow = m_clsRows.HeaderBottomRowIndex
        If enmHeader = enmIsHeaderCell.RowColHeader OrElse enmHeader = enmIsHeaderCell.RowHeader Then intEdCol = m_clsCols.HeaderRightColIndex
        ' Merge origins already drawn in this call are recorded here, so a merged block reached
        ' through several of its cells is painted once.
        Dim lstMerge As New List(Of Address)
        Dim intR0, intC0 As Integer

        ' The region from intLeft, intTop to the control's right and bottom edges is cleared
        ' first. Any part that no cell covers keeps this color.
        m_g.FillRectangle(m_blsGridBackColor, intLeft, intTop, Me.Width - intLeft, Me.Height - intTop)
        '見出しの境界線色は、無指定（Color.Empty。PenによってはARGB値0で返る）時はセルの境界線色
        Using penRight As New Pen(If(blnHead AndAlso m_clsCells.HeadBorderRightColor.ToArgb() <> 0, m_clsCells.HeadBorderRightColor, m_clsCells.BorderRightColor)), _
              penUnder As New Pen(If(blnHead AndAlso m_clsCells.HeadBorderUnderColor.ToArgb() <> 0, m_clsCells.HeadBorderUnderColor, m_clsCells.BorderUnderColor))
            ' wY, wX, wH, wW, wRow, wCol, wCell, wAdr and wRctBk are not locals. DrawCellOne and
            ' DrawGraph read wRctBk, so it must describe the cell or block being drawn before each
            ' DrawCellOne call.
            wY = intY
            ' Rows are walked from intRow and the walk stops once a row would start below the
            ' control. Hidden rows are passed over without advancing wY.
            For intR As Integer = intRow To intEdRow
                If wY >= Me.Height Then Exit For
                wRow = m_clsRows.Rows2(intR)
                ' An index with no RowData is treated as a visible row.
                If wRow Is Nothing OrElse wRow.Visible Then
                    wH = GetRowHeight(intR)
                    wX = intX
                    For intC As Integer = intCol To intEdCol
                        ' Columns mirror the row walk: the walk stops past the right edge, and
                        ' hidden columns are skipped without advancing wX.
                        If wX >= Me.Width Then Exit For
                        wCol = m_clsCols.Cols2(intC)
                        If wCol Is Nothing OrElse wCol.Visible Then
                            wW = GetColWidth(intC)
                            wRctBk = New RectangleF(wX, wY, wW, wH)
                            intR0 = intR
                            intC0 = intC
                            wCell = m_clsCells.Cells2(intR, intC)
                            wAdr = Nothing
                            If wCell IsNot Nothing Then wAdr = wCell.MergeSize
                            ' A cell inside a merged block holds a negative offset back to its
                            ' origin in MergeSize, while the origin holds the block's extent. A
                            ' cell at (5, 3) with offset (-1, -1) leads to origin (4, 2). An
                            ' origin extent of (1, 2) then spans rows 4 to 5 and columns 2 to 4.
                            If wAdr IsNot Nothing AndAlso wAdr.Row + wAdr.Col < 0 Then
                                '結合範囲内のセルは結合元セルに従う
                                intR0 += wAdr.Row
                                intC0 += wAdr.Col
                                ' If there is no cell at the origin, the null-conditional yields
                                ' Nothing and the visited cell is drawn on its own.
                                wAdr = m_clsCells.Cells2(intR0, intC0)?.MergeSize
                            End If
                            If wAdr Is Nothing Then
                                ' An unmerged cell uses wRctBk as set above, and its range is just
                                ' the one cell.
                                DrawCellOne(intR, intC, intR, intC, blnHead, penRight, penUnder)
                            ElseIf Not lstMerge.Contains(New Address(intR0, intC0)) Then
                                '結合セルは結合元セルの位置から結合範囲全体へ1度だけ描画（結合元がスクロールで隠れていても）
                                lstMerge.Add(New Address(intR0, intC0))
                                ' The block's rectangle is moved back by the visible sizes from
                                ' the origin up to the current cell and then sized to the whole
                                ' extent. With the origin in column 2, the first visited cell in
                                ' column 4 and 50 px columns, X moves back 100 px. When the
                                ' current cell is the origin, both back-spans are empty and give
                                ' 0.
                                wRctBk = New RectangleF(wX - GetSpanSize(False, intC0, intC - 1), wY - GetSpanSize(True, intR0, intR - 1), _
                                                        GetSpanSize(False, intC0, intC0 + wAdr.Col), GetSpanSize(True, intR0, intR0 + wAdr.Row))
                                DrawCellOne(intR0, intC0, intR0 + wAdr.Row, intC0 + wAdr.Col, blnHead, penRight, penUnder)
                            End If
                            ' wX advances by this column's width only, not by the block's width.
                            ' The later cells of a merged block are therefore still visited, and
                            ' lstMerge skips them.
                            wX += wW
                        End If
                    Next
                    wY += wH
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' wRctBkの位置に1セル（結合時はintRow2,intCol2までの結合範囲）の背景、グラフ、入力コントロール、
    ''' 前景、境界線、アクティブセル枠を描画します。
    ''' </summary>
    Private Sub DrawCellOne(ByVal intRow As Integer, ByVal intCol As Integer, ByVal intRow2 As Integer, ByVal intCol2 As Integer, ByVal blnHead As Boolean, ByVal penRight As Pen, ByVal penUnder As Pen)
        ' wCell is reloaded at the origin address. For a merged block, the caller's wCell can be a
        ' different cell of the block.
        wCell = m_clsCells.Cells2(intRow, intCol)
        ' The styles come back in priority order, and every StyleValue call below takes the first
        ' style that sets the property.
        Dim clsStyles() As Style = GetStyles(wCell, intRow, intCol)
        ' For a merged block, the cell counts as active when the active cell lies anywhere in the
        ' block's range.
        Dim blnActive As Boolean = Not blnHead AndAlso m_adrActiveCell.Row >= intRow AndAlso m_adrActiveCell.Row <= intRow2 AndAlso _
                                   m_adrActiveCell.Col >= intCol AndAlso m_adrActiveCell.Col <= intCol2
        '選択セル（-1は行全体・列全体）。見出しは選択表示しない
        Dim blnSelected As Boolean = False
        If Not blnHead AndAlso m_enmSelectedMode <> enmSelectedMode.None Then
            ' Selection is tested against the origin address only. An entry (-1, 3) selects every
            ' row in column 3, and (-1, -1) selects every cell.
            For Each adr As Address In m_clsSelectedCells.Cells
                If (adr.Row = -1 OrElse adr.Row = intRow) AndAlso (adr.Col = -1 OrElse adr.Col = intCol) Then blnSelected = True
            Next
        End If
        ' The clip is intersected with the cell here and restored at the end, so backgrounds,
        ' graph, images and text cannot paint outside this cell.
        Dim stt As GraphicsState = m_g.Save()
        m_g.SetClip(wRctBk, CombineMode.Intersect)

        '背景
        Dim clrBack As Color = StyleValue(clsStyles, Function(s) s.BackColor, Color.Empty)
        ' Setting a second background color switches to a gradient that starts from BackColor. An
        ' unset BackColor is Color.Empty, whose ARGB is 0, so such a gradient starts fully
        ' transparent.
        Dim clrBack2 As Color = StyleValue(clsStyles, Function(s) s.BackColor2, Color.Empty)
        If blnSelected Then
            ' The selection color replaces any background set by a style.
            m_g.FillRectangle(m_blsSelectedCellBackColor, wRctBk)
        ElseIf Not clrBack2.IsEmpty Then
            Using bls As New LinearGradientBrush(wRctBk, clrBack, clrBack2, StyleValue(clsStyles, Function(s) s.BackColorMode, LinearGradientMode.Horizontal))
                m_g.FillRectangle(bls, wRctBk)
            End Using
        ElseIf Not clrBack.IsEmpty Then
            Using bls As New SolidBrush(clrBack)
                m_g.FillRectangle(bls, wRctBk)
            End Using
        End If

        '背景イメージ
        If wCell IsNot Nothing AndAlso wCell.BackImage IsNot Nothing Then
            wImg = wCell.BackImage
            ' With no layout set, the image is drawn at its natural size from the cell's top-left
            ' corner.
            Dim enmLayout As ImageLayout = StyleValue(clsStyles, Function(s) s.BackImgLayout, ImageLayout.None)
            wRctFr = New RectangleF(wRctBk.Location, wImg.Size)
            If enmLayout = ImageLayout.Tile OrElse enmLayout = ImageLayout.Stretch Then
                wRctFr = wRctBk
            ElseIf enmLayout = ImageLayout.Center Then
                wRctFr = GetAlignRect(wImg.Size, wRctBk, ContentAlignment.MiddleCenter)
            ElseIf enmLayout = ImageLayout.Zoom Then
                ' Zoom keeps the aspect ratio: a 100 x 40 cell and a 50 x 50 image give a ratio of
                ' 0.8, so the image is drawn 40 x 40 and centered 30 px in.
                wRatio = Math.Min(wRctBk.Width / wImg.Width, wRctBk.Height / wImg.Height)
                wRctFr = GetAlignRect(New SizeF(wImg.Width * wRatio, wImg.Height * wRatio), wRctBk, ContentAlignment.MiddleCenter)
            End If
            If enmLayout = ImageLayout.Tile Then
                Using bls As New TextureBrush(wImg)
                    ' A TextureBrush tiles from the Graphics origin, so it is shifted to make the
                    ' tiles start at the cell's corner.
                    bls.TranslateTransform(wRctBk.X, wRctBk.Y)
                    m_g.FillRectangle(bls, wRctBk)
                End Using
            Else
                m_g.DrawImage(wImg, wRctFr)
            End If
            ' The frame follows wRctFr, so it outlines the drawn image, which is the whole cell
            ' only for Tile and Stretch. The -1 keeps its right and bottom lines inside that
            ' rectangle.
            If StyleValue(clsStyles, Function(s) s.BackImgBorder, False) Then
                Dim clrFrame As Color = StyleValue(clsStyles, Function(s) s.BackImgBorderColor, Color.Empty)
                Using pen As New Pen(If(clrFrame.IsEmpty, Color.LightGray, clrFrame))
                    m_g.DrawRectangle(pen, wRctFr.X, wRctFr.Y, wRctFr.Width - 1, wRctFr.Height - 1)
                End Using
            End If
        End If

        'グラフ（数値のテキストのみ）
        wS = String.Empty
        ' Without a cell the text stays empty, which gives no graph and no text.
        If wCell IsNot Nothing Then wS = wCell.DataText
        Dim clrGraph As Color = StyleValue(clsStyles, Function(s) s.GraphColor, Color.Empty)
        Dim dblValue As Double
        ' The graph needs both a graph color and text that parses as a number. The parsed value
        ' itself is not used, because DrawGraph converts the text again.
        If Not clrGraph.IsEmpty AndAlso Double.TryParse(wS, dblValue) Then
            DrawGraph(clrGraph, wS, StyleValue(clsStyles, Function(s) s.GraphDirection, enmGraphDirection.LeftToRight), wRctBk)
        End If

        '入力コントロール（常に描画、又はアクティブセルのみ）
        wRct = New RectangleF(wRctBk.X + m_clsCells.Padding.Left, wRctBk.Y + m_clsCells.Padding.Top, _
                              wRctBk.Width - m_clsCells.Padding.Horizontal, wRctBk.Height - m_clsCells.Padding.Vertical)
        ' Header cells never get an input control.
        wInpTp = enmInputControlType.None
        If Not blnHead Then wInpTp = StyleValue(clsStyles, Function(s) s.InputControlType, enmInputControlType.None)
        ' The control image is drawn when this cell is active, or on every cell when its style
        ' asks for it.
        wInpDr = blnActive OrElse StyleValue(clsStyles, Function(s) s.InputControlAllWaysDraw, False)
        If wInpDr Then
            Select Case wInpTp
                Case enmInputControlType.CheckBox, enmInputControlType.CheckBoxEx
                    ' The 13 x 13 box is centered for CheckBox and left-aligned for CheckBoxEx. In
                    ' both cases the text area loses 15 px on the left. The box shows as checked
                    ' only when DataValue is a Boolean True.
                    wRctCtl = Rectangle.Round(GetAlignRect(New SizeF(13, 13), wRct, If(wInpTp = enmInputControlType.CheckBox, ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft)))
                    ControlPaint.DrawCheckBox(m_g, wRctCtl, If(wCell IsNot Nothing AndAlso TypeOf wCell.DataValue Is Boolean AndAlso CBool(wCell.DataValue), ButtonState.Checked, ButtonState.Normal))
                    wRct = New RectangleF(wRct.X + 15, wRct.Y, wRct.Width - 15, wRct.Height)
                Case enmInputControlType.PullDownList, enmInputControlType.DateTimePicker, enmInputControlType.NumericUpDown
                    ' The 16 px button sits 1 px in from the cell's right edge and is 1 px shorter
                    ' than the cell, which keeps it clear of the border lines drawn last.
                    wRctCtl = New Rectangle(CInt(wRctBk.Right) - 17, CInt(wRctBk.Y), 16, CInt(wRctBk.Height) - 1)
                    wRct.Width -= 16
                    If wInpTp = enmInputControlType.NumericUpDown Then
                        ' Integer division splits the height: 20 px gives 10 and 10, while 21 px
                        ' gives 10 for the up button and 11 for the down button.
                        ControlPaint.DrawScrollButton(m_g, wRctCtl.X, wRctCtl.Y, wRctCtl.Width, wRctCtl.Height \ 2, ScrollButton.Up, ButtonState.Normal)
                        ControlPaint.DrawScrollButton(m_g, wRctCtl.X, wRctCtl.Y + wRctCtl.Height \ 2, wRctCtl.Width, wRctCtl.Height - wRctCtl.Height \ 2, ScrollButton.Down, ButtonState.Normal)
                    Else
                        ControlPaint.DrawComboButton(m_g, wRctCtl, ButtonState.Normal)
                    End If
                Case enmInputControlType.Button
                    ' A Button covers the whole cell and leaves the text area unchanged, so the
                    ' text is drawn on top of it.
                    ControlPaint.DrawButton(m_g, Rectangle.Round(wRctBk), ButtonState.Normal)
            End Select
        End If

        '前景イメージとテキスト（回り込み補正）
        wTxtA = StyleValue(clsStyles, Function(s) s.TextAlign, CType(0, ContentAlignment))
        ' As for wTxtA above, 0 matches no ContentAlignment member and means unset. GetAlignment
        ' maps 0 to Near both ways, so the default is top-left.
        wImgA = StyleValue(clsStyles, Function(s) s.ImageAlign, CType(0, ContentAlignment))
        wWrap = StyleValue(clsStyles, Function(s) s.ForeTxtImgWrap, enmTextImageWrap.MostText)
        wImg = Nothing
        If wCell IsNot Nothing Then wImg = wCell.ForeImage
        If wImg IsNot Nothing Then
            wRctFr = GetAlignRect(wImg.Size, wRct, wImgA)
            ' Wrapping only applies when there is text. MostImage example: a 16 px left-aligned
            ' image in a 100 px area starting at x 0 leaves the text x 16 and width 84. MostText
            ' instead measures the text with the control font, places it by the text alignment,
            ' and aligns the image within the space beside it.
            If wS <> String.Empty AndAlso wWrap = enmTextImageWrap.MostImage Then
                'イメージを優先し、テキストはイメージの脇の残り領域へ
                wRct = GetRestRect(wRct, wRctFr, wImgA)
            ElseIf wS <> String.Empty AndAlso wWrap = enmTextImageWrap.MostText Then
                'テキストを優先し、イメージはテキストの脇の残り領域へ
                wRctFr = GetAlignRect(wImg.Size, GetRestRect(wRct, GetAlignRect(m_g.MeasureString(wS, Me.Font), wRct, wTxtA), wTxtA), wImgA)
            End If
            m_g.DrawImage(wImg, wRctFr)
        End If
        ' Selected cells use the selected fore color. Otherwise the text color falls back to
        ' Color.Empty when no style sets ForeColor.
        Using blsFore As New SolidBrush(If(blnSelected, m_blsSelectedCellForeColor.Color, StyleValue(clsStyles, Function(s) s.ForeColor, Color.Empty)))
            ' wSf is reused for every cell. Both of its alignments are set again here each time,
            ' and the debug branch overwrites them.
            wSf.Alignment = GetAlignment(wTxtA, False)
            wSf.LineAlignment = GetAlignment(wTxtA, True)
            m_g.DrawString(wS, Me.Font, blsFore, wRct, wSf)
            If m_blnDebugMode Then
                wSf.Alignment = StringAlignment.Far
                wSf.LineAlignment = StringAlignment.Far
                ' In debug mode, the origin address is written in the bottom-right corner of the
                ' full cell rectangle.
                m_g.DrawString(String.Format("({0},{1})", intRow, intCol), Me.Font, blsFore, wRctBk, wSf)
            End If
        End Using

        '境界線とアクティブセル枠
        m_g.DrawLine(penRight, wRctBk.Right - 1, wRctBk.Top, wRctBk.Right - 1, wRctBk.Bottom - 1)
        ' This line and the right line before it sit on the last pixel column and row inside the
        ' cell, so the clip keeps them. Each cell draws only its right and bottom edges, and the
        ' neighbouring cells' lines form the left and top edges.
        m_g.DrawLine(penUnder, wRctBk.Left, wRctBk.Bottom - 1, wRctBk.Right - 1, wRctBk.Bottom - 1)
        ' With WithFocus, the frame shows only while the control has focus, which is why the focus
        ' handlers redraw the grid.
        If blnActive AndAlso (m_enmActiveCellDraw = enmActiveCellDraw.Always OrElse (m_enmActiveCellDraw = enmActiveCellDraw.WithFocus AndAlso Me.Focused)) Then
            ' The frame is inset 1 px and shrunk by 3, so it lies inside the border lines drawn
            ' above.
            m_g.DrawRectangle(m_penSelectedCell, wRctBk.X + 1, wRctBk.Y + 1, wRctBk.Width - 3, wRctBk.Height - 3)
        End If
        ' This returns to the state saved before the clip, so the next cell is not limited by this
        ' cell's rectangle.
        m_g.Restore(stt)
    End Sub

    ''' <summary>
    ''' CellStyleOrderの名前の順（Cell,Row,Col,Def）にセル・行・列のスタイルと規定スタイルを返します。
    ''' </summary>
    Private Function GetStyles(ByVal clsCell As CellData, ByVal intRow As Integer, ByVal intCol As Integer) As Style()
        Dim lstStyles As New List(Of Style)
        ' The order comes from the enum value's name split at underscores. Each part adds one
        ' style, and any part other than Cell, Row or Col adds the default style.
        For Each strKind As String In m_enmCellStyleOrder.ToString().Split("_"c)
            Select Case strKind
                Case "Cell"
                    ' Missing cell, row or column data adds nothing, so the array can be shorter
                    ' than the number of parts.
                    If clsCell IsNot Nothing Then lstStyles.Add(clsCell.Style)
                Case "Row"
                    If m_clsRows.Rows2(intRow) IsNot Nothing Then lstStyles.Add(m_clsRows.Rows2(intRow).Style)
                Case "Col"
                    If m_clsCols.Cols2(intCol) IsNot Nothing Then lstStyles.Add(m_clsCols.Cols2(intCol).Style)
                Case Else
                    lstStyles.Add(m_clsDefaultStyle)
            End Select
        Next
        Return lstStyles.ToArray()
    End Function

    ''' <summary>
    ''' 優先順のスタイルから、初期値（objUnset）以外が設定されている最初の値を返します。
    ''' </summary>
    Private Function StyleValue(Of T)(ByVal clsStyles() As Style, ByVal fncGet As Func(Of Style, T), ByVal objUnset As T) As T
        For Each clsStyle As Style In clsStyles
            ' A style whose value equals objUnset is passed over. A value equal to the sentinel
            ' can therefore never override a lower style: a cell style with BackImgBorder False
            ' does not hide a row style's True. fncGet runs twice for the style that matches.
            If clsStyle IsNot Nothing AndAlso Not Object.Equals(fncGet(clsStyle), objUnset) Then Return fncGet(clsStyle)
        Next
        ' Callers test this sentinel with IsEmpty or use it directly as the default.
        Return objUnset
    End Function

    ''' <summary>
    ''' 可視の行（blnRow=True）又は列のintFrom～intToの高さ・幅の合計を返します。
    ''' </summary>
    Private Function GetSpanSize(ByVal blnRow As Boolean, ByVal intFrom As Integer, ByVal intTo As Integer) As Integer
        Dim intSize As Integer = 0
        ' Both ends are inclusive. When intTo is below intFrom the loop does not run and the
        ' result is 0, which DrawCell relies on when the visited cell is the merge origin. Hidden
        ' entries add nothing, and absent ones count as visible.
        For i As Integer = intFrom To intTo
            If blnRow Then
                If m_clsRows.Rows2(i) Is Nothing OrElse m_clsRows.Rows2(i).Visible Then intSize += GetRowHeight(i)
            Else
                If m_clsCols.Cols2(i) Is Nothing OrElse m_clsCols.Cols2(i).Visible Then intSize += GetColWidth(i)
            End If
        Next
        Return intSize
    End Function

    ''' <summary>
    ''' ContentAlignmentの横位置（blnVertical=Falseの時）又は縦位置を返します。Near=0,Center=1,Far=2。
    ''' </summary>
    Private Function GetAlignment(ByVal enmAlign As ContentAlignment, ByVal blnVertical As Boolean) As StringAlignment
        ' ContentAlignment uses one bit per position: &H1-&H4 for the top row, &H10-&H40 for the
        ' middle row and &H100-&H400 for the bottom row, with left, center and right as the 1, 2
        ' and 4 digit of each group. &H444 catches any right, &H222 any center, &H700 the bottom
        ' row and &H70 the middle row. MiddleRight (&H40) gives Far horizontally and Center
        ' vertically.
        If (enmAlign And If(blnVertical, &H700, &H444)) <> 0 Then Return StringAlignment.Far
        If (enmAlign And If(blnVertical, &H70, &H222)) <> 0 Then Return StringAlignment.Center
        Return StringAlignment.Near
    End Function

    ''' <summary>
    ''' rctの中でenmAlignの位置に置いたszの大きさの領域を返します。
    ''' </summary>
    Private Function GetAlignRect(ByVal sz As SizeF, ByVal rct As RectangleF, ByVal enmAlign As ContentAlignment) As RectangleF
        ' The StringAlignment value 0, 1 or 2, halved, gives 0, 0.5 or 1 of the free space: a 20
        ' px item centered in a 100 px rectangle starts 40 px in. An item larger than the
        ' rectangle gives negative free space and overhangs both sides evenly when centered.
        Return New RectangleF(rct.X + (rct.Width - sz.Width) * GetAlignment(enmAlign, False) / 2, _
                              rct.Y + (rct.Height - sz.Height) * GetAlignment(enmAlign, True) / 2, sz.Width, sz.Height)
    End Function

    ''' <summary>
    ''' rctのうち、enmAlignで置かれたrctUsedの脇（右寄せ時は左側、それ以外は右側）の残り領域を返します。
    ''' </summary>
    Private Function GetRestRect(ByVal rct As RectangleF, ByVal rctUsed As RectangleF, ByVal enmAlign As ContentAlignment) As RectangleF
        ' Right-aligned example: rct at X 0 with width 100 and rctUsed at X 70 give X 0 and width
        ' 70. Otherwise rctUsed at X 0 with width 30 gives X 30 and width 70. Max holds the width
        ' at 0 when rctUsed runs past the edge.
        If GetAlignment(enmAlign, False) = StringAlignment.Far Then
            Return New RectangleF(rct.X, rct.Y, Math.Max(0, rctUsed.X - rct.X), rct.Height)
        End If
        Return New RectangleF(rctUsed.Right, rct.Y, Math.Max(0, rct.Right - rctUsed.Right), rct.Height)
    End Function
    ''' <summary>
    ''' Shows or hides the scroll bars from the total height of all rows and width of all columns,
    ''' and sets their ranges and positions from the current top-left row and column.
    ''' </summary>
    Private Sub ScrollBarAutoVisible()
        ' When scroll bars are turned off, all three controls are hidden and nothing else is
        ' computed.
        If m_blnScrollBar = False Then
            With Me
                .VScrollBar1.Visible = False
                .HScrollBar1.Visible = False
                .lbl2.Visible = False
            End With
            Exit Sub
        End If
        With Me
            ' These start as the full client size and lose a bar's thickness below when the other
            ' bar is needed.
            Dim hgtC As Integer = Me.ClientRectangle.Height
            Dim wdtC As Integer = Me.ClientRectangle.Width
            Dim wdtLeftHead As Integer
            Dim iTopAdj, iLftAdj As Integer
            Dim hgtTopHead As Integer
            Dim blnVS, blnHS As Boolean
            wY = 0
            iTopAdj = 0
            hgtTopHead = 0
            ' The walk covers every row from 0, header rows included, so the bar value is measured
            ' from the top of row 0.
            For wR = 0 To .m_clsRows.MaxIndex
                If wR = .m_clsRows.MostIndex2 Then
                    ' The vertical bar's value is the pixel position of the first shown row plus
                    ' the part of it already scrolled off. A top row past MaxIndex is never met,
                    ' so the value is kept within the bar's range below.
                    iTopAdj = wY + Math.Abs(.m_intAdjustY)
                End If
                wRow = .m_clsRows.Rows2(wR)
                ' A row with no data counts at default height, a hidden row counts as 0, and a
                ' non-positive height falls back to the default. ScrollBar_Scroll must size rows
                ' the same way or scroll values drift from rows.
                If wRow Is Nothing Then
                    wY += .m_clsRows.DefaultHeight
                Else
                    If wRow.Visible = True Then
                        If wRow.Height > 0 Then
                            wY += wRow.Height
                        Else
                            wY += .m_clsRows.DefaultHeight
                        End If
                    End If
                End If
                ' Rows up to the header bottom stay fixed, so their total height is the scroll
                ' minimum and is taken off the page size.
                If wR = .m_clsRows.HeaderBottomRowIndex Then
                    ' hgtTopHead is the height of rows 0 through HeaderBottomRowIndex.
                    hgtTopHead = wY
                End If
            Next
            wX = 0
            iLftAdj = 0
            wdtLeftHead = 0
            ' Columns repeat the row walk: MostIndex2 gives the first shown column, and
            ' HeaderRightColIndex marks the fixed width on the left.
            For wC = 0 To .m_clsCols.MaxIndex
                If wC = .m_clsCols.MostIndex2 Then
                    iLftAdj = wX + Math.Abs(.m_intAdjustX)
                End If
                wCol = .m_clsCols.Cols2(wC)
                If wCol Is Nothing Then
                    wX += .m_clsCols.DefaultWidth
                Else
                    If wCol.Visible = True Then
                        If wCol.Width > 0 Then
                            wX += wCol.Width
                        Else
                            wX += .m_clsCols.DefaultWidth
                        End If
                    End If
                End If
                If wC = .m_clsCols.HeaderRightColIndex Then
                    wdtLeftHead = wX
                End If
            Next
            ' Showing one bar shrinks the client area for the other, so the test runs twice.
            ' Content 500 px wide in a 510 px client needs no horizontal bar until a vertical bar
            ' takes its width.
            blnVS = wY > hgtC
            ' This first test uses the full client area. The second test, after the shrink below,
            ' is the one that decides.
            blnHS = wX > wdtC
            If blnVS = True Then
                wdtC -= .VScrollBar1.Width
            End If
            If blnHS = True Then
                hgtC -= .HScrollBar1.Height
            End If
            blnVS = wY > hgtC
            blnHS = wX > wdtC
            ' The layout suspends are paired with ResumeLayout at the end, after sizes, ranges and
            ' visibility are all set.
            .VScrollBar1.SuspendLayout()
            .HScrollBar1.SuspendLayout()
            ' When both bars show, each is shortened by the other's thickness so that they meet at
            ' the corner label instead of overlapping.
            If blnVS = True AndAlso blnHS = True Then
                .VScrollBar1.Height = Me.ClientRectangle.Height - .HScrollBar1.Height
                .HScrollBar1.Width = Me.ClientRectangle.Width - .VScrollBar1.Width
            ElseIf blnVS = True Then
                .VScrollBar1.Height = Me.ClientRectangle.Height
            ElseIf blnHS Then
                .HScrollBar1.Width = Me.ClientRectangle.Width
            End If
            If wY > 0 Then
                If blnVS = True Then
                    ' Example: 1000 px of rows, a 300 px bar and 20 px of header rows give Minimum
                    ' 20, Maximum 998 and LargeChange 280. By user input a WinForms scroll bar
                    ' reaches at most Maximum - LargeChange + 1, which is 719 here.
                    .VScrollBar1.Minimum = hgtTopHead
                    .VScrollBar1.Maximum = wY - 2
                    .VScrollBar1.LargeChange = .VScrollBar1.Height - hgtTopHead
                    ' Assigning a Value outside Minimum to Maximum throws, so the saved position
                    ' is clamped into the range.
                    .VScrollBar1.Value = Math.Min(Math.Max(iTopAdj, .VScrollBar1.Minimum), .VScrollBar1.Maximum)
                End If
            End If
            ' The horizontal bar is set up the same way from the column widths.
            If wX > 0 Then
                If blnHS = True Then
                    .HScrollBar1.Minimum = wdtLeftHead
                    .HScrollBar1.Maximum = wX - 2
                    .HScrollBar1.LargeChange = .HScrollBar1.Width - wdtLeftHead
                    .HScrollBar1.Value = Math.Min(Math.Max(iLftAdj, .HScrollBar1.Minimum), .HScrollBar1.Maximum)
                End If
            End If
            ' A bar that is not needed is hidden and keeps whatever range it had before.
            .VScrollBar1.Visible = blnVS
            .HScrollBar1.Visible = blnHS
            ' The label fills the corner square between the bars, so it is shown only when both
            ' bars are.
            .lbl2.Visible = (blnVS And blnHS)
            .VScrollBar1.ResumeLayout()
            .HScrollBar1.ResumeLayout()
        End With
    End Sub
    ''' <summary>
    ''' Turns a scroll bar's new pixel value into the first shown row or column plus a negative
    ''' pixel offset, then redraws.
    ''' </summary>
    Private Sub ScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles VScrollBar1.Scroll, HScrollBar1.Scroll
        ' suspendLayout2 here and ResumeLayout2(False) below bracket the index update.
        suspendLayout2()
        ' The value counts pixels from the top of row 0, header rows included, matching how
        ' ScrollBarAutoVisible builds iTopAdj.
        Dim ptrSb As Integer = e.NewValue
        If sender Is VScrollBar1 Then
            wR = 0
            Do
                ' A hidden row keeps height 0, so it uses up no pixels and the walk passes over
                ' it.
                Dim wH As Integer = 0
                wRow = m_clsRows.Rows2(wR)
                If wRow Is Nothing Then
                    wH = m_clsRows.DefaultHeight
                Else
                    If wRow.Visible = True Then
                        If wRow.Height > 0 Then
                            wH = wRow.Height
                        Else
                            wH = m_clsRows.DefaultHeight
                        End If
                    End If
                End If
                ' Pixel scroll value becomes a top row index plus a pixel offset. With 20 px rows
                ' and a value of 50, rows 0 and 1 use up 40 px, row 2 becomes the top row and
                ' m_intAdjustY becomes -10, so its upper 10 px are hidden.
                If ptrSb < wH Then
                    m_intAdjustY = ptrSb * -1
                    ptrSb = 0
                    Exit Do
                ElseIf ptrSb = wH Then
                    m_intAdjustY = 0
                    ptrSb -= wH
                Else
                    ptrSb -= wH
                End If
                wR += 1
            Loop While ptrSb <> 0
            ' Skip hidden rows so MostIndex2 lands on a visible row, or on an index where Rows2
            ' gives Nothing (drawn at default height).
            Do
                wRow = m_clsRows.Rows2(wR)
                If wRow Is Nothing Then
                    Exit Do
                ElseIf wRow.Visible Then
                    Exit Do
                End If
                wR += 1
            Loop
            ' ScrollBarAutoVisible reads MostIndex2 back to place the bar.
            m_clsRows.MostIndex2 = wR
        Else
            wC = 0
            Do
                Dim wW As Integer = 0
                wCol = m_clsCols.Cols2(wC)
                If wCol Is Nothing Then
                    wW = m_clsCols.DefaultWidth
                Else
                    If wCol.Visible = True Then
                        If wCol.Width > 0 Then
                            wW = wCol.Width
                        Else
                            wW = m_clsCols.DefaultWidth
                        End If
                    End If
                End If
                If ptrSb < wW Then
                    m_intAdjustX = ptrSb * -1
                    ptrSb = 0
                    Exit Do
                ElseIf ptrSb = wW Then
                    m_intAdjustX = 0
                    ptrSb -= wW
                Else
                    ptrSb -= wW
                End If
                wC += 1
            Loop While ptrSb <> 0
            ' Same conversion for columns. Partial scroll into the first shown column goes into
            ' m_intAdjustX as a negative pixel count.
            Do
                wCol = m_clsCols.Cols2(wC)
                If wCol Is Nothing Then
                    Exit Do
                ElseIf wCol.Visible Then
                    Exit Do
                End If
                wC += 1
            Loop
            m_clsCols.MostIndex2 = wC
        End If
        ResumeLayout2(False)
        ' The redraw runs after both indexes and offsets are updated.
        DrawGrid()
    End Sub
    'リサイズイベント（まずsystem.windows.forms.userControl）クラスのOnResizeが呼ばれる
    'オーバーライドせずに、このイベントプロシージャを作成
    Private Sub UnfiniGrid_SizeChanged(sender As Object, _
      e As System.EventArgs) Handles Me.SizeChanged
        ' The off-screen bitmap and its Graphics are rebuilt at the new client size on every
        ' resize. All drawing into m_g goes into this buffer.
        suspendLayout2()
        ' Detach the bitmap before disposing it so the control never holds a disposed background
        ' image.
        Me.BackgroundImage = Nothing
        If Not m_g Is Nothing Then
            m_g.Dispose()
        End If
        If Not m_Img Is Nothing Then
            m_Img.Dispose()
        End If
        m_g = Nothing
        m_Img = Nothing
        ' A Bitmap cannot have zero width or height. At zero size the buffer and its Graphics stay
        ' Nothing.
        If Me.Width <> 0 AndAlso Me.Height <> 0 Then
            ' The new bitmap starts blank, and the DrawGrid call at the end fills it.
            m_Img = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            m_g = Graphics.FromImage(m_Img)
            With Me
                ' Scroll bars and the corner label are pinned to the right and bottom edges after
                ' every resize.
                VScrollBar1.Left = .ClientRectangle.Width - VScrollBar1.Width
                HScrollBar1.Top = .ClientRectangle.Height - HScrollBar1.Height
                lbl2.Left = .ClientRectangle.Width - lbl2.Width
                lbl2.Top = .ClientRectangle.Height - lbl2.Height
            End With
        End If
        ' The control shows whatever is drawn into m_g as its background. At zero size this
        ' assigns Nothing.
        Me.BackgroundImage = m_Img
        ResumeLayout2(False)
        DrawGrid()
    End Sub
    ''' <summary>
    ''' Redrawing on focus changes makes the active-cell frame appear or disappear in WithFocus
    ''' mode, since DrawCellOne checks Me.Focused. The flag is set only after the redraw.
    ''' </summary>
    Private Sub AGrid_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        DrawGrid()
        m_blnLostFocus = True
    End Sub
    ''' <summary>
    ''' Redrawing here brings the WithFocus active-cell frame back.
    ''' </summary>
    Private Sub AGrid_GotFocus(sender As Object, e As System.EventArgs) Handles Me.GotFocus
        DrawGrid()
    End Sub

    ''' <summary>
    ''' Releases the timer, the brushes and the row, column and cell collections, leaving each field
    ''' Nothing. DrawCellOne and SelectedCellRefresh read these fields, so neither can run
    ''' afterwards.
    ''' </summary>
    Private Sub MeDispose()
        ' The flick timer is stopped first, so that no tick runs against the cleared grid.
        If ThTimer IsNot Nothing Then ThTimer.Dispose()
        ' Clear runs first, while the row, column and cell collections are still assigned.
        Clear(False)
        m_clsDefaultStyle = Nothing
        If Not m_blsGridBackColor Is Nothing Then
            m_blsGridBackColor.Dispose()
        End If
        m_blsGridBackColor = Nothing
        ' The list is emptied and dropped, but m_clsSelectedCells itself stays assigned.
        m_clsSelectedCells.Cells.Clear()
        m_clsSelectedCells.Cells = Nothing
        ' These brushes are disposed without a Nothing check, so they must exist before this runs.
        m_blsSelectedCellBackColor.Dispose()
        m_blsSelectedCellBackColor = Nothing
        m_blsSelectedCellForeColor.Dispose()
        m_blsSelectedCellForeColor = Nothing
        ' Rows, columns and cells are disposed last, after Clear has already used them.
        m_clsRows.Dispose()
        m_clsRows = Nothing
        m_clsCols.Dispose()
        m_clsCols = Nothing
        m_clsCells.Dispose()
        m_clsCells = Nothing
    End Sub

    ''' <summary>
    ''' addCnt 0 trims entries past the current MaxIndex after shrinking, -1 removes the row or
    ''' column at Row or Col, and 1 inserts there. A negative Row or Col leaves that axis untouched.
    ''' </summary>
    Private Sub SelectedCellRefresh(ByVal Row As Integer, ByVal Col As Integer, ByVal addCnt As Integer)
        '//行の挿入（変更）、削除
        Dim blnFind As Boolean
        Dim adr As Address
        ' Goes backwards so RemoveAt does not shift entries not yet visited.
        For i As Integer = m_clsSelectedCells.Cells.Count - 1 To 0 Step -1
            ' Address is a reference type (DrawCell tests one with IsNot Nothing), so changing
            ' adr.Row or adr.Col updates the list entry in place.
            adr = m_clsSelectedCells.Cells(i)
            ' A -1 row or column in an address is never shifted or removed.
            ' An entry the row pass removed is not looked at again by the column pass.
            If adr.Row <> -1 AndAlso Row >= 0 Then
                Select Case addCnt
                    Case 0
                        ' This trims after shrinking: with MaxIndex now 9, an entry on row 12 is
                        ' dropped.
                        If adr.Row > m_clsRows.MaxIndex Then
                            m_clsSelectedCells.Cells.RemoveAt(i)
                            Continue For
                        End If
                    Case -1
                        ' Removing row 3 drops entries on row 3 and moves an entry on row 5 up to
                        ' row 4.
                        If adr.Row = Row Then
                            m_clsSelectedCells.Cells.RemoveAt(i)
                            Continue For
                        ElseIf adr.Row > Row Then
                            adr.Row -= 1
                        End If
                    Case 1
                        ' Inserting at row 3 moves entries on rows 3 and below down by one, and
                        ' any entry pushed past MaxIndex is dropped.
                        If adr.Row >= Row Then
                            adr.Row += 1
                            If adr.Row > m_clsRows.MaxIndex Then
                                m_clsSelectedCells.Cells.RemoveAt(i)
                                Continue For
                            End If
                        End If
                End Select
            End If
            ' Columns follow the same rules. A RemoveAt here is the last step for that entry in
            ' this pass of the loop.
            If adr.Col <> -1 AndAlso Col >= 0 Then
                Select Case addCnt
                    Case 0
                        If adr.Col > m_clsCols.MaxIndex Then
                            m_clsSelectedCells.Cells.RemoveAt(i)
                        End If
                    Case -1
                        If adr.Col = Col Then
                            m_clsSelectedCells.Cells.RemoveAt(i)
                        ElseIf adr.Col > Col Then
                            adr.Col -= 1
                        End If
                    Case 1
                        If adr.Col >= Col Then
                            adr.Col += 1
                            If adr.Col > m_clsCols.MaxIndex Then
                                m_clsSelectedCells.Cells.RemoveAt(i)
                            End If
                        End If
                End Select
            End If
        Next
        ' The active cell follows the same shifts, but instead of being dropped it moves to a
        ' nearby visible row, never into the header rows.
        If m_adrActiveCell.Row <> -1 AndAlso Row >= 0 Then
            Select Case addCnt
                Case 0
                    If m_adrActiveCell.Row > m_clsRows.MaxIndex Then
                        blnFind = False
                        ' The active cell moves to the last row below the headers that is visible
                        ' or has no data, or to -1 if there is none.
                        For i As Integer = m_clsRows.MaxIndex To m_clsRows.HeaderBottomRowIndex + 1 Step -1
                            Dim rd As RowData = m_clsRows.Rows2(i)
                            If rd Is Nothing OrElse rd.Visible = True Then
                                m_adrActiveCell.Row = i
                                blnFind = True
                                Exit For
                            End If
                        Next
                        If blnFind = False Then m_adrActiveCell.Row = -1
                    End If
                Case -1
                    If m_adrActiveCell.Row = Row Then
                        blnFind = False
                        ' After the removal the following row has this index, so search forward
                        ' from it first, then back toward the headers.
                        For i As Integer = m_adrActiveCell.Row To m_clsRows.MaxIndex
                            Dim rd As RowData = m_clsRows.Rows2(i)
                            If rd Is Nothing OrElse rd.Visible = True Then
                                m_adrActiveCell.Row = i
                                blnFind = True
                                Exit For
                            End If
                        Next
                        If blnFind = False Then
                            ' m_adrActiveCell.Row still equals the removed index here, so the
                            ' backward search starts at the row above it.
                            For i As Integer = m_adrActiveCell.Row - 1 To m_clsRows.HeaderBottomRowIndex + 1 Step -1
                                Dim rd As RowData = m_clsRows.Rows2(i)
                                If rd Is Nothing OrElse rd.Visible = True Then
                                    m_adrActiveCell.Row = i
                                    blnFind = True
                                    Exit For
                                End If
                            Next
                        End If
                        If blnFind = False Then m_adrActiveCell.Row = -1
                    ElseIf m_adrActiveCell.Row > Row Then
                        ' A removal above the active row moves it up by one.
                        m_adrActiveCell.Row -= 1
                    End If
                Case 1
                    If m_adrActiveCell.Row >= Row Then
                        ' An insertion at or above the active row pushes it down. If that pushes
                        ' it past MaxIndex, it falls back to the last data row that is visible or
                        ' has no RowData.
                        m_adrActiveCell.Row += 1
                        If m_adrActiveCell.Row > m_clsRows.MaxIndex Then
                            blnFind = False
                            For i As Integer = m_clsRows.MaxIndex To m_clsRows.HeaderBottomRowIndex + 1 Step -1
                                Dim rd As RowData = m_clsRows.Rows2(i)
                                If rd Is Nothing OrElse rd.Visible = True Then
                                    m_adrActiveCell.Row = i
                                    blnFind = True
                                    Exit For
                                End If
                            Next
                            If blnFind = False Then m_adrActiveCell.Row = -1
                        End If
                    End If
            End Select
        End If
        ' Columns repeat the row logic, with HeaderRightColIndex as the lower limit.
        If m_adrActiveCell.Col <> -1 AndAlso Col >= 0 Then
            Select Case addCnt
                Case 0
                    If m_adrActiveCell.Col > m_clsCols.MaxIndex Then
                        blnFind = False
                        For i As Integer = m_clsCols.MaxIndex To m_clsCols.HeaderRightColIndex + 1 Step -1
                            Dim cd As ColData = m_clsCols.Cols2(i)
                            If cd Is Nothing OrElse cd.Visible = True Then
                                m_adrActiveCell.Col = i
                                blnFind = True
                                Exit For
                            End If
                        Next
                        If blnFind = False Then m_adrActiveCell.Col = -1
                    End If
                Case -1
                    If m_adrActiveCell.Col = Col Then
                        blnFind = False
                        For i As Integer = m_adrActiveCell.Col To m_clsCols.MaxIndex
                            Dim cd As ColData = m_clsCols.Cols2(i)
                            If cd Is Nothing OrElse cd.Visible = True Then
                                m_adrActiveCell.Col = i
                                blnFind = True
                                Exit For
                            End If
                        Next
                        If blnFind = False Then
                            For i As Integer = m_adrActiveCell.Col - 1 To m_clsCols.HeaderRightColIndex + 1 Step -1
                                Dim cd As ColData = m_clsCols.Cols2(i)
                                If cd Is Nothing OrElse cd.Visible = True Then
                                    m_adrActiveCell.Col = i
                                    blnFind = True
                                    Exit For
                                End If
                            Next
                        End If
                        If blnFind = False Then m_adrActiveCell.Col = -1
                    ElseIf m_adrActiveCell.Col > Col Then
                        m_adrActiveCell.Col -= 1
                    End If
                Case 1
                    If m_adrActiveCell.Col >= Col Then
                        m_adrActiveCell.Col += 1
                        If m_adrActiveCell.Col > m_clsCols.MaxIndex Then
                            blnFind = False
                            For i As Integer = m_clsCols.MaxIndex To m_clsCols.HeaderRightColIndex + 1 Step -1
                                Dim cd As ColData = m_clsCols.Cols2(i)
                                If cd Is Nothing OrElse cd.Visible = True Then
                                    m_adrActiveCell.Col = i
                                    blnFind = True
                                    Exit For
                                End If
                            Next
                            If blnFind = False Then m_adrActiveCell.Col = -1
                        End If
                    End If
            End Select
        End If
        ' With no data rows or columns beyond the headers for the current mode, no active cell can
        ' exist.
        Select Case m_enmSelectedMode
            Case enmSelectedMode.SingleRow, enmSelectedMode.RangeRow, enmSelectedMode.MultiRow
                If m_clsRows.MaxIndex <= m_clsRows.HeaderBottomRowIndex Then
                    m_adrActiveCell.Row = -1
                    m_adrActiveCell.Col = -1
                End If
            Case enmSelectedMode.SingleCol, enmSelectedMode.RangeCol, enmSelectedMode.MultiCol
                If m_clsCols.MaxIndex <= m_clsCols.HeaderRightColIndex Then
                    m_adrActiveCell.Row = -1
                    m_adrActiveCell.Col = -1
                End If
            Case enmSelectedMode.SingleCell, enmSelectedMode.RangeCell, enmSelectedMode.MultiCell
                If m_clsRows.MaxIndex <= m_clsRows.HeaderBottomRowIndex OrElse _
                   m_clsCols.MaxIndex <= m_clsCols.HeaderRightColIndex Then
                    m_adrActiveCell.Row = -1
                    m_adrActiveCell.Col = -1
                End If
        End Select
        ' The selection is never left empty. At worst it holds a copy of the active cell, which
        ' may be (-1, -1).
        If m_clsSelectedCells.Cells.Count = 0 Then
            ' The clone keeps the list entry and m_adrActiveCell as separate objects, so a later
            ' in-place shift never moves the same Address twice.
            m_clsSelectedCells.Cells.Add(m_adrActiveCell.Clone())
        End If
    End Sub

#End Region

End Class
