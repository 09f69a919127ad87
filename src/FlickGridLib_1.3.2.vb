' Draws a scrollable grid and turns mouse moves into flick scrolling, row or column resizing, or
' cell selection. Grd_MouseMove either resizes the row or column held in m_objResizeRowCol, or
' scrolls through Grd_FlickMove and updates the selection, and then redraws through DrawGrid. The
' scroll position is shared state: MostIndex2 on the row and column collections is the first row
' or column drawn after the headers, and m_intAdjustX/Y is its pixel shift; Grd_FlickMove writes
' these and DrawGrid reads them. When a drag reaches either end, AutoAddRowCol raises CellAutoAdd
' and CellAutoRemove to grow and trim the collections, and a cancelled CellAutoAdd stops that
' scroll step. DrawGrid does nothing while a suspend flag is set.
Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "  Define  "

#End Region

#Region "  Event  "


    ''' <summary>
    ''' Called for every mouse move. It scrolls first, then does one of three things: with no resize
    ''' in progress it sets the cursor and extends the selection, otherwise it resizes the row or
    ''' the column being dragged. It ends with a redraw, except on the early exits.
    ''' </summary>
    Private Sub Grd_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        ' Flick scrolling runs only while no row or column is being resized, so a resize drag
        ' never also scrolls the view.
        If m_blnFlickScroll AndAlso m_objResizeRowCol Is Nothing Then
            Grd_FlickMove(False)
        End If

        Dim intMouseRow As Integer
        Dim intMouseCol As Integer

        ' m_objResizeRowCol is Nothing when no resize drag is in progress, and then it holds the
        ' RowData or ColData being resized.
        If m_objResizeRowCol Is Nothing Then


            intMouseRow = Grd_CnvYToRow(e.Y)
            intMouseCol = Grd_CnvXToCol(e.X)

            ' A pointer past the last row or column leaves the cursor and selection as they are
            ' and skips the redraw.
            If intMouseRow > m_clsRows.MaxIndex Then
                Exit Sub
            End If

            If intMouseCol > m_clsCols.MaxIndex Then
                Exit Sub
            End If


            ' The split cursor shows when e.Y lies from wY - 2 up to wY and the column is left of
            ' the first scrolled column. One extra column counts when HeaderRightColIndex is -1,
            ' meaning there is no fixed header column. The VSplit test below does the same with
            ' rows and e.X.
            If intMouseCol < m_clsCols.MostIndex2 + CInt(IIf(m_clsCols.HeaderRightColIndex = -1, 1, 0)) AndAlso _
                    wY >= e.Y AndAlso wY - 2 <= e.Y Then
                MyBase.Cursor = Cursors.HSplit
            ElseIf intMouseRow < m_clsRows.MostIndex2 + CInt(IIf(m_clsRows.HeaderBottomRowIndex = -1, 1, 0)) AndAlso _
            wX >= e.X AndAlso wX - 2 <= e.X Then
                MyBase.Cursor = Cursors.VSplit
            Else
                ' Without mouse capture the cursor is the only thing updated; the selection
                ' changes only while a button drag holds capture.
                MyBase.Cursor = m_clsCursor
                If m_mouseCapture = False Then Exit Sub

                ' The selection and active cell are copied before Grd_MouseSelectRowCol changes
                ' them, so the old state can be compared, passed to the event and restored on
                ' cancel.
                Dim oldSelectedcell As List(Of Address) = GetSelectedCellsClone(m_clsSelectedCells.Cells)
                Dim oldActiveCell As Address = New Address(m_adrActiveCell.Row, m_adrActiveCell.Col)

                Grd_MouseSelectRowCol(intMouseRow, intMouseCol, False)

                Dim blnChangeActive As Boolean = m_adrActiveCell.Row <> oldActiveCell.Row OrElse m_adrActiveCell.Col <> oldActiveCell.Col
                ' A change of the active cell alone raises no event. The event is raised only when
                ' the selected cells differ, and its type says whether the active cell moved too.
                Dim blnChangeSelect As Boolean = GetSelectedCellsEquals(m_clsSelectedCells.Cells, oldSelectedcell) = False

                Dim blnCancel As Boolean = False

                '↓ SelectCellChangeイベント発火
                If blnChangeActive AndAlso blnChangeSelect Then
                    Dim clsArg As New FlickGridEventArgs(oldActiveCell.Row, oldActiveCell.Col, oldSelectedcell, _
                                                                m_clsSelectedCells.Cells, FlickGridEventArgs.enmEventType.Change_ActiveAndSelectCell)
                    RaiseEvent SelectCellChange(Me, clsArg)
                    If clsArg.Cancel = True Then
                        blnCancel = True
                    End If
                ElseIf blnChangeSelect Then
                    Dim clsArg As New FlickGridEventArgs(oldActiveCell.Row, oldActiveCell.Col, oldSelectedcell, _
                                                                m_clsSelectedCells.Cells, FlickGridEventArgs.enmEventType.Change_SelectCell)
                    RaiseEvent SelectCellChange(Me, clsArg)
                    If clsArg.Cancel = True Then
                        blnCancel = True
                    End If
                End If

                ' A handler that sets Cancel rolls back both the active cell and the selection,
                ' and the redraw is skipped.
                If blnCancel = True Then
                    m_adrActiveCell = oldActiveCell
                    m_clsSelectedCells.Cells = oldSelectedcell
                    Exit Sub
                End If
            End If
        ElseIf TypeOf m_objResizeRowCol Is RowData Then
            Dim clsRowData As RowData = CType(m_objResizeRowCol, RowData)
            ' The size grows by the mouse travel since the last move. A stored height of 0 is
            ' measured from DefaultHeight. Example: height 20, last Y 100 and now Y 105 give 25.
            Dim intNewHeight As Integer = clsRowData.Height + (e.Y - m_DownMouseLocation.Y)
            If clsRowData.Height = 0 Then intNewHeight += m_clsRows.DefaultHeight
            ' The height never goes below 1 pixel.
            If intNewHeight < 1 Then intNewHeight = 1
            clsRowData.Height = intNewHeight
            ' Rows before MostIndex2 make up the fixed header, so changing one of them changes the
            ' header height.
            If clsRowData.Index < m_clsRows.MostIndex2 Then m_clsRows.RefreshHeaderHeight()
            clsRowData = Nothing
            ' Saving the current Y makes the next move add only its own travel, not the whole
            ' distance since the press.
            m_DownMouseLocation.Y = e.Location.Y
        ElseIf TypeOf m_objResizeRowCol Is ColData Then
            Dim clsColData As ColData = CType(m_objResizeRowCol, ColData)
            ' This works like the row case, using X, DefaultWidth and the header width.
            Dim intNewWidth As Integer = clsColData.Width + (e.X - m_DownMouseLocation.X)
            If clsColData.Width = 0 Then intNewWidth += m_clsCols.DefaultWidth
            If intNewWidth < 1 Then intNewWidth = 1
            clsColData.Width = intNewWidth
            If clsColData.Index < m_clsCols.MostIndex2 Then m_clsCols.RefreshHeaderWidth()
            clsColData = Nothing
            m_DownMouseLocation.X = e.Location.X
        End If

        ' This ends any layout suspension left by Grd_FlickMove, so DrawGrid is allowed to paint.
        ResumeLayout2(False)
        DrawGrid()

    End Sub

#End Region

#Region "  Function  "


    ''' <summary>
    ''' Turns mouse travel, or a stored leftover offset when blnTimer is True, into new MostIndex2
    ''' and m_intAdjustX/Y values for columns and then rows. A negative offset moves forward through
    ''' the data and a positive one moves back, skipping hidden entries.
    ''' </summary>
    Private Sub Grd_FlickMove(ByVal blnTimer As Boolean)

        Dim mousePos As System.Drawing.Point = Control.MousePosition

        ' On a timer tick the offset comes from the stored doubles, rounded up with Ceiling. Code
        ' that lowers those values is not part of this method.
        If blnTimer Then
            m_intOffsetX = CInt(Math.Ceiling(m_dblOffsetXBk))
            m_intOffsetY = CInt(Math.Ceiling(m_dblOffsetYBk))
        Else
            ' Without mouse capture there is no drag to follow, so the grid is only redrawn.
            If m_mouseCapture = True Then
                m_intOffsetX = mousePos.X - m_lastMousePosition.X
                m_intOffsetY = mousePos.Y - m_lastMousePosition.Y
                m_dblOffsetXBk = m_intOffsetX
                m_dblOffsetYBk = m_intOffsetY
            Else
                DrawGrid()
                Exit Sub
            End If
        End If

        ' Layout stays suspended while the indexes change, so any DrawGrid call in this span
        ' returns at once.
        suspendLayout2()

        Dim clsAutoArg As FlickGridEventArgs
        If m_intOffsetX < 0 Then
            ' Scrolling needs at least one column after the fixed header columns.
            If m_clsCols.MaxIndex - m_clsCols.HeaderRightColIndex > 0 Then
                ' If a handler cancels the add, the leftover offset is cleared and the last mouse
                ' position is kept, so this step scrolls nothing.
                clsAutoArg = AutoAddRowCol(0, 1)
                If Not clsAutoArg Is Nothing AndAlso clsAutoArg.Cancel = True Then
                    m_dblOffsetXBk = 0
                    mousePos = m_lastMousePosition
                Else
                    wW = GetColWidth(m_clsCols.MostIndex2)
                    ' Whole columns are skipped while the total shift reaches the current column
                    ' width. Example: adjust -10, offset -50 and widths 40 move MostIndex2 on by
                    ' one and leave offset -10, so adjust becomes -20.
                    While Math.Abs(m_intAdjustX + m_intOffsetX) >= wW
                        m_clsCols.MostIndex2 += 1
                        While Not m_clsCols.Cols2(m_clsCols.MostIndex2) Is Nothing AndAlso m_clsCols.Cols2(m_clsCols.MostIndex2).Visible = False
                            m_clsCols.MostIndex2 += 1
                        End While
                        m_intOffsetX += wW
                        wW = GetColWidth(m_clsCols.MostIndex2)
                    End While

                    ' Landing exactly on the last column aligns it with no shift. Going past the
                    ' end pins MostIndex2 to MaxIndex with a shift based on the difference from
                    ' DefaultWidth.
                    If m_clsCols.MostIndex2 = m_clsCols.MaxIndex Then
                        m_intAdjustX = 0
                        m_intOffsetX = 0
                    ElseIf m_clsCols.MostIndex2 > m_clsCols.MaxIndex Then
                        m_clsCols.MostIndex2 = m_clsCols.MaxIndex
                        m_intAdjustX = (GetColWidth(m_clsCols.MostIndex2) - m_clsCols.DefaultWidth) * -1
                        m_intOffsetX = 0
                    End If

                    m_intAdjustX += m_intOffsetX
                End If
            End If
        ElseIf m_intOffsetX > 0 Then
            If m_clsCols.MaxIndex - m_clsCols.HeaderRightColIndex > 0 Then
                ' Here the offset moves back: it first uses up any negative shift, then steps back
                ' over earlier visible columns.
                clsAutoArg = AutoAddRowCol(0, -1)
                If Not clsAutoArg Is Nothing AndAlso clsAutoArg.Cancel = True Then
                    m_dblOffsetXBk = 0
                    mousePos = m_lastMousePosition
                Else
                    ' Example: adjust -15, offset 30 and previous width 40. The first pass leaves
                    ' offset 15 and adjust 0. The second moves MostIndex2 back one and leaves
                    ' offset -25, which becomes the new adjust.
                    While m_intOffsetX > 0
                        If m_intAdjustX < 0 Then
                            m_intOffsetX -= Math.Abs(m_intAdjustX)
                            m_intAdjustX = 0
                        Else
                            m_clsCols.MostIndex2 -= 1
                            While Not m_clsCols.Cols2(m_clsCols.MostIndex2) Is Nothing AndAlso m_clsCols.Cols2(m_clsCols.MostIndex2).Visible = False
                                m_clsCols.MostIndex2 -= 1
                            End While
                            m_intOffsetX -= GetColWidth(m_clsCols.MostIndex2)
                        End If
                    End While
                    ' Backing up stops at the first column after the fixed header columns, with no
                    ' shift.
                    If m_clsCols.MostIndex2 < m_clsCols.HeaderRightColIndex + 1 Then
                        m_clsCols.MostIndex2 = m_clsCols.HeaderRightColIndex + 1
                        m_intAdjustX = 0
                        m_intOffsetX = 0
                    End If

                    ' The loop ends with the offset at zero or below, so it is the new shift of
                    ' the new first column.
                    m_intAdjustX = m_intOffsetX
                End If
            End If
        End If

        Dim clsAutoArg2 As FlickGridEventArgs
        ' Rows follow the same rules as columns, with heights, HeaderBottomRowIndex and
        ' AutoAddRowCol(1, 0) or (-1, 0).
        If m_intOffsetY < 0 Then
            If m_clsRows.MaxIndex - m_clsRows.HeaderBottomRowIndex > 0 Then
                clsAutoArg2 = AutoAddRowCol(1, 0)
                If Not clsAutoArg2 Is Nothing AndAlso clsAutoArg2.Cancel = True Then
                    m_dblOffsetYBk = 0
                    mousePos = m_lastMousePosition
                Else
                    wH = GetRowHeight(m_clsRows.MostIndex2)
                    While Math.Abs(m_intAdjustY + m_intOffsetY) >= wH
                        m_clsRows.MostIndex2 += 1
                        While Not m_clsRows.Rows2(m_clsRows.MostIndex2) Is Nothing AndAlso m_clsRows.Rows2(m_clsRows.MostIndex2).Visible = False
                            m_clsRows.MostIndex2 += 1
                        End While
                        m_intOffsetY += wH
                        wH = GetRowHeight(m_clsRows.MostIndex2)
                    End While

                    If m_clsRows.MostIndex2 = m_clsRows.MaxIndex Then
                        m_intAdjustY = 0
                        m_intOffsetY = 0
                    ElseIf m_clsRows.MostIndex2 > m_clsRows.MaxIndex Then
                        m_clsRows.MostIndex2 = m_clsRows.MaxIndex
                        m_intAdjustY = (GetRowHeight(m_clsRows.MostIndex2) - m_clsRows.DefaultHeight) * -1
                        m_intOffsetY = 0
                    End If

                    m_intAdjustY += m_intOffsetY
                End If
            End If
        ElseIf m_intOffsetY > 0 Then
            If m_clsRows.MaxIndex - m_clsRows.HeaderBottomRowIndex > 0 Then
                clsAutoArg2 = AutoAddRowCol(-1, 0)
                If Not clsAutoArg2 Is Nothing AndAlso clsAutoArg2.Cancel = True Then
                    m_dblOffsetYBk = 0
                    mousePos = m_lastMousePosition
                Else
                    While m_intOffsetY > 0
                        If m_intAdjustY < 0 Then
                            m_intOffsetY -= Math.Abs(m_intAdjustY)
                            m_intAdjustY = 0
                        Else
                            m_clsRows.MostIndex2 -= 1
                            While Not m_clsRows.Rows2(m_clsRows.MostIndex2) Is Nothing AndAlso m_clsRows.Rows2(m_clsRows.MostIndex2).Visible = False
                                m_clsRows.MostIndex2 -= 1
                            End While
                            m_intOffsetY -= GetRowHeight(m_clsRows.MostIndex2)
                        End If
                    End While
                    If m_clsRows.MostIndex2 < m_clsRows.HeaderBottomRowIndex + 1 Then
                        m_clsRows.MostIndex2 = m_clsRows.HeaderBottomRowIndex + 1
                        m_intAdjustY = 0
                        m_intOffsetY = 0
                    End If

                    m_intAdjustY = m_intOffsetY
                End If
            End If
        End If

        ' Kept so the next mouse move measures only new travel. After a cancel this is the old
        ' position, so that travel is counted again next time.
        m_lastMousePosition = mousePos

        ResumeLayout2(False)

    End Sub

    ''' <summary>
    ''' Adds rows or columns at the edge the drag is moving toward. Row or Col is -1 for the start
    ''' and 1 for the end, and each caller here passes just one of them as non-zero. It returns
    ''' Nothing when no event was raised or when only the removal was cancelled; otherwise it
    ''' returns the event args, whose Cancel the caller checks.
    ''' </summary>
    Private Function AutoAddRowCol(ByVal Row As Integer, ByVal Col As Integer) As FlickGridEventArgs

        Dim arg As FlickGridEventArgs = Nothing

        If m_clsRows.AutoAddCount <> 0 Then
            If Row = -1 Then

                Dim autoAddCellIndex As Integer = -1
                ' Finds the first row after the header that has no RowData or is visible. Rows are
                ' added at the top only when that row is at the top with no shift.
                For i As Integer = m_clsRows.HeaderBottomRowIndex + 1 To m_clsRows.MaxIndex
                    Dim rData As RowData = m_clsRows.Rows2(i)
                    If rData Is Nothing OrElse rData.Visible = True Then
                        autoAddCellIndex = i
                        Exit For
                    End If
                Next

                If m_clsRows.MostIndex2 = autoAddCellIndex AndAlso m_intAdjustY = 0 Then

                    arg = New FlickGridEventArgs(-1, 0, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoAddBegin)
                    RaiseEvent CellAutoAdd(Me, arg)

                    If arg.Cancel = True Then
                        Return arg
                    End If

                    ' New rows go in right after the header. MostIndex2 moves down by AutoAddCount
                    ' so the rows already shown stay in place. Example: HeaderBottomRowIndex 0 and
                    ' AutoAddCount 10 give MostIndex2 11.
                    For i As Integer = 1 To m_clsRows.AutoAddCount
                        m_clsRows.Insert2(m_clsRows.HeaderBottomRowIndex + 1)
                    Next

                    m_clsRows.MostIndex2 = m_clsRows.AutoAddCount + (m_clsRows.HeaderBottomRowIndex + 1)

                    ' The same args object is reused, so a handler that sets Cancel during
                    ' AutoAddAfter also makes the caller cancel the scroll.
                    arg.EventType = FlickGridEventArgs.enmEventType.AutoAddAfter
                    RaiseEvent CellAutoAdd(Me, arg)

                    'MEMO: AutoAddBegin内でMaxIndexが再設定されることも考慮して、ここでもチェックする
                    If m_clsRows.AutoAddMaxIndex <> 0 AndAlso _
                        m_clsRows.MaxIndex > m_clsRows.AutoAddMaxIndex Then

                        arg = New FlickGridEventArgs(1, 0, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoRemoveBegin)
                        RaiseEvent CellAutoRemove(Me, arg)

                        If arg.Cancel = True Then
                            'MEMO: AutoRemoveをキャンセルしただけで、ドラッグスクロールまでキャンセルすると 
                            '行が追加された後でスクロールできなくなると、考えられる。
                            Return Nothing
                        End If

                        ' When adding at the top, the extra rows are dropped from the end by
                        ' lowering MaxIndex.
                        m_clsRows.MaxIndex = m_clsRows.AutoAddMaxIndex

                    End If

                End If
            ElseIf Row = 1 Then

                Dim lastRowAutoIndex As Integer = -1
                ' Finds the last row that has no RowData or is visible, scanning back from
                ' MaxIndex.
                For i As Integer = m_clsRows.MaxIndex To m_clsRows.HeaderBottomRowIndex + 1 Step -1
                    Dim rData As RowData = m_clsRows.Rows2(i)
                    If rData Is Nothing OrElse rData.Visible = True Then
                        lastRowAutoIndex = i
                        Exit For
                    End If
                Next

                ' Rows are appended when LeastIndex(True) equals the last visible row.
                If m_clsRows.LeastIndex(True) = lastRowAutoIndex Then

                    arg = New FlickGridEventArgs(1, 0, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoAddBegin)
                    RaiseEvent CellAutoAdd(Me, arg)
                    If arg.Cancel = True Then
                        Return arg
                    End If
                    ' Rows at the end are added by raising MaxIndex, with no Insert2 calls.
                    m_clsRows.MaxIndex += m_clsRows.AutoAddCount

                    arg.EventType = FlickGridEventArgs.enmEventType.AutoAddAfter
                    RaiseEvent CellAutoAdd(Me, arg)

                    'MEMO: AutoAddBegin内でMaxIndexが再設定されることも考慮して、ここでもチェックする
                    If m_clsRows.AutoAddMaxIndex <> 0 AndAlso _
                            m_clsRows.MaxIndex > m_clsRows.AutoAddMaxIndex Then

                        arg = New FlickGridEventArgs(-1, 0, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoRemoveBegin)
                        RaiseEvent CellAutoRemove(Me, arg)

                        If arg.Cancel = True Then
                            'MEMO: AutoRemoveをキャンセルしただけで、ドラッグスクロールまでキャンセルすると 
                            '行が追加された後でスクロールできなくなると、考えられる。
                            Return Nothing
                        End If

                        ' The first rows after the header are removed, MaxIndex - AutoAddMaxIndex of
                        ' them. Example: MaxIndex 120 and AutoAddMaxIndex 100 give 20 removals.
                        Dim intRemoveCount As Integer = m_clsRows.MaxIndex - m_clsRows.AutoAddMaxIndex
                        For i As Integer = 1 To intRemoveCount
                            m_clsRows.Remove2(m_clsRows.HeaderBottomRowIndex + 1)
                        Next
                        ' After rows are removed from the top, MostIndex2 is moved back by as many
                        ' so the shown rows stay in place.
                        m_clsRows.MostIndex2 -= intRemoveCount

                    End If

                End If

            End If
        End If

        ' Columns follow the same steps as rows, using HeaderRightColIndex.
        If m_clsCols.AutoAddCount <> 0 Then
            If Col = -1 Then

                Dim autoAddCellIndex As Integer = -1
                For i As Integer = m_clsCols.HeaderRightColIndex + 1 To m_clsCols.MaxIndex
                    Dim cData As ColData = m_clsCols.Cols2(i)
                    If cData Is Nothing OrElse cData.Visible = True Then
                        autoAddCellIndex = i
                        Exit For
                    End If
                Next

                If m_clsCols.MostIndex2 = autoAddCellIndex AndAlso m_intAdjustX = 0 Then

                    arg = New FlickGridEventArgs(0, -1, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoAddBegin)
                    RaiseEvent CellAutoAdd(Me, arg)
                    If arg.Cancel = True Then
                        Return arg
                    End If

                    For i As Integer = 1 To m_clsCols.AutoAddCount
                        m_clsCols.Insert2(m_clsCols.HeaderRightColIndex + 1)
                    Next

                    ' This keeps the columns already shown in place, as in the row case.
                    m_clsCols.MostIndex2 = m_clsCols.AutoAddCount + (m_clsCols.HeaderRightColIndex + 1)

                    arg.EventType = FlickGridEventArgs.enmEventType.AutoAddAfter
                    RaiseEvent CellAutoAdd(Me, arg)

                    'MEMO: AutoAddBegin内でMaxIndexが再設定されることも考慮して、ここでもチェックする
                    If m_clsCols.AutoAddMaxIndex <> 0 AndAlso _
                        m_clsCols.MaxIndex > m_clsCols.AutoAddMaxIndex Then

                        arg = New FlickGridEventArgs(0, 1, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoRemoveBegin)
                        RaiseEvent CellAutoRemove(Me, arg)

                        If arg.Cancel = True Then
                            'MEMO: AutoRemoveをキャンセルしただけで、ドラッグスクロールまでキャンセルすると 
                            '行が追加された後でスクロールできなくなると、考えられる。
                            Return Nothing
                        End If

                        ' When adding on the left, the extra columns are cut from the right.
                        m_clsCols.MaxIndex = m_clsCols.AutoAddMaxIndex

                    End If

                End If
            ElseIf Col = 1 Then

                Dim lastColAutoIndex As Integer = -1
                For i As Integer = m_clsCols.MaxIndex To m_clsCols.HeaderRightColIndex + 1 Step -1
                    Dim cData As ColData = m_clsCols.Cols2(i)
                    If cData Is Nothing OrElse cData.Visible = True Then
                        lastColAutoIndex = i
                        Exit For
                    End If
                Next

                ' Columns are added on the right only when LeastIndex(True) is the last visible
                ' column.
                If m_clsCols.LeastIndex(True) = lastColAutoIndex Then

                    arg = New FlickGridEventArgs(0, 1, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoAddBegin)
                    RaiseEvent CellAutoAdd(Me, arg)
                    If arg.Cancel = True Then
                        Return arg
                    End If


                    m_clsCols.MaxIndex += m_clsCols.AutoAddCount

                    arg.EventType = FlickGridEventArgs.enmEventType.AutoAddAfter
                    RaiseEvent CellAutoAdd(Me, arg)

                    'MEMO: AutoAddBegin内でMaxIndexが再設定されることも考慮して、ここでもチェックする
                    If m_clsCols.AutoAddMaxIndex <> 0 AndAlso _
                            m_clsCols.MaxIndex > m_clsCols.AutoAddMaxIndex Then

                        arg = New FlickGridEventArgs(0, -1, Nothing, Nothing, FlickGridEventArgs.enmEventType.AutoRemoveBegin)
                        RaiseEvent CellAutoRemove(Me, arg)
                        If arg.Cancel = True Then
                            'MEMO: AutoRemoveをキャンセルしただけで、ドラッグスクロールまでキャンセルすると 
                            '行が追加された後でスクロールできなくなると、考えられる。
                            Return Nothing
                        End If

                        ' When adding on the right, the extra columns are removed just after the
                        ' header. MostIndex2 then moves back by as many so the view does not jump.
                        Dim intRemoveCount As Integer = m_clsCols.MaxIndex - m_clsCols.AutoAddMaxIndex
                        For i As Integer = 1 To intRemoveCount
                            m_clsCols.Remove2(m_clsCols.HeaderRightColIndex + 1)
                        Next
                        m_clsCols.MostIndex2 -= intRemoveCount

                    End If

                End If
            End If
        End If

        ' Nothing when AutoAddCount is 0 for the direction used or the edge was not reached.
        Return arg


    End Function

    ''' <summary>
    ''' Paints the headers and body into m_g, each in its own clip rectangle, starting at MostIndex2
    ''' with m_intAdjustX/Y added to the start position, and then calls Refresh.
    ''' </summary>
    Private Sub DrawGrid()

        ' A suspended layout skips painting, which is why callers end suspension before drawing.
        If m_blnSuspendLayouted = True OrElse m_blnSuspendLayouted2 = True Then Exit Sub

        ' With no graphics object, no width or a hidden control there is nothing to paint.
        If m_g Is Nothing OrElse Me.Width < 1 OrElse Me.Height < 0 OrElse Me.Visible = False Then Exit Sub
        suspendLayout2()
        If m_blnScrollBar Then ScrollBarAutoVisible()

        ' A MaxIndex of -1 means no rows or no columns, so only the background is filled.
        If m_clsCols.MaxIndex = -1 OrElse m_clsRows.MaxIndex = -1 Then
            m_g.ResetClip()
            m_g.FillRectangle(m_blsGridBackColor, Me.ClientRectangle)
            ResumeLayout2(False)
            Refresh()
            Exit Sub
        End If

        ' With both headers there are four regions. The corner is fixed, the column headers scroll
        ' only across, the row headers scroll only down, and the body scrolls both ways.
        If m_clsRows.HeaderHeight > 0 AndAlso m_clsCols.HeaderWidth > 0 Then
            m_g.SetClip(New Rectangle(0, 0, m_clsCols.HeaderWidth, m_clsRows.HeaderHeight))
            DrawCell(0, 0, 0, 0, 0, 0, enmIsHeaderCell.RowColHeader)

            m_g.SetClip(New Rectangle(m_clsCols.HeaderWidth, 0, Me.Width - m_clsCols.HeaderWidth, m_clsRows.HeaderHeight))
            DrawCell(m_intAdjustX + m_clsCols.HeaderWidth, 0, m_clsCols.MostIndex2, 0, m_clsCols.HeaderWidth, 0, enmIsHeaderCell.ColHeader)

            m_g.SetClip(New Rectangle(0, m_clsRows.HeaderHeight, m_clsCols.HeaderWidth, Me.Height - m_clsRows.HeaderHeight))
            DrawCell(0, m_intAdjustY + m_clsRows.HeaderHeight, 0, m_clsRows.MostIndex2, 0, m_clsRows.HeaderHeight, enmIsHeaderCell.RowHeader)

            m_g.SetClip(New Rectangle(m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, Me.Width - m_clsCols.HeaderWidth, Me.Height - m_clsRows.HeaderHeight))
            DrawCell(m_intAdjustX + m_clsCols.HeaderWidth, m_intAdjustY + m_clsRows.HeaderHeight, m_clsCols.MostIndex2, m_clsRows.MostIndex2, m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, enmIsHeaderCell.None)
        ElseIf m_clsRows.HeaderHeight > 0 Then
            ' With only a header row, the header strip uses the full width and scrolls only
            ' across.
            m_g.SetClip(New Rectangle(0, 0, Me.Width, m_clsRows.HeaderHeight))
            DrawCell(m_intAdjustX, 0, m_clsCols.MostIndex2, 0, 0, 0, enmIsHeaderCell.ColHeader)

            m_g.SetClip(New Rectangle(m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, Me.Width - m_clsCols.HeaderWidth, Me.Height - m_clsRows.HeaderHeight))
            DrawCell(m_intAdjustX + m_clsCols.HeaderWidth, m_intAdjustY + m_clsRows.HeaderHeight, m_clsCols.MostIndex2, m_clsRows.MostIndex2, m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, enmIsHeaderCell.None)
        ElseIf m_clsCols.HeaderWidth > 0 Then
            ' With only header columns, the header strip uses the full height and scrolls only
            ' down.
            m_g.SetClip(New Rectangle(0, 0, m_clsCols.HeaderWidth, Me.Height))
            DrawCell(0, m_intAdjustY, 0, m_clsRows.MostIndex2, 0, 0, enmIsHeaderCell.RowHeader)

            m_g.SetClip(New Rectangle(m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, Me.Width - m_clsCols.HeaderWidth, Me.Height - m_clsRows.HeaderHeight))
            DrawCell(m_intAdjustX + m_clsCols.HeaderWidth, m_intAdjustY + m_clsRows.HeaderHeight, m_clsCols.MostIndex2, m_clsRows.MostIndex2, m_clsCols.HeaderWidth, m_clsRows.HeaderHeight, enmIsHeaderCell.None)
        Else
            ' With no headers, the whole client area is one body region.
            m_g.SetClip(New Rectangle(0, 0, Me.Width, Me.Height))
            DrawCell(m_intAdjustX, m_intAdjustY, m_clsCols.MostIndex2, m_clsRows.MostIndex2, 0, 0, enmIsHeaderCell.None)
        End If

        ResumeLayout2(False)

        ' Refresh is called after ResumeLayout2, once all regions have been drawn into m_g.
        Refresh()
    End Sub

#End Region


End Class
