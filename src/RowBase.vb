' Holds the row side of the grid: a sparse, key-sorted map from row index to per-row settings, the
' highest row index, the top scroll position, and the header rows with their pixel height. Public
' Clean, Remove and Insert raise a cancellable event where relevant, suspend the owner's layout,
' run a Friend worker and redraw. The grid calls the workers and MostIndex2 directly for batched
' or internal changes. Rows creates entries on demand, and Clean3 drops them once their settings
' are back to defaults. Remove2 and Insert2 move entries to new keys, and the cell store, the
' selection and the header height follow.
Imports System.ComponentModel

Partial Public Class FlickGrid

    ''' <summary>
    ''' ExpandableObjectConverter lets a property grid show this object's public properties as an
    ''' expandable node.
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class RowBase
        Implements System.IDisposable

#Region "メンバー変数宣言"

        '親となるFlickGridオブジェクト
        Private m_clsOwnerGrid As FlickGrid
        '上行値
        Private m_intMostIndex As Integer = 0
        '行規定値（高）
        Private m_intDefaultHeight As Integer = 20
        '行の最大配列数
        Private m_intMaxIndex As Integer = 0
        'ヘッダとする行配列数
        Private m_intHeaderBottomRowIndex As Integer = -1
        'ヘッダ部の高さ（全行スクロール時に使用）
        Private m_intHeaderHeight As Integer = 0
        '各行へのアクセスオブジェクト
        Private m_dicRows As Generic.SortedDictionary(Of Integer, RowData) = New Generic.SortedDictionary(Of Integer, RowData)
        '自動追加数
        Private m_intAutoAddCount As Integer = 0
        '自動追加最大数
        Private m_intAutoAddMaxIndex As Integer = 0

#End Region

#Region "コンストラクタ、デストラクタ"

        ''' <summary>
        ''' The owner supplies layout suspension, events, the column count, the scroll offset and
        ''' the cell store used below.
        ''' </summary>
        Public Sub New(ByVal OwnerGrid As FlickGrid)

            m_clsOwnerGrid = OwnerGrid

        End Sub

        ''' <summary>
        ''' Drops the owner and the row map. The integer fields read 0 afterwards, because Nothing
        ''' assigned to an Integer stores its default.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            'オブジェクト解放時の処理
            m_clsOwnerGrid = Nothing
            m_intMostIndex = Nothing
            m_intDefaultHeight = Nothing
            m_intMaxIndex = Nothing
            m_intHeaderBottomRowIndex = Nothing
            m_intHeaderHeight = Nothing
            m_dicRows.Clear()
            m_dicRows = Nothing

            ' Tells the runtime to skip finalization for this object.
            GC.SuppressFinalize(Me)

        End Sub

#End Region

#Region "  Public  "

        ''' <summary>
        ''' Full reset of one row: all nine flags, with Row as both bounds of the range.
        ''' </summary>
        Public Sub Clean(ByVal Row As Integer)

            '指定された行を初期化します。
            '（セルデータ、セルの装飾データ、セルのイメージ、セルタグ、行の装飾データ、行高さの初期化を行います）

            Clean(True, True, True, True, True, True, True, True, True, Row, Row)

        End Sub
        ''' <summary>
        ''' Full reset of rows Row1 to Row2 inclusive.
        ''' </summary>
        Public Sub Clean(ByVal Row1 As Integer, ByVal Row2 As Integer)

            '指定された行を初期化します。
            '（セルデータ、セルの装飾データ、セルのイメージ、セルタグ、行の装飾データ、行高さの初期化を行います）

            Clean(True, True, True, True, True, True, True, True, True, Row1, Row2)

        End Sub
        ''' <summary>
        ''' Single-row form of the flagged range overload below.
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, ByVal ForeImage As Boolean, ByVal BackImage As Boolean, ByVal Tag As Boolean, ByVal Merge As Boolean, ByVal StyleCell As Boolean, ByVal StyleRow As Boolean, ByVal Visible As Boolean, ByVal Height As Boolean, ByVal Row As Integer)

            '指定された行を初期化します。

            Clean(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, StyleRow, Visible, Height, Row, Row)

        End Sub
        ''' <summary>
        ''' Layout stays suspended while Clean2 resets the cells and the row entries, and it is
        ''' resumed before the one redraw at the end.
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, _
                         ByVal ForeImage As Boolean, _
                         ByVal BackImage As Boolean, _
                         ByVal Tag As Boolean, _
                         ByVal Merge As Boolean, _
                         ByVal StyleCell As Boolean, _
                         ByVal StyleRow As Boolean, _
                         ByVal Visible As Boolean, _
                         ByVal Height As Boolean, _
                         ByVal Row1 As Integer, _
                         ByVal Row2 As Integer)

            '指定された行を初期化します。

            'まず描画停止
            m_clsOwnerGrid.suspendLayout2()

            Clean2(DataValue, _
                   ForeImage, _
                   BackImage, _
                   Tag, _
                   Merge, _
                   StyleCell, _
                   StyleRow, _
                   Visible, _
                   Height, _
                   Row1, _
                   Row2)

            '再描画
            m_clsOwnerGrid.ResumeLayout2(False)
            Me.MeRedraw()

        End Sub
        ''' <summary>
        ''' Cells are cleared for rows Row1 to Row2 across every column from 0 to the column
        ''' MaxIndex. Tag applies to both the cells and the row entries. StyleRow, Visible and
        ''' Height apply only to the row entries.
        ''' </summary>
        Friend Sub Clean2(ByVal DataValue As Boolean, _
                          ByVal ForeImage As Boolean, _
                          ByVal BackImage As Boolean, _
                          ByVal Tag As Boolean, _
                          ByVal Merge As Boolean, _
                          ByVal StyleCell As Boolean, _
                          ByVal StyleRow As Boolean, _
                          ByVal Visible As Boolean, _
                          ByVal Height As Boolean, _
                          ByVal Row1 As Integer, _
                          ByVal Row2 As Integer)

            'セルデータのクリア
            m_clsOwnerGrid.m_clsCells.Clean2(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, Row1, 0, Row2, m_clsOwnerGrid.m_clsCols.MaxIndex)
            '行データのクリア
            Clean3(Tag, StyleRow, Visible, Height, Row1, Row2)

        End Sub
        ''' <summary>
        ''' Only rows that already have an entry are touched, and nothing is redrawn here. An empty
        ''' range, where Row1 is greater than Row2, does nothing.
        ''' </summary>
        Friend Sub Clean3(ByVal Tag As Boolean, ByVal StyleRow As Boolean, ByVal Visible As Boolean, ByVal Height As Boolean, ByVal Row1 As Integer, ByVal Row2 As Integer)

            '行データのクリア
            Dim objCurRowData As RowData
            For i As Integer = Row1 To Row2
                If m_dicRows.ContainsKey(i) Then
                    objCurRowData = m_dicRows(i)
                    If StyleRow Then objCurRowData.Style = Nothing
                    If Tag Then objCurRowData.Tag = Nothing
                    ' The defaults are no style, no tag, visible and Height 0. RefreshHeaderHeight
                    ' treats Height 0 as DefaultHeight, and LeastIndex does the same for any
                    ' Height below 1.
                    If Visible Then objCurRowData.Visible = True
                    If Height Then objCurRowData.Height = 0
                    '各設定値がデフォルト、かつタグがNothingの場合は項目を削除
                    If objCurRowData.Style Is Nothing AndAlso _
                       objCurRowData.Tag Is Nothing AndAlso _
                       objCurRowData.Visible = True AndAlso _
                       objCurRowData.Height = 0 Then
                        ' An entry left at defaults is removed and disposed to keep the map
                        ' sparse. A later Rows call for that index creates a new default entry.
                        m_dicRows.Remove(i)
                        objCurRowData.Dispose()
                        objCurRowData = Nothing
                    End If
                End If
            Next

        End Sub

        Public Sub Remove(ByVal Row As Integer)

            ' Valid rows are 0 to MaxIndex. The range check runs before the event is raised.
            If Row > m_intMaxIndex OrElse Row < 0 Then
                Throw New ArgumentOutOfRangeException()
            End If

            '行削除中イベントの発生
            Dim objEventArgs As FlickGridEventArgs = _
                New FlickGridEventArgs(Row, -1, Nothing, Nothing, FlickGridEventArgs.enmEventType.Remove_Row)
            ' Handlers receive a Remove_Row notice with column -1. Setting Cancel returns before
            ' layout is suspended.
            m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, objEventArgs)
            If objEventArgs.Cancel Then Exit Sub

            'まず描画停止
            m_clsOwnerGrid.suspendLayout2()

            ' Shifting, cell removal, the MaxIndex change, the selection update and the header
            ' height update all run while layout is suspended.
            Remove2(Row)

            '再描画
            m_clsOwnerGrid.ResumeLayout2(False)
            Me.MeRedraw()

        End Sub
        ''' <summary>
        ''' Entries are walked in ascending order from Row to MaxIndex. The removed row's entry is
        ''' disposed, and each later entry moves one key lower, to the key vacated on the previous
        ''' step. Example: entries at 3, 5 and 6 with Row 3 leave entries at 4 and 5.
        ''' </summary>
        Friend Sub Remove2(ByVal Row As Integer)

            Dim objCurRowData As RowData
            'Rowデータを削減する
            For i As Integer = Row To m_intMaxIndex
                If m_dicRows.ContainsKey(i) Then
                    objCurRowData = m_dicRows(i)
                    m_dicRows.Remove(i)
                    If i = Row Then
                        objCurRowData.Dispose()
                        objCurRowData = Nothing
                    Else
                        ' Index2 is lowered before it is used as the new key, so an entry's index
                        ' and its key stay equal.
                        objCurRowData.Index2 -= 1
                        m_dicRows.Add(objCurRowData.Index2, objCurRowData)
                    End If
                End If
            Next

            'セル情報イメージの開放
            m_clsOwnerGrid.m_clsCells.Remove(Row, -1)

            ' The count drops only after the cell store has shifted. Removing the only row at
            ' MaxIndex 0 leaves -1.
            m_intMaxIndex -= 1

            '選択セルが削除されたセルの行より後の場合はデクリメント
            m_clsOwnerGrid.SelectedCellRefresh(Row, -1, -1)

            'ヘッダ部の高さを再計算
            RefreshHeaderHeight()

        End Sub

        Public Sub Insert(ByVal Row As Integer)

            ' Row may be -1 up to MaxIndex. A value of -1 appends a row at the end without moving
            ' anything; any other value opens a gap at that index.
            If Row < -1 OrElse Row > m_intMaxIndex Then
                Throw New ArgumentOutOfRangeException()
            End If

            '行追加中イベントの発生
            Dim objEventArgs As FlickGridEventArgs = _
                New FlickGridEventArgs(Row, -1, Nothing, Nothing, FlickGridEventArgs.enmEventType.Insert_Row)
            ' An Insert_Row notice goes out first. Setting Cancel leaves the grid unchanged.
            m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, objEventArgs)
            If objEventArgs.Cancel Then Exit Sub

            'まず描画停止
            m_clsOwnerGrid.suspendLayout2()

            '内部処理呼び出し
            Insert2(Row)

            '再描画
            m_clsOwnerGrid.ResumeLayout2(False)
            Me.MeRedraw()

        End Sub
        ''' <summary>
        ''' For Row 0 to MaxIndex, the entries from Row upward move one key higher. The walk goes
        ''' down from MaxIndex so each target key is already free. Example: MaxIndex 5 and Row 2
        ''' move keys 5 to 6, 4 to 5, 3 to 4 and 2 to 3, leaving 2 without an entry, which makes it
        ''' a default row.
        ''' </summary>
        Friend Sub Insert2(ByVal Row As Integer)

            If Row <> -1 Then
                'Rowデータを移動する
                Dim objCurRowData As RowData
                For i As Integer = m_intMaxIndex To Row Step -1
                    If m_dicRows.ContainsKey(i) Then
                        objCurRowData = m_dicRows(i)
                        m_dicRows.Remove(i)
                        objCurRowData.Index2 += 1
                        m_dicRows.Add(objCurRowData.Index2, objCurRowData)
                    End If
                Next
            End If

            ' The cell store opens the matching gap only when existing rows moved. Appending needs
            ' no shift.
            If Row <> -1 Then
                'セル情報イメージの再構成
                m_clsOwnerGrid.m_clsCells.Insert(Row, -1)
            End If

            ' MaxIndex grows by one in both cases, so a grid at MaxIndex -1 gets row 0.
            m_intMaxIndex += 1

            '選択セルが追加されたセルの行より後の場合はインクリメント
            m_clsOwnerGrid.SelectedCellRefresh(Row, -1, 1)

            'ヘッダ部の高さを再計算
            RefreshHeaderHeight()

        End Sub

#End Region

#Region "  Property  "

        ''' <summary>
        ''' Hidden from the browser and from designer serialization, so the owner is never written
        ''' into form code.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Description("親グリッドを取得します。※参照のみ")> _
        Public ReadOnly Property OwnerGrid() As FlickGrid
            Get
                Return m_clsOwnerGrid
            End Get
        End Property

        ''' <summary>
        ''' Index of the top row drawn below the header rows. The public setter also zeroes the
        ''' owner's m_intAdjustY, the starting offset that LeastIndex adds to, and then redraws.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(0), _
         Description("現在の上行位置を設定/取得します。")> _
        Public Property MostIndex() As Integer
            Get
                Return m_intMostIndex
            End Get
            Set(ByVal value As Integer)
                If m_clsOwnerGrid IsNot Nothing Then
                    'スキップする行位置をクリア
                    m_clsOwnerGrid.m_intAdjustY = 0
                End If
                m_intMostIndex = value
                Me.MeRedraw()
            End Set
        End Property
        ''' <summary>
        ''' Friend variant that leaves m_intAdjustY as it is.
        ''' </summary>
        Friend Property MostIndex2() As Integer
            Get
                Return m_intMostIndex
            End Get
            Set(ByVal value As Integer)
                m_intMostIndex = value
                Me.MeRedraw()
            End Set
        End Property


        ''' <summary>
        ''' Height used for rows that have no entry or have Height 0. Changing it recomputes the
        ''' header height, which depends on it, before redrawing.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(20), _
         Description("行サイズ規定値を設定/取得します。")> _
        Public Property DefaultHeight() As Integer
            Get
                Return m_intDefaultHeight
            End Get
            Set(ByVal value As Integer)
                m_intDefaultHeight = value
                '再描画
                Me.RefreshHeaderHeight()
                Me.MeRedraw()
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(0), _
         Description("行配列数を設定/取得します。")> _
        Public Property MaxIndex() As Integer
            Get
                Return m_intMaxIndex
            End Get
            Set(ByVal value As Integer)
                ' MaxIndex is the highest valid row index, so -1 means no rows. Lower values are
                ' rejected, and an unchanged value returns without raising the event.
                If value < -1 Then Throw New ApplicationException("-1以上の値を指定する必要があります。")
                If m_intMaxIndex = value Then Exit Property

                '行最大配列数変更中イベントの発生
                Dim objEventArgs As FlickGridEventArgs = _
                    New FlickGridEventArgs(-1, -1, m_intMaxIndex, value, FlickGridEventArgs.enmEventType.Change_Row_MaxIndex)
                ' The event carries the old and new values and can be cancelled before anything
                ' changes.
                m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, objEventArgs)
                If objEventArgs.Cancel Then Exit Property

                '行配列数減少分のクリア
                If m_clsOwnerGrid IsNot Nothing AndAlso value < m_intMaxIndex Then
                    ' When shrinking, the rows past the new MaxIndex are fully cleaned first,
                    ' cells included. For example, going from 10 to 7 cleans rows 8 to 10. Clean
                    ' does its own layout suspension and redraw.
                    Call Clean(value + 1, m_intMaxIndex)
                End If

                m_intMaxIndex = value

                '行数増減による選択セルの補正
                m_clsOwnerGrid.SelectedCellRefresh(0, -1, 0)

                '再描画
                Me.MeRedraw()

            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(-1), _
         Description("下方向へのヘッダ行配列数を設定/取得します。")> _
        Public Property HeaderBottomRowIndex() As Integer
            Get
                Return m_intHeaderBottomRowIndex
            End Get
            Set(ByVal value As Integer)
                'ヘッダ部の高さを計算し、規定最上行位置を補正する。
                m_intMostIndex -= (m_intHeaderBottomRowIndex + 1)
                ' MostIndex is shifted by the change in header row count, so it keeps the same
                ' offset past the header. Example: MostIndex 1 with header index 0, set to 2,
                ' becomes 1 - 1 + 3 = 3.
                m_intMostIndex += (value + 1)
                m_intHeaderBottomRowIndex = value
                ' Header height is recomputed for the new header rows before the owner's
                ' InitMostIndex runs.
                RefreshHeaderHeight()

                If m_clsOwnerGrid IsNot Nothing Then
                    m_clsOwnerGrid.InitMostIndex()
                End If
                Me.MeRedraw()
            End Set
        End Property

        ''' <summary>
        ''' Stored only; nothing in this class reads it.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(0), _
         Description("自動追加数を設定/取得します。1以上の値を設定すると、見た目の行の末端を越えたGUI操作を行った場合に自動で行を追加/挿入します。")> _
        Public Property AutoAddCount() As Integer
            Get
                Return m_intAutoAddCount
            End Get
            Set(ByVal value As Integer)
                m_intAutoAddCount = value
            End Set
        End Property

        ''' <summary>
        ''' Also only stored in this class.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         DefaultValue(0), _
         Description("自動追加最大配列数を設定/取得します。1以上の値を設定すると自動追加が行われたタイミングで指定数を超えた行を自動破棄します。")> _
        Public Property AutoAddMaxIndex() As Integer
            Get
                Return m_intAutoAddMaxIndex
            End Get
            Set(ByVal value As Integer)
                m_intAutoAddMaxIndex = value
            End Set
        End Property

        <Description("現在のグリッドの見た目の最下セルの行位置を取得します。※参照のみ")> _
        Public ReadOnly Property LeastIndex(Optional ByVal blnFullDrawOnly As Boolean = False) As Integer
            '-------------------------------------------------------------------------------
            '現在のグリッドの見た目の最下セルの行位置を取得します。
            '-------------------------------------------------------------------------------
            Get

                ' The available height is the client height minus the header height, minus the
                ' horizontal scroll bar's height less one when the bar is visible, minus 2 for any
                ' border.
                Dim intHeight As Integer = (m_clsOwnerGrid.ClientRectangle.Height - m_intHeaderHeight)
                If m_clsOwnerGrid.HScrollBar1.Visible Then
                    intHeight -= (m_clsOwnerGrid.HScrollBar1.Height - 1)
                End If
                If m_clsOwnerGrid.BorderStyle <> Windows.Forms.BorderStyle.None Then intHeight -= 2

                Dim intRow As Integer
                Dim intFullDrawLeastIndex As Integer
                ' Accumulation starts at the owner's m_intAdjustY rather than at 0.
                Dim intCurY As Integer = m_clsOwnerGrid.m_intAdjustY

                intFullDrawLeastIndex = m_intMostIndex
                For intRow = m_intMostIndex To m_intMaxIndex
                    Dim objRowData As RowData = Nothing
                    If m_dicRows.ContainsKey(intRow) Then
                        objRowData = m_dicRows(intRow)
                    End If
                    ' Hidden rows add nothing. Rows without an entry, or with Height below 1, add
                    ' DefaultHeight.
                    If objRowData Is Nothing OrElse objRowData.Visible Then
                        If objRowData Is Nothing OrElse objRowData.Height < 1 Then
                            intCurY += m_intDefaultHeight
                        Else
                            intCurY += objRowData.Height
                        End If

                        ' The loop stops at the first row whose bottom reaches the available
                        ' height, and that row may be cut off. intFullDrawLeastIndex tracks the
                        ' last row that ended above the limit, and it starts at MostIndex.
                        If intCurY >= intHeight Then
                            Exit For
                        Else
                            intFullDrawLeastIndex = intRow
                        End If
                    End If
                Next
                ' With blnFullDrawOnly, a cut-off last row is replaced by the last complete one; a
                ' row ending exactly at the limit counts as complete. Example: rows of 20 from
                ' MostIndex 1, offset 0, 190 px available: rows 1 to 9 end at 180, row 10 reaches
                ' 200, so the result is 10, or 9 with the flag.
                If blnFullDrawOnly = True AndAlso intCurY > intHeight Then
                    intRow = intFullDrawLeastIndex
                End If

                ' When every remaining row fits, the For loop ends with intRow at MaxIndex + 1, so
                ' it is pulled back to MaxIndex.
                If intRow > m_intMaxIndex Then intRow = m_intMaxIndex

                Return intRow

            End Get
        End Property

        ''' <summary>
        ''' Pixel height of the header rows, as last computed by RefreshHeaderHeight.
        ''' </summary>
        <Description("ヘッダ領域の高さを取得します。※参照のみ")> _
        Public ReadOnly Property HeaderHeight() As Integer
            Get
                Return m_intHeaderHeight
            End Get
        End Property

#End Region

#Region "  Rows  "

        Public ReadOnly Property Rows(ByVal Index As Integer) As RowData
            '-------------------------------------------------------------------------------
            '指定された行の書式オブジェクトを返す。
            '-------------------------------------------------------------------------------
            Get
                ' Valid indexes are 0 to MaxIndex. Anything outside that range throws
                ' IndexOutOfRangeException.
                If Index < 0 OrElse m_intMaxIndex < Index Then
                    Throw New IndexOutOfRangeException()
                End If

                ' Reading a row that has no entry creates and stores a default one. So merely
                ' reading Rows(i) adds a map entry, which Clean3 later removes once it is back at
                ' defaults.
                If Not m_dicRows.ContainsKey(Index) Then
                    Dim objRow As RowData = New RowData(m_clsOwnerGrid, Index)
                    '変更子より現在の行位置を設定
                    m_dicRows.Add(Index, objRow)
                    Return objRow
                Else
                    Return m_dicRows.Item(Index)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Friend access that returns Nothing for rows without an entry instead of creating one, so
        ''' internal readers such as RefreshHeaderHeight leave the map unchanged.
        ''' </summary>
        Friend Property Rows2(ByVal Index As Integer) As RowData
            Get
                If Not m_dicRows.ContainsKey(Index) Then
                    Return Nothing
                Else
                    Return m_dicRows.Item(Index)
                End If
            End Get
            Set(ByVal value As RowData)
                If Not m_dicRows.ContainsKey(value.Index) Then
                    m_dicRows.Add(Index, value)
                Else
                    m_dicRows.Item(value.Index) = value
                End If
                ' Storing an entry through this property redraws immediately.
                MeRedraw()
            End Set
        End Property

#End Region

#Region "  Private  "

        Private Sub MeRedraw()

            ' Redraws only while an owner is attached, so calls after Dispose do nothing.
            If Me.m_clsOwnerGrid IsNot Nothing Then
                Me.m_clsOwnerGrid.DrawGrid()
            End If

        End Sub

        ''' <summary>
        ''' Sums rows 0 to HeaderBottomRowIndex. Missing entries and Height 0 count as
        ''' DefaultHeight, and hidden rows count nothing. Example: header index 1, row 0 without an
        ''' entry and row 1 at 30 px, with DefaultHeight 20, gives 50. At -1 the loop is skipped and
        ''' the height is 0.
        ''' </summary>
        Friend Sub RefreshHeaderHeight()

            'ヘッダ部高さを計算する
            m_intHeaderHeight = 0
            Dim objCurRowData As RowData
            For intRow As Integer = 0 To m_intHeaderBottomRowIndex
                objCurRowData = Me.Rows2(intRow)
                If objCurRowData Is Nothing Then
                    m_intHeaderHeight += m_intDefaultHeight
                Else
                    If objCurRowData.Visible Then
                        If objCurRowData.Height = 0 Then
                            m_intHeaderHeight += m_intDefaultHeight
                        Else
                            m_intHeaderHeight += objCurRowData.Height
                        End If
                    End If
                End If
            Next

        End Sub

#End Region

    End Class

End Class
