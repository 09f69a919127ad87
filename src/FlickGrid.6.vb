' Keeps the grid's column settings and its sparse cell data, together with the row, column and
' cell records they store. ColBase holds ColData in a dictionary keyed by column position, where
' the public Cols indexer creates entries on first read. It derives the header strip width and the
' rightmost visible column from stored widths, with DefaultWidth as the fallback. CellBase owns
' the border pens, the paddings and a SortedDictionary of CellData keyed by Address; its Insert,
' Remove and Clean methods move, dispose or drop entries so that each map key and the record's own
' row and column stay in step. Column insertion and MaxIndex changes first raise the owner's
' cancelable max-index event, and Insert and Clean run their Friend worker between suspendLayout2
' and ResumeLayout2 before redrawing once.
#Region "Imports"

Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

#End Region

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "■ Col Properties"

    ''' <summary>
    ''' 列コレクション基底クラス
    ''' </summary>
    ''' <remarks>
    ''' 本クラスで保持する列を示す添字(Index)は、保持レンジTrue時を除き容量上限を示す添字であり、
    ''' 2次元配列上のインデックスを保持するものではありません。
    ''' 配列インデックスを示す場合、Address構造体型を使用します。
    ''' </remarks>
    Partial Public Class ColBase
        Implements System.IDisposable


        ''' <summary>
        ''' 指定位置に列を挿入します。
        ''' </summary>
        Public Sub Insert(ByVal Col As Integer)
            ' Col may be -1, which appends after the last column, or any position from 0 through
            ' MaxIndex. In that case the new column takes that position, and the column there and
            ' every column after it move right by one.
            If Col < -1 OrElse Col > m_intMaxIndex Then
                Throw New System.ArgumentOutOfRangeException()
            End If

            ' The event carries row -1, the target column and the Insert_Col type. If a handler
            ' sets Cancel, nothing has changed yet, so the method returns without inserting or
            ' redrawing.
            Dim clsArgs As New FlickGridEventArgs(-1, Col, Nothing, Nothing, FlickGridEventArgs.enmEventType.Insert_Col)
            m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, clsArgs)
            If clsArgs.Cancel Then
                Return
            End If

            ' Insert2 runs between the owner's suspendLayout2 and ResumeLayout2(False) calls and
            ' does not redraw the grid itself, so the grid is drawn once, after the whole shift.
            m_clsOwnerGrid.suspendLayout2()
            Insert2(Col)
            m_clsOwnerGrid.ResumeLayout2(False)
            MeRedraw()
        End Sub


        ''' <summary>
        ''' 指定位置に列を挿入します。
        ''' </summary>
        Friend Sub Insert2(ByVal Col As Integer)
            ' With Col = -1 (append) nothing shifts: the column settings, the cell table and,
            ' through the refresh below, the selection stay as they are.
            If Col <> -1 Then
                ' Walking from the top index down means each entry moves into a key that is
                ' already vacated. For MaxIndex 4 and Col 2, keys move 4→5, 3→4, then 2→3, which
                ' leaves key 2 empty so the new column starts with default settings. Absent keys
                ' are skipped, so gaps in the sparse map stay gaps.
                For iBef As Integer = m_intMaxIndex To Col Step -1
                    If m_dicCols.ContainsKey(iBef) Then
                        Dim clsData As ColData = m_dicCols.Item(iBef)
                        m_dicCols.Remove(iBef)
                        ' Index2 is raised together with the key, so the ColData's own index still
                        ' matches its dictionary key after the move.
                        clsData.Index2 += 1
                        m_dicCols.Add(clsData.Index2, clsData)
                    End If
                Next
                ' CellBase.Insert loops down from the column MaxIndex, so it is called before
                ' m_intMaxIndex grows. The last column's cells land one past the old upper bound,
                ' which the increment below makes valid.
                m_clsOwnerGrid.m_clsCells.Insert(-1, Col)
            End If

            ' Exactly one column is added, in the append case too.
            m_intMaxIndex += 1
            m_clsOwnerGrid.SelectedCellRefresh(-1, Col, 1)
            ' After the shift the header positions may hold different ColData entries, or an empty
            ' slot counted at DefaultWidth, so the header width is recomputed.
            RefreshHeaderWidth()
        End Sub


        ''' <summary>
        ''' 親グリッドを取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Description("親グリッドを取得します。※参照のみ")> Public ReadOnly Property OwnerGrid() As FlickGrid
            Get
                Return m_clsOwnerGrid
            End Get
        End Property


        ''' <summary>
        ''' 現在の左上列位置を設定/取得します。
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <System.ComponentModel.Description("現在の左上列位置を設定/取得します。")> _
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DefaultValue(0)> Public Property MostIndex() As Integer
            Get
                Return m_intMostIndex
            End Get
            Set(ByVal Value As Integer)
                If m_clsOwnerGrid IsNot Nothing Then
                    ' m_intAdjustX is the owner's pixel offset that LeastIndex adds before summing
                    ' widths. It is cleared here so an offset from the previous left column does
                    ' not carry over to the new one.
                    m_clsOwnerGrid.m_intAdjustX = 0
                End If
                m_intMostIndex = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 現在の左上列位置を設定/取得します。
        ''' </summary>
        Friend Property MostIndex2() As Integer
            Get
                Return m_intMostIndex
            End Get
            Set(ByVal Value As Integer)
                ' Unlike the public MostIndex setter, this leaves the owner's m_intAdjustX
                ' unchanged, so internal callers can move the left column and keep the current
                ' pixel offset.
                m_intMostIndex = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 列サイズ規定値を設定/取得します。
        ''' </summary>
        <System.ComponentModel.DefaultValue(50)> _
        <System.ComponentModel.Description("列サイズ規定値を設定/取得します。")> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Property DefaultWidth() As Integer
            Get
                Return m_intDefaultWidth
            End Get
            Set(ByVal Value As Integer)
                m_intDefaultWidth = Value
                ' Header columns that are absent or have width 0 are counted at DefaultWidth, so
                ' the header width must be recomputed before redrawing.
                RefreshHeaderWidth()
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 列配列数を設定/取得します。
        ''' </summary>
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.Description("列配列数を設定/取得します。")> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Property MaxIndex() As Integer
            Get
                Return m_intMaxIndex
            End Get
            Set(ByVal Value As Integer)
                ' -1 is the smallest accepted value and means there are no columns.
                If Value < -1 Then
                    Throw New System.ApplicationException("-1以上の値を指定する必要があります。")
                End If
                ' Setting the current value returns early: no event is raised and nothing is
                ' redrawn.
                If m_intMaxIndex = Value Then
                    Return
                End If

                ' The event carries the old and new upper bounds. If a handler sets Cancel, the
                ' column count stays as it was.
                Dim clsArgs As New FlickGridEventArgs(-1, -1, m_intMaxIndex, Value, FlickGridEventArgs.enmEventType.Change_Col_MaxIndex)
                m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, clsArgs)
                If clsArgs.Cancel Then
                    Return
                End If

                ' Shrinking first passes the dropped range to Clean. Going from 9 to 5, for
                ' example, passes 6 and 9. Growing needs no such step because the new positions
                ' have no stored entries.
                If m_clsOwnerGrid IsNot Nothing AndAlso Value < m_intMaxIndex Then
                    Clean(Value + 1, m_intMaxIndex)
                End If
                m_intMaxIndex = Value
                m_clsOwnerGrid.SelectedCellRefresh(-1, 0, 0)
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 右方向へのヘッダ列配列数を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("右方向へのヘッダ列配列数を設定/取得します。")> _
        <System.ComponentModel.DefaultValue(-1)> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Property HeaderRightColIndex() As Integer
            Get
                Return m_intHeaderRightColIndex
            End Get
            Set(ByVal Value As Integer)
                ' MostIndex is shifted by the change in header column count: the old count (old
                ' index + 1) is taken off and the new count (Value + 1) is added. With MostIndex
                ' 3, going from -1 (no header columns) to 1 gives 3 - 0 + 2 = 5.
                m_intMostIndex -= (m_intHeaderRightColIndex + 1)
                m_intMostIndex += (Value + 1)
                m_intHeaderRightColIndex = Value
                RefreshHeaderWidth()
                If m_clsOwnerGrid IsNot Nothing Then
                    ' The header width is already recomputed when the owner's InitMostIndex runs,
                    ' and the grid is redrawn after it.
                    m_clsOwnerGrid.InitMostIndex()
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 自動追加数を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("自動追加数を設定/取得します。1以上の値を設定すると、見た目の列の末端を越えたGUI操作を行った場合に自動で列を追加/挿入します。")> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Property AutoAddCount() As Integer
            Get
                Return m_intAutoAddCount
            End Get
            Set(ByVal Value As Integer)
                ' The value is only stored, with no range check and no redraw. AutoAddMaxIndex
                ' below behaves the same way.
                m_intAutoAddCount = Value
            End Set
        End Property


        ''' <summary>
        ''' 自動追加最大配列数を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("自動追加最大配列数を設定/取得します。1以上の値を設定すると自動追加が行われたタイミングで指定数を超えた列を自動破棄します。")> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Property AutoAddMaxIndex() As Integer
            Get
                Return m_intAutoAddMaxIndex
            End Get
            Set(ByVal Value As Integer)
                m_intAutoAddMaxIndex = Value
            End Set
        End Property


        ''' <summary>
        ''' 現在のグリッドの見た目の最右セルの列位置を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("現在のグリッドの見た目の最右セルの列位置を取得します。※参照のみ")> _
        Public ReadOnly Property LeastIndex(Optional ByVal blnFullDrawOnly As Boolean = False) As Integer
            Get
                Dim intRet As Integer
                ' The available width is the control's client width minus the header strip. It
                ' also loses the vertical scroll bar's width less 1 when the bar is visible, and 2
                ' pixels for any border style other than None.
                Dim intClientWidth As Integer = m_clsOwnerGrid.ClientRectangle.Width - m_intHeaderWidth
                If m_clsOwnerGrid.VScrollBar1.Visible Then
                    intClientWidth -= (m_clsOwnerGrid.VScrollBar1.Width - 1)
                End If
                If m_clsOwnerGrid.BorderStyle <> System.Windows.Forms.BorderStyle.None Then
                    intClientWidth -= 2
                End If

                ' The running total starts at the owner's m_intAdjustX pixel offset, so the
                ' columns counted are those that fit once that offset is applied.
                Dim intSumWidth As Integer = m_clsOwnerGrid.m_intAdjustX
                Dim intLastFull As Integer = m_intMostIndex

                ' Columns are summed from the current left column. Hidden columns add nothing and
                ' leave intLastFull unchanged.
                For intRet = m_intMostIndex To m_intMaxIndex
                    Dim clsCol As ColData = Nothing
                    If m_dicCols.ContainsKey(intRet) Then
                        clsCol = m_dicCols.Item(intRet)
                    End If
                    ' A column with no stored ColData counts as visible. A width below 1 falls
                    ' back to DefaultWidth, which matches RefreshHeaderWidth because the Width
                    ' setter never stores a negative value.
                    If clsCol Is Nothing OrElse clsCol.Visible Then
                        If clsCol Is Nothing OrElse clsCol.Width < 1 Then
                            intSumWidth += m_intDefaultWidth
                        Else
                            intSumWidth += clsCol.Width
                        End If
                        ' The loop stops at the first column whose right edge reaches the
                        ' available width, so intRet is the last column that is at least partly on
                        ' screen. A column ending exactly on the edge counts as fully drawn.
                        If intSumWidth >= intClientWidth Then
                            Exit For
                        End If
                        ' intLastFull tracks the last visible column whose right edge is still
                        ' inside the area.
                        intLastFull = intRet
                    End If
                Next

                ' Take DefaultWidth 50, no stored columns, offset 0 and 180 pixels available. The
                ' sums reach 50, 100, 150 and 200, so the loop exits at column 3 and returns 3.
                ' The full-draw form sees 200 > 180 and returns 2 instead. With 200 pixels
                ' available, both forms return 3.
                If blnFullDrawOnly AndAlso intSumWidth > intClientWidth Then
                    intRet = intLastFull
                End If
                ' When no column reaches the edge, the For loop ends with intRet one past
                ' m_intMaxIndex. When MostIndex is already beyond MaxIndex, the loop never runs
                ' and intRet stays at MostIndex. The clamp brings both cases back to the last
                ' column.
                If intRet > m_intMaxIndex Then
                    intRet = m_intMaxIndex
                End If
                Return intRet
            End Get
        End Property


        ''' <summary>
        ''' ヘッダ領域の幅を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("ヘッダ領域の幅を取得します。※参照のみ")> Public ReadOnly Property HeaderWidth() As Integer
            Get
                ' Returns the value from the latest RefreshHeaderWidth call; nothing is recomputed
                ' on read.
                Return m_intHeaderWidth
            End Get
        End Property


        ''' <summary>
        ''' 列コレクション情報を取得します。
        ''' </summary>
        Public ReadOnly Property Cols(ByVal Index As Integer) As ColData
            Get
                ' Only positions 0 through MaxIndex are accepted, so -1 throws here even though
                ' Insert accepts it.
                If Index < 0 OrElse m_intMaxIndex < Index Then
                    Throw New System.IndexOutOfRangeException()
                End If
                ' Reading a position with no stored entry creates a ColData for it and keeps it in
                ' the map, so reading alone grows the dictionary.
                If Not m_dicCols.ContainsKey(Index) Then
                    Dim clsData As New ColData(m_clsOwnerGrid, Index)
                    m_dicCols.Add(Index, clsData)
                    Return clsData
                End If
                Return m_dicCols.Item(Index)
            End Get
        End Property


        ''' <summary>
        ''' 列コレクション情報を設定/取得します。
        ''' </summary>
        Friend Property Cols2(ByVal Index As Integer) As ColData
            Get
                ' Internal lookups use this instead of Cols so that asking about a column never
                ' creates an entry. Nothing means the column has only default settings.
                If Not m_dicCols.ContainsKey(Index) Then
                    Return Nothing
                End If
                Return m_dicCols.Item(Index)
            End Get
            Set(ByVal Value As ColData)
                If Not m_dicCols.ContainsKey(Value.Index) Then
                    m_dicCols.Add(Index, Value)
                Else
                    m_dicCols.Item(Value.Index) = Value
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 再描画します。
        ''' </summary>
        Private Sub MeRedraw()
            ' When the owner reference is Nothing, the setters only store their values and nothing
            ' is drawn.
            If m_clsOwnerGrid IsNot Nothing Then
                m_clsOwnerGrid.DrawGrid()
            End If
        End Sub


        ''' <summary>
        ''' ヘッダ領域の幅を再計算します。
        ''' </summary>
        Friend Sub RefreshHeaderWidth()
            ' Sums columns 0 through HeaderRightColIndex. Absent entries and width 0 count as
            ' DefaultWidth, and hidden columns count as 0. With DefaultWidth 50,
            ' HeaderRightColIndex 2, column 1 at width 80 and column 2 hidden, the result is 50 +
            ' 80 + 0 = 130. With -1 the loop is empty and the width is 0.
            m_intHeaderWidth = 0
            For iCol As Integer = 0 To m_intHeaderRightColIndex
                Dim clsCol As ColData = Cols2(iCol)
                If clsCol Is Nothing Then
                    m_intHeaderWidth += m_intDefaultWidth
                ElseIf clsCol.Visible Then
                    If clsCol.Width = 0 Then
                        m_intHeaderWidth += m_intDefaultWidth
                    Else
                        m_intHeaderWidth += clsCol.Width
                    End If
                End If
            Next
        End Sub

    End Class

#End Region

#Region "■ Cell Properties"

    ''' <summary>
    ''' セル設定情報基底クラス
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter))> Public Class CellBase
        Implements System.IDisposable

        Private m_clsOwnerGrid As FlickGrid
        Private m_clrForeImageTranceparentColor As System.Drawing.Color
        ''' <summary>
        ''' The four pens are created in the constructor and disposed in Dispose. The color
        ''' properties change Color on these same pen objects rather than replacing them.
        ''' </summary>
        Private m_penBorderColorVertical As System.Drawing.Pen
        Private m_penBorderColorHorizontal As System.Drawing.Pen
        Private m_penBorderColorVerticalHead As System.Drawing.Pen
        Private m_penBorderColorHorizontalHead As System.Drawing.Pen
        Private m_padPadding As System.Windows.Forms.Padding
        Private m_padGraphPadding As System.Windows.Forms.Padding
        ''' <summary>
        ''' The cell table is sparse: entries exist only for cells read through Cells or stored
        ''' through Cells2 or Cells3. They are kept sorted by Address.
        ''' </summary>
        Private m_dicCells As SortedDictionary(Of Address, CellData)


        ''' <summary>
        ''' セル境界線は灰色、見出し境界線は無指定(セル境界線色を適用)で生成します。
        ''' </summary>
        Public Sub New(ByVal OwnerGrid As FlickGrid)
            m_clsOwnerGrid = OwnerGrid
            m_penBorderColorVertical = New System.Drawing.Pen(System.Drawing.Color.Gray)
            m_penBorderColorHorizontal = New System.Drawing.Pen(System.Drawing.Color.Gray)
            m_penBorderColorVerticalHead = New System.Drawing.Pen(System.Drawing.Color.Empty)
            m_penBorderColorHorizontalHead = New System.Drawing.Pen(System.Drawing.Color.Empty)
            ' Both paddings start at 2 pixels on every side.
            m_padPadding = New System.Windows.Forms.Padding(2)
            m_padGraphPadding = New System.Windows.Forms.Padding(2)
            m_dicCells = New SortedDictionary(Of Address, CellData)
        End Sub


        ''' <summary>
        ''' 解放します。
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Disposes the four pens and drops every reference. Afterwards the owner is Nothing,
            ' so MeRedraw no longer draws.
            m_clsOwnerGrid = Nothing
            m_clrForeImageTranceparentColor = Nothing
            m_penBorderColorVertical.Dispose()
            m_penBorderColorVertical = Nothing
            m_penBorderColorHorizontal.Dispose()
            m_penBorderColorHorizontal = Nothing
            m_penBorderColorVerticalHead.Dispose()
            m_penBorderColorVerticalHead = Nothing
            m_penBorderColorHorizontalHead.Dispose()
            m_penBorderColorHorizontalHead = Nothing
            m_padPadding = Nothing
            m_padGraphPadding = Nothing
            m_dicCells.Clear()
            m_dicCells = Nothing

            GC.SuppressFinalize(Me)

        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Public Sub Clean(ByVal Row As Integer, ByVal Col As Integer)
            ' Clears every part of one cell by using that cell as both corners of the rectangle.
            Clean(True, True, True, True, True, True, Row, Col, Row, Col)
        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Public Sub Clean(ByVal Row As Integer, ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
            ' Clears every part of the inclusive rectangle from Row1, Col1 to Row2, Col2.
            Clean(True, True, True, True, True, True, Row1, Col1, Row2, Col2)
        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, ByVal ForeImage As Boolean, ByVal BackImage As Boolean, ByVal Tag As Boolean, ByVal Merge As Boolean, ByVal StyleCell As Boolean, ByVal Row As Integer, ByVal Col As Integer)
            ' Clears only the parts whose flags are True, on a single cell.
            Clean(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, Row, Col, Row, Col)
        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, ByVal ForeImage As Boolean, ByVal BackImage As Boolean, ByVal Tag As Boolean, ByVal Merge As Boolean, ByVal StyleCell As Boolean, ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
            ' Clean2 and Clean3 do not redraw, so this public form brackets them with
            ' suspendLayout2 and ResumeLayout2(False) and draws once at the end.
            m_clsOwnerGrid.suspendLayout2()
            Clean2(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, Row1, Col1, Row2, Col2)
            m_clsOwnerGrid.ResumeLayout2(False)
            MeRedraw()
        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Friend Sub Clean2(ByVal DataValue As Boolean, ByVal ForeImage As Boolean, ByVal BackImage As Boolean, ByVal Tag As Boolean, ByVal Merge As Boolean, ByVal StyleCell As Boolean, ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
            If Merge Then
                ' The rectangle is passed as a start cell plus row and column differences. A
                ' single cell gives (Row1, Col1, 0, 0), and rows 2 to 5 of column 1 give (2, 1, 3,
                ' 0). Merge is the one flag that Clean3 does not take.
                m_clsOwnerGrid.DelMergeFromDiff2(Row1, Col1, Row2 - Row1, Col2 - Col1)
            End If
            Clean3(DataValue, ForeImage, BackImage, Tag, StyleCell, Row1, Col1, Row2, Col2)
        End Sub


        ''' <summary>
        ''' 指定レンジを消去します。
        ''' </summary>
        Friend Sub Clean3(ByVal DataValue As Boolean, ByVal ForeImage As Boolean, ByVal BackImage As Boolean, ByVal Tag As Boolean, ByVal StyleCell As Boolean, ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
            ' Both loops are inclusive. If Row1 > Row2 or Col1 > Col2, no cell is visited.
            For ROW As Integer = Row1 To Row2
                For Col As Integer = Col1 To Col2

                    ' Cells2 returns Nothing for a cell with no entry, so cleaning an empty area
                    ' never creates records.
                    Dim clsCell As CellData = m_clsOwnerGrid.m_clsCells.Cells2(ROW, Col)
                    If clsCell IsNot Nothing Then

                        If DataValue Then clsCell.DataValue = Nothing
                        ' The images are released; the ForeImage setter disposes a copy the
                        ' cell made itself, and the caller's images stay usable.
                        If ForeImage AndAlso clsCell.ForeImage IsNot Nothing Then
                            clsCell.ForeImage = Nothing
                        End If
                        If BackImage AndAlso clsCell.BackImage IsNot Nothing Then
                            clsCell.BackImage = Nothing
                        End If
                        If Tag Then clsCell.Tag = Nothing
                        If StyleCell Then clsCell.Style = Nothing

                        ' Once every part is empty, the entry is removed from the map and
                        ' disposed, which keeps the table sparse. A MergeSize kept because Merge
                        ' was False counts as non-empty here. A later read through Cells then
                        ' creates a fresh record.
                        If clsCell.DataValue Is Nothing _
                            AndAlso clsCell.ForeImage Is Nothing _
                            AndAlso clsCell.BackImage Is Nothing _
                            AndAlso clsCell.Tag Is Nothing _
                            AndAlso clsCell.Style Is Nothing _
                            AndAlso clsCell.MergeSize Is Nothing Then

                            ' The record is taken out of the map before Dispose, which releases a
                            ' fore-image copy the cell made itself.
                            m_clsOwnerGrid.m_clsCells.m_dicCells.Remove(New Address(ROW, Col))
                            clsCell.Dispose()
                            clsCell = Nothing

                        End If

                    End If

                Next
            Next
        End Sub


        ''' <summary>
        ''' セル情報を除去します。
        ''' </summary>
        Friend Sub Remove(ByVal Row As Integer, ByVal Col As Integer)

            ' Row = -1 skips the row step and Col = -1 skips the column step, so one call can
            ' remove a row, a column, or both.
            If Row <> -1 Then
                '--------------------------------------------------------------------------------------------------------------------------------
                ' 指定Row以降のセル情報を1つ前に移動します。
                '--------------------------------------------------------------------------------------------------------------------------------
                m_clsOwnerGrid.DelMergeFromDiff2(Row, 0, 0, m_clsOwnerGrid.m_clsCols.MaxIndex)

                ' Merges on the removed row across all columns go to DelMergeFromDiff2 first. Rows
                ' are then walked upward so each row moves into a slot that is already empty.
                ' Removing row 2 disposes row 2's cells, then moves row 3 to 2, row 4 to 3, and so
                ' on up to the current row MaxIndex.
                For iBef As Integer = Row To m_clsOwnerGrid.m_clsRows.MaxIndex
                    For jBef As Integer = 0 To m_clsOwnerGrid.m_clsCols.MaxIndex

                        Dim adrBef As New Address(iBef, jBef)
                        If m_dicCells.ContainsKey(adrBef) Then

                            Dim clsData As CellData = m_dicCells.Item(adrBef)
                            m_dicCells.Remove(adrBef)
                            ' Cells on the removed row are disposed and not put back into the map.
                            If iBef = Row Then
                                '--------------------------------------------------------------------------------------------------------------------------------
                                ' 削除行をDispose
                                '--------------------------------------------------------------------------------------------------------------------------------
                                clsData.Dispose()
                                clsData = Nothing
                            Else
                                '--------------------------------------------------------------------------------------------------------------------------------
                                ' 対象行を一つ前へ移動
                                '--------------------------------------------------------------------------------------------------------------------------------
                                adrBef.Row -= 1
                                ' Address is a structure, so changing adrBef.Row builds the new
                                ' key without touching the old one. Row2 moves the record's own
                                ' row to match.
                                clsData.Row2 -= 1
                                m_dicCells.Add(adrBef, clsData)
                            End If

                        End If

                    Next
                Next
            End If


            ' The column step mirrors the row step. Merges on column Col across all rows go to
            ' DelMergeFromDiff2, column Col's cells are disposed, and later columns move left one
            ' at a time in ascending order.
            If Col <> -1 Then
                '--------------------------------------------------------------------------------------------------------------------------------
                ' 指定Col以降のセル情報を1つ前に移動します。
                '--------------------------------------------------------------------------------------------------------------------------------
                m_clsOwnerGrid.DelMergeFromDiff2(0, Col, m_clsOwnerGrid.m_clsRows.MaxIndex, 0)

                For jBef As Integer = Col To m_clsOwnerGrid.m_clsCols.MaxIndex
                    For iBef As Integer = 0 To m_clsOwnerGrid.m_clsRows.MaxIndex

                        Dim adrBef As New Address(iBef, jBef)
                        If m_dicCells.ContainsKey(adrBef) Then

                            Dim clsData As CellData = m_dicCells.Item(adrBef)
                            m_dicCells.Remove(adrBef)
                            If jBef = Col Then
                                '--------------------------------------------------------------------------------------------------------------------------------
                                ' 削除列をDispose
                                '--------------------------------------------------------------------------------------------------------------------------------
                                clsData.Dispose()
                                clsData = Nothing
                            Else
                                '--------------------------------------------------------------------------------------------------------------------------------
                                ' 対象列を一つ前へ移動
                                '--------------------------------------------------------------------------------------------------------------------------------
                                adrBef.Col -= 1
                                ' Col2 keeps the record's own column equal to its new key.
                                clsData.Col2 -= 1
                                m_dicCells.Add(adrBef, clsData)
                            End If

                        End If

                    Next
                Next
            End If

        End Sub


        ''' <summary>
        ''' セル情報を移動挿入します。
        ''' </summary>
        Friend Sub Insert(ByVal Row As Integer, ByVal Col As Integer)

            ' Insert only moves entries, so the new row or column starts with no stored cells. It
            ' loops from the current MaxIndex, so it must run before that bound is raised; the
            ' last row's or column's cells then land one past it.
            If Row <> -1 Then
                '--------------------------------------------------------------------------------------------------------------------------------
                ' 指定Row以降のセル情報を1つ移動します。
                '--------------------------------------------------------------------------------------------------------------------------------
                m_clsOwnerGrid.DelMergeFromDiff2(Row, 0, 0, m_clsOwnerGrid.m_clsCols.MaxIndex)
                ' Descending order is needed so each move targets a key that is already free.
                ' Inserting at row 1 with MaxIndex 3 moves row 3 to 4, then 2 to 3, then 1 to 2.
                For iBef As Integer = m_clsOwnerGrid.m_clsRows.MaxIndex To Row Step -1
                    For jBef As Integer = m_clsOwnerGrid.m_clsCols.MaxIndex To 0 Step -1

                        Dim adrBef As New Address(iBef, jBef)
                        If m_dicCells.ContainsKey(adrBef) Then
                            Dim clsData As CellData = m_dicCells.Item(adrBef)
                            m_dicCells.Remove(adrBef)
                            adrBef.Row += 1
                            ' Row2 keeps the record's own row equal to its new key.
                            clsData.Row2 += 1
                            m_dicCells.Add(adrBef, clsData)
                        End If

                    Next
                Next
            End If

            ' The column step mirrors the row step, moving column Col and every later column one
            ' to the right, starting from the last column.
            If Col <> -1 Then
                '--------------------------------------------------------------------------------------------------------------------------------
                ' 指定Col以降のセル情報を1つ移動します。
                '--------------------------------------------------------------------------------------------------------------------------------
                m_clsOwnerGrid.DelMergeFromDiff2(0, Col, m_clsOwnerGrid.m_clsRows.MaxIndex, 0)
                For jBef As Integer = m_clsOwnerGrid.m_clsCols.MaxIndex To Col Step -1
                    For iBef As Integer = m_clsOwnerGrid.m_clsRows.MaxIndex To 0 Step -1

                        Dim adrBef As New Address(iBef, jBef)
                        If m_dicCells.ContainsKey(adrBef) Then
                            Dim clsData As CellData = m_dicCells.Item(adrBef)
                            m_dicCells.Remove(adrBef)
                            adrBef.Col += 1
                            ' Col2 keeps the record's own column equal to its new key.
                            clsData.Col2 += 1
                            m_dicCells.Add(adrBef, clsData)
                        End If

                    Next
                Next
            End If

        End Sub


        ''' <summary>
        ''' 親グリッドを取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Description("親グリッドを取得します。※参照のみ")> Public ReadOnly Property OwnerGrid() As FlickGrid
            Get
                Return m_clsOwnerGrid
            End Get
        End Property


        ''' <summary>
        ''' 前景イメージ透過色を設定/取得します。※初期値Nothing時は透過しません。
        ''' </summary>
        <System.ComponentModel.Description("前景イメージ透過色を設定/取得します。※初期値Nothing時は透過しません。")> Public Property ForeImageTranceparentColor() As System.Drawing.Color
            Get
                Return m_clrForeImageTranceparentColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                m_clrForeImageTranceparentColor = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セル垂直境界線色を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("セル垂直境界線色を設定/取得します。")> Public Property BorderRightColor() As System.Drawing.Color
            Get
                ' The color is read from and written to the pen itself, so the same pen instance
                ' stays in use for drawing.
                Return m_penBorderColorVertical.Color
            End Get
            Set(ByVal Value As System.Drawing.Color)
                m_penBorderColorVertical.Color = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セル水平境界線色を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("セル水平境界線色を設定/取得します。")> Public Property BorderUnderColor() As System.Drawing.Color
            Get
                Return m_penBorderColorHorizontal.Color
            End Get
            Set(ByVal Value As System.Drawing.Color)
                m_penBorderColorHorizontal.Color = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 見出し垂直境界線色を設定/取得します。※無指定時はセル垂直境界線色が適用されます。
        ''' </summary>
        <System.ComponentModel.Description("見出し垂直境界線色を設定/取得します。※無指定時はセル垂直境界線色が適用されます。")> Public Property HeadBorderRightColor() As System.Drawing.Color
            Get
                Return m_penBorderColorVerticalHead.Color
            End Get
            Set(ByVal Value As System.Drawing.Color)
                m_penBorderColorVerticalHead.Color = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 見出し水平境界線色を設定/取得します。※無指定時はセル水平境界線色が適用されます。
        ''' </summary>
        <System.ComponentModel.Description("見出し水平境界線色を設定/取得します。※無指定時はセル水平境界線色が適用されます。")> Public Property HeadBorderUnderColor() As System.Drawing.Color
            Get
                Return m_penBorderColorHorizontalHead.Color
            End Get
            Set(ByVal Value As System.Drawing.Color)
                m_penBorderColorHorizontalHead.Color = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セル四隅余白を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("セル四隅余白を設定/取得します。")> Public Property Padding() As System.Windows.Forms.Padding
            Get
                ' Padding is a structure, so a caller must assign a whole Padding value through
                ' this setter for a change to be stored and drawn.
                Return m_padPadding
            End Get
            Set(ByVal Value As System.Windows.Forms.Padding)
                m_padPadding = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セルグラフ四隅余白を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("セルグラフ四隅余白を設定/取得します。")> Public Property GraphPadding() As System.Windows.Forms.Padding
            Get
                Return m_padGraphPadding
            End Get
            Set(ByVal Value As System.Windows.Forms.Padding)
                m_padGraphPadding = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セルコレクション情報を取得します。
        ''' </summary>
        <System.ComponentModel.Description("セルコレクション情報を設定/取得します。")> _
        Public Default ReadOnly Property Cells(ByVal Row As Integer, ByVal Col As Integer) As CellData
            Get

                ' Both indexes are checked against the owner's row and column MaxIndex, so
                ' negative indexes throw.
                If Row < 0 OrElse m_clsOwnerGrid.m_clsRows.MaxIndex < Row Then
                    Throw New System.IndexOutOfRangeException()
                End If
                If Col < 0 OrElse m_clsOwnerGrid.m_clsCols.MaxIndex < Col Then
                    Throw New System.IndexOutOfRangeException()
                End If

                Dim Address As New Address(Row, Col)
                ' A missing cell is created and kept, so reading any in-range cell, even just to
                ' inspect it, adds an entry. The entry stays until a Clean removes it again.
                If Not m_dicCells.ContainsKey(Address) Then
                    Dim clsData As New CellData(m_clsOwnerGrid, Row, Col)
                    m_dicCells.Add(Address, clsData)
                    Return clsData
                Else
                    Return m_dicCells.Item(Address)
                End If

            End Get
        End Property


        ''' <summary>
        ''' セルコレクション情報を設定/取得します。
        ''' </summary>
        Friend Property Cells2(ByVal Row As Integer, ByVal Col As Integer) As CellData
            Get
                ' There is no bounds check and no creation here. Nothing means the cell has no
                ' stored data.
                Dim Address As New Address(Row, Col)
                If Not m_dicCells.ContainsKey(Address) Then
                    Return Nothing
                Else
                    Return m_dicCells.Item(Address)
                End If
            End Get
            Set(ByVal Value As CellData)
                ' Adds or replaces the entry under the given position, then redraws. The record's
                ' own row and column are not changed.
                Dim Address As New Address(Row, Col)
                If Not m_dicCells.ContainsKey(Address) Then
                    m_dicCells.Add(Address, Value)
                Else
                    m_dicCells.Item(Address) = Value
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セルコレクション情報を設定/取得します。
        ''' </summary>
        Friend Property Cells2(ByVal Address As Address) As CellData
            Get
                ' Same lookup as the row and column form, keyed by an Address directly.
                If Not m_dicCells.ContainsKey(Address) Then
                    Return Nothing
                Else
                    Return m_dicCells.Item(Address)
                End If
            End Get
            Set(ByVal Value As CellData)
                If Not m_dicCells.ContainsKey(Address) Then
                    m_dicCells.Add(Address, Value)
                Else
                    m_dicCells.Item(Address) = Value
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' セルコレクション情報を設定/取得します。
        ''' </summary>
        Friend WriteOnly Property Cells3(ByVal Row As Integer, ByVal Col As Integer) As CellData
            Set(ByVal Value As CellData)
                ' Uses Add, so an address that already has an entry throws ArgumentException. No
                ' redraw follows.
                m_dicCells.Add(New Address(Row, Col), Value)
            End Set
        End Property


        ''' <summary>
        ''' 再描画します。
        ''' </summary>
        Private Sub MeRedraw()
            If m_clsOwnerGrid IsNot Nothing Then
                m_clsOwnerGrid.DrawGrid()
            End If
        End Sub


    End Class


    ''' <summary>
    ''' 行データクラス
    ''' </summary>
    Public Class RowData
        Implements IDisposable

        Private m_clsOwnerGrid As FlickGrid
        Private m_clsStyle As Style
        Private m_objTag As Object

        ''' <summary>
        ''' Rows start visible. A new RowData has no style, no tag and height 0.
        ''' </summary>
        Private m_blnVisible As Boolean = True
        Private m_intIndex As Integer
        Private m_intHeight As Integer


        Public Sub New(ByVal OwnerGrid As FlickGrid, ByVal Index As Integer)
            m_clsOwnerGrid = OwnerGrid
            ' The index can be changed after creation only through the Friend Index2 property.
            m_intIndex = Index
        End Sub


        ''' <summary>
        ''' 解放します。
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Drops the style, tag and owner and resets the value fields. With the owner gone,
            ' MeRedraw no longer draws for this row.
            m_clsStyle = Nothing
            m_objTag = Nothing
            m_clsOwnerGrid = Nothing
            m_blnVisible = Nothing
            m_intIndex = Nothing
            m_intHeight = Nothing
            GC.SuppressFinalize(Me)
        End Sub


        ''' <summary>
        ''' 情報を消去します。
        ''' </summary>
        Public Sub Clean()
            ' Only the style and tag are cleared; visibility, height and index are kept.
            m_clsStyle = Nothing
            m_objTag = Nothing
            MeRedraw()
        End Sub


        ''' <summary>
        ''' 描画スタイルを設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("スタイルを設定/取得します。")> Public Property Style() As Style
            Get
                Return m_clsStyle
            End Get
            Set(ByVal Value As Style)
                m_clsStyle = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 描画スタイルが存在しなければ生成した描画スタイルを、存在する場合はその描画スタイルを取得します。
        ''' ※Nothingを返す事はありません。
        ''' </summary>
        <System.ComponentModel.Description("スタイルが存在しなければ生成したスタイルを、存在する場合はそのスタイルを取得します。※Nothingを返す事はありません。")> _
        Public ReadOnly Property StyleNew() As Style
            Get
                ' The style is created on first access and stored, so later Style reads return
                ' that same object.
                If m_clsStyle Is Nothing Then
                    m_clsStyle = New Style(m_clsOwnerGrid, False)
                End If
                Return m_clsStyle
            End Get
        End Property


        ''' <summary>
        ''' タグ情報を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("タグ情報を設定/取得します。")> Public Property Tag() As Object
            Get
                Return m_objTag
            End Get
            Set(ByVal Value As Object)
                ' The tag is only stored and takes no part in drawing, so no redraw follows.
                m_objTag = Value
            End Set
        End Property

        ''' <summary>
        ''' 表示を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("表示を設定/取得します。")> Public Property Visible() As Boolean
            Get
                Return m_blnVisible
            End Get
            Set(ByVal Value As Boolean)
                ' For a row inside the header rows (0 through HeaderBottomRowIndex), visibility
                ' changes the header height, which is recomputed before the redraw. -1 means there
                ' are no header rows.
                m_blnVisible = Value
                If m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex <> -1 AndAlso _
                        m_intIndex <= m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex Then
                    m_clsOwnerGrid.m_clsRows.RefreshHeaderHeight()
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 配列位置を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("配列位置を取得します。※参照のみ")> Public ReadOnly Property Index() As Integer
            Get
                Return m_intIndex
            End Get
        End Property

        ''' <summary>
        ''' 配列位置を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("配列位置を取得します。※参照のみ")> Friend Property Index2() As Integer
            Get
                Return m_intIndex
            End Get
            Set(ByVal value As Integer)
                ' Lets the owning collection keep the index equal to the row's key when rows
                ' shift.
                m_intIndex = value
            End Set
        End Property


        ''' <summary>
        ''' 行高さを設定/取得します。0以下の値を設定した場合は0:無指定となり、InheritsDefault=True時には規定値を返します。
        ''' </summary>
        <System.ComponentModel.Description("行高さを設定/取得します。0以下の値を設定した場合は0:無指定となり、InheritsDefault=True時には規定値を返します。")> Public Property Height() As Integer
            Get
                Return m_intHeight
            End Get
            Set(ByVal Value As Integer)
                ' Values at or below 0 store 0, so -5 becomes 0. The header height is refreshed
                ' only when the row is a header row.
                m_intHeight = Math.Max(Value, 0)
                If m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex <> -1 AndAlso _
                        m_intIndex <= m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex Then
                    m_clsOwnerGrid.m_clsRows.RefreshHeaderHeight()
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 再描画します。
        ''' </summary>
        Private Sub MeRedraw()
            If m_clsOwnerGrid IsNot Nothing Then
                m_clsOwnerGrid.DrawGrid()
            End If
        End Sub


    End Class

    ''' <summary>
    ''' 列データクラス
    ''' </summary>
    Public Class ColData
        Implements IDisposable

        Private m_clsOwnerGrid As FlickGrid
        Private m_clsStyle As Style
        Private m_objTag As Object

        ''' <summary>
        ''' Columns start visible. A new ColData has no style, no tag and width 0, which ColBase
        ''' counts as DefaultWidth.
        ''' </summary>
        Private m_blnVisible As Boolean = True
        Private m_intIndex As Integer
        Private m_intWidth As Integer


        Public Sub New(ByVal OwnerGrid As FlickGrid, ByVal Index As Integer)
            m_clsOwnerGrid = OwnerGrid
            m_intIndex = Index
        End Sub


        ''' <summary>
        ''' 解放します。
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Drops the style, tag and owner and resets the value fields. With the owner gone,
            ' MeRedraw no longer draws for this column.
            m_clsStyle = Nothing
            m_objTag = Nothing
            m_clsOwnerGrid = Nothing
            m_blnVisible = Nothing
            m_intIndex = Nothing
            m_intWidth = Nothing
            GC.SuppressFinalize(Me)
        End Sub


        ''' <summary>
        ''' 情報を消去します。
        ''' </summary>
        Public Sub Clean()
            ' Only the style and tag are cleared; visibility, width and index are kept.
            m_clsStyle = Nothing
            m_objTag = Nothing
            MeRedraw()
        End Sub


        ''' <summary>
        ''' 描画スタイルを設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("スタイルを設定/取得します。")> Public Property Style() As Style
            Get
                Return m_clsStyle
            End Get
            Set(ByVal Value As Style)
                m_clsStyle = Value
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 描画スタイルが存在しなければ生成した描画スタイルを、存在する場合はその描画スタイルを取得します。
        ''' ※Nothingを返す事はありません。
        ''' </summary>
        <System.ComponentModel.Description("スタイルが存在しなければ生成したスタイルを、存在する場合はそのスタイルを取得します。※Nothingを返す事はありません。")> _
        Public ReadOnly Property StyleNew() As Style
            Get
                ' Created once on first access and reused afterwards, as in RowData.StyleNew.
                If m_clsStyle Is Nothing Then
                    m_clsStyle = New Style(m_clsOwnerGrid, False)
                End If
                Return m_clsStyle
            End Get
        End Property


        ''' <summary>
        ''' タグ情報を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("タグ情報を設定/取得します。")> Public Property Tag() As Object
            Get
                Return m_objTag
            End Get
            Set(ByVal Value As Object)
                m_objTag = Value
            End Set
        End Property


        ''' <summary>
        ''' 表示を設定/取得します。
        ''' </summary>
        <System.ComponentModel.Description("表示を設定/取得します。")> Public Property Visible() As Boolean
            Get
                Return m_blnVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Showing or hiding a column within 0 through HeaderRightColIndex changes
                ' HeaderWidth, so ColBase recomputes it. -1 means there are no header columns.
                m_blnVisible = Value
                If m_clsOwnerGrid.m_clsCols.HeaderRightColIndex <> -1 AndAlso _
                        m_intIndex <= m_clsOwnerGrid.m_clsCols.HeaderRightColIndex Then
                    m_clsOwnerGrid.m_clsCols.RefreshHeaderWidth()
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 配列位置を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("配列位置を取得します。※参照のみ")> Public ReadOnly Property Index() As Integer
            Get
                Return m_intIndex
            End Get
        End Property

        ''' <summary>
        ''' 配列位置を取得します。※参照のみ
        ''' </summary>
        <System.ComponentModel.Description("配列位置を取得します。※参照のみ")> Friend Property Index2() As Integer
            Get
                Return m_intIndex
            End Get
            Set(ByVal value As Integer)
                ' ColBase.Insert2 raises this value when it moves the entry to a higher key, so
                ' Index stays equal to the dictionary key.
                m_intIndex = value
            End Set
        End Property


        ''' <summary>
        ''' 列幅を設定/取得します。0以下の値を設定した場合は0:無指定となり、InheritsDefault=True時には規定値を返します。
        ''' </summary>
        <System.ComponentModel.Description("列幅を設定/取得します。0以下の値を設定した場合は0:無指定となり、InheritsDefault=True時には規定値を返します。")> Public Property Width() As Integer
            Get
                Return m_intWidth
            End Get
            Set(ByVal Value As Integer)
                ' Negative widths store 0, and LeastIndex and RefreshHeaderWidth then use
                ' DefaultWidth for the column. With HeaderRightColIndex 1 and DefaultWidth 50,
                ' changing column 0 from 0 to 80 raises HeaderWidth by 30.
                m_intWidth = Math.Max(Value, 0)
                If m_clsOwnerGrid.m_clsCols.HeaderRightColIndex <> -1 AndAlso _
                        m_intIndex <= m_clsOwnerGrid.m_clsCols.HeaderRightColIndex Then
                    m_clsOwnerGrid.m_clsCols.RefreshHeaderWidth()
                End If
                MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' 再描画します。
        ''' </summary>
        Private Sub MeRedraw()
            If m_clsOwnerGrid IsNot Nothing Then
                m_clsOwnerGrid.DrawGrid()
            End If
        End Sub


    End Class

    ''' <summary>
    ''' セルデータクラス
    ''' </summary>
    Partial Public Class CellData
        Implements IDisposable

        Private m_clsOwnerGrid As FlickGrid ''親グリッド。 
        Private m_clsStyle As Style         '' セル設定描画スタイル
        Private m_objTag As Object         '' セル設定タグ情報
        ''' <summary>
        ''' Cells start with m_blnVisible False, unlike RowData and ColData, which start True.
        ''' </summary>
        Private m_blnVisible As Boolean    '' セル設定表示情報
        ''' <summary>
        ''' The cell's own position. CellBase.Insert and Remove keep it equal to the map key through
        ''' Row2 and Col2.
        ''' </summary>
        Private m_intRow As Integer
        Private m_intCol As Integer


        Private m_objDataValue As Object          '' セルデータコレクション
        Private m_objDataItem As Object           ''' データベース読込アイテム

        Private m_imgForeImage As Image           '' 描画前景イメージ
        Private m_blnForeImageCopy As Boolean     '' 前景イメージが透過色用にセルが作った複製か
        Private m_imgBackImage As Image           '' 描画背景イメージ
        Private m_adrMergeSize As Address                 '' 保持セル情報

        ''' <summary>
        ''' Only the owner and position are stored; data value, item, images, tag and style all
        ''' start empty.
        ''' </summary>
        Public Sub New(ByVal OwnerGrid As FlickGrid, ByVal Row As Integer, ByVal Col As Integer)
            m_clsOwnerGrid = OwnerGrid
            m_intRow = Row
            m_intCol = Col
        End Sub


        ''' <summary>
        ''' 解放します。
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_clsStyle = Nothing
            m_objTag = Nothing
            m_objDataValue = Nothing
            m_objDataItem = Nothing
            ' Only a fore image copy the cell made itself is its own and is disposed with it.
            ' Images the caller gave stay usable to the caller and to other cells.
            If m_blnForeImageCopy Then
                m_imgForeImage.Dispose()
            End If
            m_blnForeImageCopy = False
            m_imgForeImage = Nothing
            m_imgBackImage = Nothing
            m_clsOwnerGrid = Nothing
            ' Row and column are reset to 0, so a disposed record no longer reports its former
            ' position.
            m_intRow = Nothing
            m_intCol = Nothing
            m_blnVisible = Nothing
            m_adrMergeSize = Nothing
            GC.SuppressFinalize(Me)
        End Sub


    End Class


#End Region
End Class
