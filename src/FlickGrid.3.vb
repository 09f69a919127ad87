' Handles the mouse, in-cell editing and flick scrolling for a scrolling grid control. A left
' press is mapped from pixels to a row and column by Grd_CnvYToRow and Grd_CnvXToCol, which also
' leave the hit row's bottom edge in wY and the column's right edge in wX. Grd_MouseDown reads
' those edges to decide between starting a row or column resize and changing the selection. For a
' selection it passes through Grd_MouseSelectRowCol into SelectCell, which update the shared
' m_adrActiveCell and m_clsSelectedCells, and it can then open an editor through BeginEditor.
' Grd_MouseUp restarts the flick timer and reports a finished resize, and ThTimer_Tick decays the
' flick offset on a pool thread before handing each step to the UI thread.
Option Explicit On
Imports System.Math
Imports System.Threading

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Turns a pressed or dragged position into SelectCell's arguments: a start one step before the
    ''' target, a step per axis, and an end. SelectCell scans from start plus step to the end for a
    ''' visible row or column. For a press on body cell (5,3) the start is (4,2), the step is (1,1)
    ''' and the end is (5,3), so a visible cell lands on (5,3). When a drag's row equals the active
    ''' row, the row step is 0 and that axis is left as it is.
    ''' </summary>
    Private Sub Grd_MouseSelectRowCol(ByVal intMouseRow As Integer, ByVal intMouseCol As Integer, ByVal blnMouseDown As Boolean)

        ' -1 is a press past the last row or column, which is no cell and no header.
        If m_enmSelectedMode = enmSelectedMode.None OrElse intMouseRow = -1 OrElse intMouseCol = -1 Then
            Return
        End If

        ' Column-header clicks are ignored in the Row modes, and row-header clicks in the Col
        ' modes. SingleCell ignores every header click, and the Single modes the corner. Other
        ' modes fall through.
        If intMouseRow <= m_clsRows.HeaderBottomRowIndex AndAlso intMouseCol > m_clsCols.HeaderRightColIndex AndAlso intMouseCol <= m_clsCols.MaxIndex Then
            'cell-head
            If m_enmSelectedMode = enmSelectedMode.SingleRow Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.RangeRow Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.MultiRow Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.SingleCell Then
                Return
            End If

        ElseIf intMouseCol <= m_clsCols.HeaderRightColIndex AndAlso intMouseRow > m_clsRows.HeaderBottomRowIndex AndAlso intMouseRow <= m_clsRows.MaxIndex Then
            'head-cell
            If m_enmSelectedMode = enmSelectedMode.SingleCol Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.RangeCol Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.MultiCol Then
                Return
            ElseIf m_enmSelectedMode = enmSelectedMode.SingleCell Then
                Return
            End If

        ElseIf intMouseRow <= m_clsRows.HeaderBottomRowIndex OrElse intMouseCol <= m_clsCols.HeaderRightColIndex Then
            If m_enmSelectedMode = enmSelectedMode.SingleCell OrElse m_enmSelectedMode = enmSelectedMode.SingleRow OrElse m_enmSelectedMode = enmSelectedMode.SingleCol Then
                Return
            End If

        End If

        ' Modifier keys are read at the moment of the call, not taken from the mouse event.
        Dim blnShift As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
        Dim blnControl As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control

        ' Any call that is not a press is a drag. It is treated like Shift so the selection
        ' stretches from the active cell, which stays as the anchor.
        If blnMouseDown = False Then
            blnShift = True
        End If

        ' A press in both the header rows and the header columns is the corner (RowColHeader).
        ' Otherwise the axis that is in the header decides the kind.
        Dim enmIsHeaderCell As enmIsHeaderCell = enmIsHeaderCell.None
        If intMouseRow <= m_clsRows.HeaderBottomRowIndex AndAlso intMouseCol <= m_clsCols.HeaderRightColIndex Then
            enmIsHeaderCell = enmIsHeaderCell.RowColHeader
        ElseIf intMouseRow <= m_clsRows.HeaderBottomRowIndex Then
            enmIsHeaderCell = enmIsHeaderCell.ColHeader
        ElseIf intMouseCol <= m_clsCols.HeaderRightColIndex Then
            enmIsHeaderCell = enmIsHeaderCell.RowHeader
        End If

        Dim intEdCol As Integer
        Dim intEdRow As Integer
        Dim intStepCol As Integer
        Dim intStepRow As Integer

        ' Header clicks start just before the first body row or column, so SelectCell's scan finds
        ' the first visible one. For a body press the start is one step back toward the active
        ' cell. Example: active row 2 and a drag to row 7 gives start 6.
        Select Case enmIsHeaderCell
            Case enmIsHeaderCell.RowColHeader
                intEdRow = m_clsRows.HeaderBottomRowIndex
                intEdCol = m_clsCols.HeaderRightColIndex
            Case enmIsHeaderCell.RowHeader
                intEdRow = intMouseRow
                intEdCol = m_clsCols.HeaderRightColIndex
            Case enmIsHeaderCell.ColHeader
                intEdRow = m_clsRows.HeaderBottomRowIndex
                intEdCol = intMouseCol
            Case enmIsHeaderCell.None
                If blnMouseDown Then
                    intEdRow = intMouseRow - 1
                    intEdCol = intMouseCol - 1
                Else
                    intEdRow = intMouseRow - Sign(intMouseRow - m_adrActiveCell.Row)
                    intEdCol = intMouseCol - Sign(intMouseCol - m_adrActiveCell.Col)
                End If

        End Select

        'This position is the end of the action after adjustment.
        Select Case enmIsHeaderCell
            ' A header click's end is the last index, so the scan runs over the whole body range
            ' on that axis.
            Case enmIsHeaderCell.RowColHeader
                intMouseRow = m_clsRows.MaxIndex
                intMouseCol = m_clsCols.MaxIndex
            Case enmIsHeaderCell.RowHeader
                intMouseCol = m_clsCols.MaxIndex
            Case enmIsHeaderCell.ColHeader
                intMouseRow = m_clsRows.MaxIndex

        End Select

        ' Steps not set here stay 0, the Integer default. For a row header the row step is 0, so
        ' the clicked row is kept as it is and only the columns are scanned.
        Select Case enmIsHeaderCell
            Case enmIsHeaderCell.RowColHeader
                intStepRow = 1
                intStepCol = 1
            Case enmIsHeaderCell.RowHeader
                intStepCol = 1
            Case enmIsHeaderCell.ColHeader
                intStepRow = 1
            Case enmIsHeaderCell.None
                If blnMouseDown Then
                    intStepRow = 1
                    intStepCol = 1
                Else
                    intStepRow = Sign(intMouseRow - m_adrActiveCell.Row)
                    intStepCol = Sign(intMouseCol - m_adrActiveCell.Col)
                End If

        End Select

        ' The local intEdRow/intEdCol are SelectCell's start and the mouse row/col its end.
        ' SelectCell takes them ByRef, but they are locals, so its changes end here. The two
        ' Nothing arguments become False flags.
        Call SelectCell(intStepRow, intStepCol, intEdRow, intEdCol, intMouseRow, intMouseCol, Nothing, Nothing, blnShift, blnControl, enmIsHeaderCell)

    End Sub
    ''' <summary>
    ''' Runs in three phases: find the first visible row and column, then settle the active cell and
    ''' prune or replace the selection, then add the covered addresses for the selection mode. All
    ''' position parameters are ByRef and are rewritten along the way. From this point
    ''' intEdRow/intEdCol are the end of the range.
    ''' </summary>
    Private Sub SelectCell(ByRef intStepRow As Integer, ByRef intStepCol As Integer, ByRef intNewRow As Integer, ByRef intNewCol As Integer, ByRef intEdRow As Integer, ByRef intEdCol As Integer, ByRef blnNextRow As Boolean, ByRef blnNextCol As Boolean, ByRef blnShift As Boolean, ByRef blnControl As Boolean, ByRef enmIsHeaderCell As enmIsHeaderCell)
        If intStepRow <> 0 Then
            Dim rowData As RowData
            ' Rows with no RowData count as visible. If no visible row is found, the counter ends
            ' one step past the end and blnNextRow stays False.
            For intNewRow = intNewRow + intStepRow To intEdRow Step intStepRow
                rowData = m_clsRows.Rows2(intNewRow)
                If rowData Is Nothing OrElse rowData.Visible Then
                    blnNextRow = True
                    Exit For
                End If
            Next

        End If

        If intStepCol <> 0 Then
            Dim colData As ColData
            For intNewCol = intNewCol + intStepCol To intEdCol Step intStepCol
                colData = m_clsCols.Cols2(intNewCol)
                If colData Is Nothing OrElse colData.Visible Then
                    blnNextCol = True
                    Exit For
                End If
            Next

        End If

        ' Goes on when the position is the active cell itself, such as a repeated press or a drag
        ' with both steps 0, or when either scan found a visible index. Otherwise the selection is
        ' left unchanged.
        If intNewRow = m_adrActiveCell.Row AndAlso intNewCol = m_adrActiveCell.Col Then
            'OK
        ElseIf blnNextRow = False AndAlso blnNextCol = False Then
            Return
        End If

        Dim ad As Address
        Dim adWk As Address
        Dim irdx As Integer

        ' A plain click, or any click in the Single modes even with Shift, moves the active cell
        ' and replaces the selection. This branch returns before the range-adding step below.
        If enmIsHeaderCell = enmIsHeaderCell.None AndAlso (blnShift = False OrElse m_enmSelectedMode = enmSelectedMode.None OrElse m_enmSelectedMode = enmSelectedMode.SingleRow OrElse m_enmSelectedMode = enmSelectedMode.SingleCol OrElse m_enmSelectedMode = enmSelectedMode.SingleCell) Then
            'shift is false
            m_adrActiveCell.Row = intNewRow
            m_adrActiveCell.Col = intNewCol

            ' In the column modes an address with Row -1 stands for a whole column. In the row
            ' modes Col -1 stands for a whole row.
            ad = New Address(intNewRow, intNewCol)
            Select Case m_enmSelectedMode
                Case enmSelectedMode.SingleCol, enmSelectedMode.RangeCol, enmSelectedMode.MultiCol
                    ad.Row = -1
                Case enmSelectedMode.SingleRow, enmSelectedMode.RangeRow, enmSelectedMode.MultiRow
                    ad.Col = -1
            End Select

            'New selection has been calculated.
            If blnControl AndAlso (Control.MouseButtons And MouseButtons.Left) = MouseButtons.Left Then
                If m_enmSelectedMode = enmSelectedMode.MultiRow OrElse m_enmSelectedMode = enmSelectedMode.MultiCol OrElse m_enmSelectedMode = enmSelectedMode.MultiCell Then
                    If m_clsSelectedCells.Cells.Contains(ad) Then
                        m_clsSelectedCells.Cells.Remove(ad)
                    Else
                        m_clsSelectedCells.Cells.Add(ad)
                    End If
                Else
                    m_clsSelectedCells.Cells.Clear()
                    m_clsSelectedCells.Cells.Add(ad)
                End If
            Else
                m_clsSelectedCells.Cells.Clear()
                m_clsSelectedCells.Cells.Add(ad)
            End If
            Return

        ElseIf enmIsHeaderCell = enmIsHeaderCell.None Then
            'expansion
            For irdx = m_clsSelectedCells.Cells.Count - 1 To 0 Step -1
                adWk = m_clsSelectedCells.Cells(irdx)
                If (adWk.Row <> -1 AndAlso m_adrActiveCell.Row <= intNewRow AndAlso adWk.Row < m_adrActiveCell.Row) _
                                        OrElse (adWk.Row <> -1 AndAlso m_adrActiveCell.Row >= intNewRow AndAlso adWk.Row > m_adrActiveCell.Row) _
                                        OrElse (adWk.Row <> -1 AndAlso m_adrActiveCell.Row <= intNewRow AndAlso intNewRow < adWk.Row) _
                                        OrElse (adWk.Row <> -1 AndAlso m_adrActiveCell.Row >= intNewRow AndAlso intNewRow > adWk.Row) _
                                        OrElse (adWk.Col <> -1 AndAlso m_adrActiveCell.Col <= intNewCol AndAlso adWk.Col < m_adrActiveCell.Col) _
                                        OrElse (adWk.Col <> -1 AndAlso m_adrActiveCell.Col >= intNewCol AndAlso adWk.Col > m_adrActiveCell.Col) _
                                        OrElse (adWk.Col <> -1 AndAlso m_adrActiveCell.Col <= intNewCol AndAlso intNewCol < adWk.Col) _
                                        OrElse (adWk.Col <> -1 AndAlso m_adrActiveCell.Col >= intNewCol AndAlso intNewCol > adWk.Col) Then
                    m_clsSelectedCells.Cells.Remove(adWk)
                End If
            Next

        Else
            ' A header click clears the selection and makes the first visible body cell found by
            ' the scan the active cell. The end is then pushed to the last index on each axis the
            ' header covers.
            m_clsSelectedCells.Cells.Clear()

            m_adrActiveCell.Row = intNewRow
            m_adrActiveCell.Col = intNewCol

            Select Case enmIsHeaderCell
                Case enmIsHeaderCell.RowColHeader
                    intNewRow = m_clsRows.MaxIndex
                    intNewCol = m_clsCols.MaxIndex
                Case enmIsHeaderCell.RowHeader
                    intNewRow = m_adrActiveCell.Row
                    intNewCol = m_clsCols.MaxIndex
                Case enmIsHeaderCell.ColHeader
                    intNewRow = m_clsRows.MaxIndex
                    intNewCol = m_adrActiveCell.Col
            End Select
        End If

        ' Adds every visible address from the active cell to the new position. A step of 0 becomes
        ' 1 so the loop still runs once. Example: active row 5 and new row 2 give step -1, so rows
        ' 5, 4, 3 and 2 are added. Contains keeps out duplicates of entries kept by the Shift
        ' branch.
        Select Case m_enmSelectedMode
            Case enmSelectedMode.SingleRow
                m_clsSelectedCells.Cells.Add(New Address(intNewRow, -1))
            Case enmSelectedMode.SingleCol
                m_clsSelectedCells.Cells.Add(New Address(-1, intNewCol))
            Case enmSelectedMode.SingleCell
                m_clsSelectedCells.Cells.Add(New Address(intNewRow, intNewCol))
            Case enmSelectedMode.RangeRow, enmSelectedMode.MultiRow
                intStepRow = Sign(intNewRow - m_adrActiveCell.Row)
                If intStepRow = 0 Then intStepRow = 1
                Dim rowData As RowData
                For irdx = m_adrActiveCell.Row To intNewRow Step intStepRow
                    rowData = m_clsRows.Rows2(irdx)
                    If (rowData Is Nothing OrElse rowData.Visible) Then
                        adWk = New Address(irdx, -1)
                        If m_clsSelectedCells.Cells.Contains(adWk) = False Then m_clsSelectedCells.Cells.Add(adWk)
                    End If
                Next
            Case enmSelectedMode.RangeCol, enmSelectedMode.MultiCol
                intStepCol = Sign(intNewCol - m_adrActiveCell.Col)
                If intStepCol = 0 Then intStepCol = 1
                Dim colData As ColData
                For irdx = m_adrActiveCell.Col To intNewCol Step intStepCol
                    colData = m_clsCols.Cols2(irdx)
                    If (colData Is Nothing OrElse colData.Visible) Then
                        adWk = New Address(-1, irdx)
                        If m_clsSelectedCells.Cells.Contains(adWk) = False Then m_clsSelectedCells.Cells.Add(adWk)
                    End If
                Next
            Case enmSelectedMode.RangeCell, enmSelectedMode.MultiCell
                Dim jrdx As Integer
                Dim rowData As RowData
                Dim colData As ColData
                intStepRow = Sign(intNewRow - m_adrActiveCell.Row)
                intStepCol = Sign(intNewCol - m_adrActiveCell.Col)
                If intStepRow = 0 Then intStepRow = 1
                If intStepCol = 0 Then intStepCol = 1
                For irdx = m_adrActiveCell.Row To intNewRow Step intStepRow
                    rowData = m_clsRows.Rows2(irdx)
                    If (rowData Is Nothing OrElse rowData.Visible) Then
                        For jrdx = m_adrActiveCell.Col To intNewCol Step intStepCol
                            colData = m_clsCols.Cols2(jrdx)
                            If (colData Is Nothing OrElse colData.Visible) Then
                                adWk = New Address(irdx, jrdx)
                                If m_clsSelectedCells.Cells.Contains(adWk) = False Then m_clsSelectedCells.Cells.Add(adWk)
                            End If
                        Next
                    End If
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Sets a dotted pen for the selected cell, initialises the first shown indexes and resumes
    ''' both layout counters. It then creates the flick timer stopped, with an infinite due time,
    ''' until Grd_MouseUp starts it.
    ''' </summary>
    Private Sub AGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_penSelectedCell.DashStyle = Drawing2D.DashStyle.Dot

        InitMostIndex()

        Me.ResumeLayout(False)
        Me.ResumeLayout2(False)

        ThTimer = New System.Threading.Timer(timerDelegate, Nothing, Timeout.Infinite, 1000)

    End Sub
    ''' <summary>
    ''' Only the left button is handled. Other buttons change neither the selection nor the capture
    ''' flag.
    ''' </summary>
    Private Sub Grd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        ' Both conversions also set wY/wX to the hit row's bottom edge and the column's right
        ' edge, and the resize check below reads them.
        Dim intMouseRow As Integer = Grd_CnvYToRow(e.Y)
        Dim intMouseCol As Integer = Grd_CnvXToCol(e.X)

        ' A conversion that runs past the last row returns MaxIndex+1, which is changed to -1
        ' here. A MaxIndex of -1 means there is no upper bound, so nothing is clamped.
        If m_clsRows.MaxIndex <> -1 AndAlso intMouseRow > m_clsRows.MaxIndex Then
            intMouseRow = -1
        End If
        If m_clsCols.MaxIndex <> -1 AndAlso intMouseCol > m_clsCols.MaxIndex Then
            intMouseCol = -1
        End If

        Dim ptWk As Point = MousePosition

        ' Cleared here and read at the end of the handler to decide whether the mouse is treated
        ' as captured.
        m_blnLostFocus = False

        Dim cellData As CellData
        Dim objValue As Object

        ' The clicked cell's value goes into the click event. A position with no CellData gives
        ' Nothing.
        cellData = m_clsCells.Cells2(intMouseRow, intMouseCol)
        objValue = Nothing
        If Not cellData Is Nothing Then objValue = cellData.DataValue
        cellData = Nothing

        Dim MouseClickEv As FlickGridEventArgs = Nothing
        If e.Clicks > 1 Then
            MouseClickEv = New FlickGridEventArgs(intMouseRow, intMouseCol, objValue _
                                                                        , Nothing _
                                                                        , FlickGridEventArgs.enmEventType.MouceLeftButtonDoubleClick)
        Else
            MouseClickEv = New FlickGridEventArgs(intMouseRow, intMouseCol, objValue _
                                                                        , Nothing _
                                                                        , FlickGridEventArgs.enmEventType.MouceLeftButtonSingleClick)
        End If
        RaiseEvent CellMouceClick(Me, MouseClickEv)
        ' A cancelled click ends the handling here: no resize starts, the selection does not
        ' change, no editor opens and the capture flag is not updated.
        If MouseClickEv.Cancel Then Exit Sub

        ' Row resize: the press is within 2 pixels above the hit row's bottom edge (wY-2 <= e.Y <=
        ' wY) and in a column left of the first scrolled column. With no header columns, the first
        ' scrolled column itself also counts. Example: MostIndex2 4 with no header columns accepts
        ' columns up to 4.
        If m_clsCols.MaxIndex <> -1 AndAlso intMouseCol < m_clsCols.MostIndex2 + CInt(IIf(m_clsCols.HeaderRightColIndex = -1, 1, 0)) AndAlso wY >= e.Y AndAlso wY - 2 <= e.Y Then
            'Row Size Change?
            m_objResizeRowCol = m_clsRows.Rows(intMouseRow)
            wRowColSizeChangeEventArgs = New FlickGridEventArgs(intMouseRow, -1, 0, Nothing, FlickGridEventArgs.enmEventType.Change_Row_Height)
            ' A missing RowData or a height of 0 means the default height. The old value is kept
            ' so Grd_MouseUp can compare it and restore it.
            wRow = m_clsRows.Rows2(intMouseRow)
            If wRow Is Nothing OrElse wRow.Height = 0 Then
                wRowColSizeChangeEventArgs.OldValue = m_clsRows.DefaultHeight
            Else
                wRowColSizeChangeEventArgs.OldValue = wRow.Height
            End If

        ElseIf m_clsRows.MaxIndex <> -1 AndAlso intMouseRow < m_clsRows.MostIndex2 + CInt(IIf(m_clsRows.HeaderBottomRowIndex = -1, 1, 0)) AndAlso wX >= e.X AndAlso wX - 2 <= e.X Then
            'Col Size Change?
            m_objResizeRowCol = m_clsCols.Cols(intMouseCol)
            wRowColSizeChangeEventArgs = New FlickGridEventArgs(-1, intMouseCol, 0, Nothing, FlickGridEventArgs.enmEventType.Change_Col_Width)
            wCol = m_clsCols.Cols2(intMouseCol)
            If wCol Is Nothing OrElse wCol.Width = 0 Then
                wRowColSizeChangeEventArgs.OldValue = m_clsCols.DefaultWidth
            Else
                wRowColSizeChangeEventArgs.OldValue = wCol.Width
            End If

        Else
            'No size change
            m_objResizeRowCol = Nothing

        End If

        ' A press stops any running flick, and the offsets are reset so the next flick starts from
        ' zero.
        ThTimer.Change(Timeout.Infinite, 0)

        m_dblOffsetXBk = 0
        m_dblOffsetYBk = 0

        ' The screen and client positions of the press are kept as the starting point for later
        ' mouse handling.
        m_lastMousePosition = ptWk
        m_DownMouseLocation = e.Location

        If m_objResizeRowCol Is Nothing Then

            ' Deep copies are taken because SelectCell changes m_adrActiveCell's fields and the
            ' selection list in place. Without them the comparison below would compare the new
            ' state with itself.
            Dim adsOld As List(Of Address) = GetSelectedCellsClone(m_clsSelectedCells.Cells)
            Dim adrOld As Address = New Address(m_adrActiveCell.Row, m_adrActiveCell.Col)

            Call Grd_MouseSelectRowCol(intMouseRow, intMouseCol, True)

            Dim blnActiveCellChanged As Boolean = Not (m_adrActiveCell.Row = adrOld.Row AndAlso m_adrActiveCell.Col = adrOld.Col)
            Dim blnSelectCellChanged As Boolean = Not GetSelectedCellsEquals(m_clsSelectedCells.Cells, adsOld)

            Dim blnOld As Boolean = False
            ' A change of the active cell alone, with the selection unchanged, raises no event.
            If blnActiveCellChanged And blnSelectCellChanged Then
                Dim ev As New FlickGridEventArgs(adrOld.Row, adrOld.Col,
                                    adsOld,
                                    m_clsSelectedCells.Cells,
                                    FlickGridEventArgs.enmEventType.Change_ActiveAndSelectCell)
                RaiseEvent SelectCellChange(Me, ev)
                If ev.Cancel Then
                    blnOld = True
                End If
            ElseIf blnSelectCellChanged Then
                Dim ev As New FlickGridEventArgs(adrOld.Row, adrOld.Col,
                                    adsOld,
                                    m_clsSelectedCells.Cells,
                                    FlickGridEventArgs.enmEventType.Change_SelectCell)
                RaiseEvent SelectCellChange(Me, ev)
                If ev.Cancel Then
                    blnOld = True
                End If
            End If
            ' A cancel puts back the snapshot of the active cell and the selection. It then skips
            ' the redraw, the editor and the capture update.
            If blnOld Then
                m_adrActiveCell = adrOld
                m_clsSelectedCells.Cells = adsOld
                Exit Sub
            End If

            Call suspendLayout2()

            Call SelectShowCell(intMouseRow, intMouseCol)

            Call ResumeLayout2(False)

            DrawGrid()

            ' The condition is true when the single-click flag is set or the press is a double
            ' click. BeginEditor still refuses unless the clicked cell is now the active cell.
            If m_blnStartedTextEditorWithSingleClick _
                OrElse (m_blnStartedTextEditorWithSingleClick = False AndAlso e.Clicks > 1) Then
                m_enmEditorStatus = enmEditorStatus.BeginEdit
                BeginEditor(intMouseRow, intMouseCol)
            End If
        End If

        ' The capture flag is set only if nothing cleared m_blnLostFocus during this handler.
        ' Grd_MouseCaptureChanged clears it again when capture is lost.
        If m_blnLostFocus Then
            m_mouseCapture = False
        Else
            m_mouseCapture = True
        End If

    End Sub
    ''' <summary>
    ''' BeginEdit時、クリックしたセルがアクティブセルなら、その入力コントロールの種類（スタイルの優先順で解決）に
    ''' 応じた入力コントロールをセル上に表示し、Editingとします。チェックボックスはコントロールを表示せず
    ''' Boolean値を反転します。見出しセル、None、Buttonは編集しません。
    ''' </summary>
    Private Sub BeginEditor(ByVal intRow As Integer, ByVal intCol As Integer)
        ' Any open editor is committed first. The status is then reset so every early exit below
        ' leaves None, even though Grd_MouseDown set BeginEdit.
        EndEditor(True)
        m_enmEditorStatus = enmEditorStatus.None
        If intRow <> m_adrActiveCell.Row OrElse intCol <> m_adrActiveCell.Col OrElse _
           intRow <= m_clsRows.HeaderBottomRowIndex OrElse intCol <= m_clsCols.HeaderRightColIndex Then Exit Sub
        Dim clsCell As CellData = m_clsCells(intRow, intCol)
        Dim clsStyles() As Style = GetStyles(clsCell, intRow, intCol)
        Select Case StyleValue(clsStyles, Function(s) s.InputControlType, enmInputControlType.None)
            Case enmInputControlType.CheckBox, enmInputControlType.CheckBoxEx
                ' A value that is not a Boolean becomes True. Nothing becomes True and True
                ' becomes False.
                clsCell.DataValue = Not (TypeOf clsCell.DataValue Is Boolean AndAlso CBool(clsCell.DataValue))
                Exit Sub
            Case enmInputControlType.Text
                m_ctlEditor = New TextBox With {.BorderStyle = BorderStyle.None, .Text = clsCell.DataText}
            Case enmInputControlType.PullDownList
                Dim clsPullDownList As PullDownList = StyleValue(clsStyles, Function(s) s.PullDownList, Nothing)
                Dim cmbEditor As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                If clsPullDownList IsNot Nothing Then
                    cmbEditor.DisplayMember = clsPullDownList.DisplayMember
                    cmbEditor.ValueMember = clsPullDownList.ValueMember
                    cmbEditor.DataSource = clsPullDownList.DataSource
                End If
                m_ctlEditor = cmbEditor
            Case enmInputControlType.DateTimePicker
                m_ctlEditor = New DateTimePicker
                If TypeOf clsCell.DataValue Is Date Then CType(m_ctlEditor, DateTimePicker).Value = CDate(clsCell.DataValue)
            Case enmInputControlType.NumericUpDown
                ' The full Decimal range is allowed so that any numeric value can be assigned
                ' without going out of range.
                m_ctlEditor = New NumericUpDown With {.BorderStyle = BorderStyle.None, .Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
                If IsNumeric(clsCell.DataValue) Then CType(m_ctlEditor, NumericUpDown).Value = CDec(clsCell.DataValue)
            Case Else
                Exit Sub
        End Select
        '編集するセルはTagに保持
        m_ctlEditor.Tag = clsCell
        m_ctlEditor.Font = Me.Font
        ' X is the header width plus m_intAdjustX plus the widths from the first scrolled column
        ' up to the column just before this one. Y is worked out the same way from the rows.
        m_ctlEditor.Bounds = New Rectangle(m_clsCols.HeaderWidth + m_intAdjustX + GetSpanSize(False, m_clsCols.MostIndex2, intCol - 1), _
                                           m_clsRows.HeaderHeight + m_intAdjustY + GetSpanSize(True, m_clsRows.MostIndex2, intRow - 1), _
                                           GetColWidth(intCol), GetRowHeight(intRow))
        AddHandler m_ctlEditor.KeyDown, AddressOf Editor_KeyDown
        AddHandler m_ctlEditor.Leave, AddressOf Editor_Leave
        Me.Controls.Add(m_ctlEditor)
        m_ctlEditor.BringToFront()
        ' The combo's value is set only after it has been added to the grid's controls, and only
        ' when the cell holds a value.
        If TypeOf m_ctlEditor Is ComboBox AndAlso clsCell.DataValue IsNot Nothing Then CType(m_ctlEditor, ComboBox).SelectedValue = clsCell.DataValue
        m_enmEditorStatus = enmEditorStatus.Editing
        m_ctlEditor.Focus()
    End Sub
    ''' <summary>
    ''' 入力コントロールを閉じます。blnCommit=True時は入力値をセルのDataValueへ設定します（CellDataValueChangeで
    ''' キャンセルされた場合は元の値のまま）。プルダウンリストは選択アイテムをDataItemへ設定します。
    ''' </summary>
    Private Sub EndEditor(ByVal blnCommit As Boolean)
        ' The field is cleared before anything else. A re-entrant call, such as Leave firing while
        ' the editor is removed or focus moves, then finds Nothing and returns at once.
        If m_ctlEditor Is Nothing Then Exit Sub
        Dim ctlEditor As Control = m_ctlEditor
        m_ctlEditor = Nothing
        If blnCommit Then
            Dim clsCell As CellData = CType(ctlEditor.Tag, CellData)
            ' A DataRowView item is unwrapped to its DataRow. DataItem is stored only if the cell
            ' kept the selected value, so a rejected value leaves DataItem unchanged.
            If TypeOf ctlEditor Is ComboBox Then
                Dim objItem As Object = CType(ctlEditor, ComboBox).SelectedItem
                If TypeOf objItem Is DataRowView Then objItem = CType(objItem, DataRowView).Row
                clsCell.DataValue = CType(ctlEditor, ComboBox).SelectedValue
                If Object.Equals(clsCell.DataValue, CType(ctlEditor, ComboBox).SelectedValue) Then clsCell.DataItem = objItem
            ElseIf TypeOf ctlEditor Is DateTimePicker Then
                clsCell.DataValue = CType(ctlEditor, DateTimePicker).Value
            ElseIf TypeOf ctlEditor Is NumericUpDown Then
                clsCell.DataValue = CType(ctlEditor, NumericUpDown).Value
            ElseIf ctlEditor.Text <> clsCell.DataText Then
                clsCell.DataValue = ctlEditor.Text
            End If
        End If
        Me.Controls.Remove(ctlEditor)
        ctlEditor.Dispose()
        m_enmEditorStatus = enmEditorStatus.None
        DrawGrid()
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Enter commits and Escape discards. Either way the editor is removed and focus goes back to
    ''' the grid.
    ''' </summary>
    Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            EndEditor(True)
        ElseIf e.KeyCode = Keys.Escape Then
            EndEditor(False)
        End If
    End Sub
    Private Sub Editor_Leave(ByVal sender As Object, ByVal e As EventArgs)
        EndEditor(True)
    End Sub
    ''' <summary>
    ''' New Address objects are built, so later changes to the live addresses do not reach the copy.
    ''' </summary>
    Private Function GetSelectedCellsClone(ByVal Source As List(Of Address)) As List(Of Address)
        Dim ad As Address
        Dim adWk As List(Of Address) = New List(Of Address)
        For Each ad In Source
            adWk.Add(New Address(ad.Row, ad.Col))
        Next
        Return adWk
    End Function
    ''' <summary>
    ''' The comparison depends on order. {(1,2),(3,4)} against {(3,4),(1,2)} is False, and lists of
    ''' different length are unequal at once.
    ''' </summary>
    Private Function GetSelectedCellsEquals(ByVal Source1 As List(Of Address), Source2 As List(Of Address)) As Boolean
        If Source1.Count <> Source2.Count Then
            Return False
        End If
        For idx As Integer = 0 To Source1.Count - 1
            If Source1.Item(idx).Equals(Source2.Item(idx)) = False Then
                Return False
            End If
        Next
        Return True
    End Function
    Private Sub Grd_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        ' The flick timer is started right away and then ticks every 20 ms.
        If FlickScroll Then
            ThTimer.Change(0, 20)
        End If

        m_mouseCapture = False

        m_objResizeRowCol = Nothing

        ' The arguments are created only by a press on a resize border. The cursor tells whether a
        ' row (HSplit) or a column (VSplit) was resized.
        If Not wRowColSizeChangeEventArgs Is Nothing Then
            If MyBase.Cursor = System.Windows.Forms.Cursors.HSplit Then
                'Row
                Dim RowData As RowData = m_clsRows.Rows2(wRowColSizeChangeEventArgs.Row)
                If RowData Is Nothing OrElse RowData.Height = 0 Then
                    wRowColSizeChangeEventArgs.NewValue = m_clsRows.DefaultHeight
                Else
                    wRowColSizeChangeEventArgs.NewValue = RowData.Height
                End If
                ' Old and new values are compared as strings. A cancel puts back the old height
                ' and stops there.
                If wRowColSizeChangeEventArgs.OldValue.ToString <> wRowColSizeChangeEventArgs.NewValue.ToString Then
                    RaiseEvent RowColResize(Me, wRowColSizeChangeEventArgs)
                    If wRowColSizeChangeEventArgs.Cancel Then
                        RowData.Height = CInt(wRowColSizeChangeEventArgs.OldValue)
                        Exit Sub
                    End If
                End If

            ElseIf MyBase.Cursor = Cursors.VSplit Then
                Dim ColData As ColData = m_clsCols.Cols2(wRowColSizeChangeEventArgs.Col)
                If ColData Is Nothing OrElse ColData.Width = 0 Then
                    wRowColSizeChangeEventArgs.NewValue = m_clsCols.DefaultWidth
                Else
                    wRowColSizeChangeEventArgs.NewValue = ColData.Width
                End If
                ' The same comparison is made for widths. A cancel puts back the old width.
                If wRowColSizeChangeEventArgs.OldValue.ToString <> wRowColSizeChangeEventArgs.NewValue.ToString Then
                    RaiseEvent RowColResize(Me, wRowColSizeChangeEventArgs)
                    If wRowColSizeChangeEventArgs.Cancel Then
                        ColData.Width = CInt(wRowColSizeChangeEventArgs.OldValue)
                        Exit Sub
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub ThTimer_Tick(ByVal sender As Object)

        ' Timer ticks arrive on a thread-pool thread. Each tick keeps 90% of the remaining offset.
        ' Example: 50 pixels falls below 1 after 38 ticks, about 760 ms at 20 ms per tick. The
        ' timer then stops. A tick that arrives after the grid is disposed does nothing, and so does
        ' one whose Invoke finds the grid's window handle gone, even if it went after the test.
        If Me.IsDisposed Then Exit Sub
        ' On the pool thread only the offsets are decayed and checked. Drawing runs through Invoke
        ' of CallThTimerTick, which waits for the UI thread.
        If Me.InvokeRequired Then
            m_dblOffsetXBk *= 0.9
            m_dblOffsetYBk *= 0.9

            If Floor(Abs(m_dblOffsetXBk)) = 0 AndAlso Floor(Abs(m_dblOffsetYBk)) = 0 Then
                ThTimer.Change(Timeout.Infinite, 0)
            Else
                Try
                    Invoke(CallThTimerTick, sender)
                Catch ex As InvalidOperationException When Not IsHandleCreated
                End Try
            End If
            Exit Sub
        End If


        ' On the UI thread the grid is moved by the current offset and then redrawn.
        Grd_FlickMove(True)
        DrawGrid()

    End Sub

    ''' <summary>
    ''' Adds up row heights from the top of the header area, or from the first scrolled row plus
    ''' m_intAdjustY, until the running bottom edge reaches eY. Hidden rows are skipped and a height
    ''' of 0 means the default. Example: HeaderHeight 20, MostIndex2 3, default 18, eY 50 gives row
    ''' 3 ending at 38 and row 4 ending at 56, so it returns 4 with wY 56.
    ''' </summary>
    Private Function Grd_CnvYToRow(ByVal eY As Integer) As Integer

        Dim blHead As Boolean = eY < m_clsRows.HeaderHeight
        Dim i As Integer
        wY = IIf(blHead, 0, m_clsRows.HeaderHeight + m_intAdjustY)
        For i = IIf(blHead, 0, m_clsRows.MostIndex2) To IIf(blHead, m_clsRows.HeaderBottomRowIndex, IIf(m_clsRows.MaxIndex = -1, Integer.MaxValue, m_clsRows.MaxIndex))
            wH = 0
            wRow = m_clsRows.Rows2(i)
            If wRow Is Nothing Then
                wH = m_clsRows.DefaultHeight
            Else
                If wRow.Visible = False Then Continue For
                If wRow.Height = 0 Then
                    wH = m_clsRows.DefaultHeight
                Else
                    wH = wRow.Height
                End If
            End If
            wY += wH
            ' A point exactly on a bottom edge belongs to the row above it. If no row reaches eY,
            ' the loop index ends one past the last index.
            If eY <= wY Then
                Exit For
            End If
        Next
        Return i
    End Function
    ''' <summary>
    ''' Works like Grd_CnvYToRow for columns. It leaves the hit column's right edge in wX, its width
    ''' in wW and its data in wCol.
    ''' </summary>
    Private Function Grd_CnvXToCol(ByVal eX As Integer) As Integer

        Dim blHead As Boolean = eX < m_clsCols.HeaderWidth
        Dim j As Integer
        wX = IIf(blHead, 0, m_clsCols.HeaderWidth + m_intAdjustX)
        For j = IIf(blHead, 0, m_clsCols.MostIndex2) To IIf(blHead, m_clsCols.HeaderRightColIndex, IIf(m_clsCols.MaxIndex = -1, Integer.MaxValue, m_clsCols.MaxIndex))
            wW = 0
            wCol = m_clsCols.Cols2(j)
            If wCol Is Nothing Then
                wW = m_clsCols.DefaultWidth
            Else
                If wCol.Visible = False Then Continue For
                If wCol.Width = 0 Then
                    wW = m_clsCols.DefaultWidth
                Else
                    wW = wCol.Width
                End If
            End If
            wX += wW
            If eX <= wX Then
                Exit For
            End If
        Next
        Return j
    End Function

    ''' <summary>
    ''' The flag is cleared when the control loses mouse capture, so it stays in step with Capture.
    ''' </summary>
    Private Sub Grd_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseCaptureChanged
        If m_mouseCapture Then
            If Me.Capture = False Then
                m_mouseCapture = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rows scrolled is the ceiling of |Delta| over the default height, with the opposite sign.
    ''' Example: Delta 120 and height 18 give -7 rows, so the view scrolls up by 7. Any partial-row
    ''' offset is dropped so the first shown row lines up with the top.
    ''' </summary>
    Private Sub AGrid_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        Dim intRowCount As Integer = CInt(Math.Ceiling(Abs(e.Delta) / m_clsRows.DefaultHeight) * Sign(e.Delta) * -1)

        ' The first scrolled row is clamped so that it never moves into the header rows or past
        ' MaxIndex. With no rows below the header it stays on the first row after the header.
        If m_clsRows.MostIndex2 + intRowCount <= m_clsRows.HeaderBottomRowIndex Then
            m_clsRows.MostIndex2 = m_clsRows.HeaderBottomRowIndex + 1
        ElseIf m_clsRows.MostIndex2 + intRowCount >= m_clsRows.MaxIndex Then
            m_clsRows.MostIndex2 = Max(m_clsRows.MaxIndex, m_clsRows.HeaderBottomRowIndex + 1)
        Else
            m_clsRows.MostIndex2 += intRowCount
        End If
        m_intAdjustY = 0
        DrawGrid()

    End Sub

End Class
