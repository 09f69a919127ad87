' Manages the column side of the grid: a sparse, key-sorted map from column index to per-column
' settings, plus the highest column index and header bookkeeping. Public Clean and Remove suspend
' the owner's layout, hand off to a Friend worker, then resume layout and redraw. The owner grid
' calls the workers directly when it batches several changes. Clean2 clears the cells of a column
' range before Clean3 resets the column entries. Remove2 moves later entries one key to the left,
' then has the cell store shift and the selection follow.
Imports System.ComponentModel

Partial Public Class FlickGrid

    <System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Partial Public Class ColBase
        Implements System.IDisposable

#Region "  メンバー変数宣言  "

        '親となるFlickGridオブジェクト
        Private m_clsOwnerGrid As FlickGrid
        '左列値
        Private m_intMostIndex As Integer = 0
        '列規定値（幅）
        Private m_intDefaultWidth As Integer = 50
        '列の最大配列数
        Private m_intMaxIndex As Integer = 0
        'ヘッダとする列配列数
        Private m_intHeaderRightColIndex As Integer = -1
        'ヘッダ部の幅（全列スクロール時に使用）
        Private m_intHeaderWidth As Integer = 0
        '各列へのアクセスオブジェクト
        Private m_dicCols As Generic.SortedDictionary(Of Integer, ColData) = New Generic.SortedDictionary(Of Integer, ColData)
        '自動追加数
        Private m_intAutoAddCount As Integer = 0
        '自動追加最大数
        Private m_intAutoAddMaxIndex As Integer = 0

#End Region

#Region "  コンストラクタ、デストラクタ  "

        ''' <summary>
        ''' Keeps the owning grid, which supplies layout suspension, events, the row count and the
        ''' cell store used by the methods below.
        ''' </summary>
        Public Sub New(ByVal OwnerGrid As FlickGrid)

            '-------------------------------------------------------------------------------
            'コンストラクタ
            '-------------------------------------------------------------------------------

            m_clsOwnerGrid = OwnerGrid

        End Sub
        ''' <summary>
        ''' Drops the owner reference and empties the column map. The integer fields read 0
        ''' afterwards, because assigning Nothing to an Integer stores its default.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            '-------------------------------------------------------------------------------
            'デストラクタ
            '-------------------------------------------------------------------------------

            'オブジェクト解放時の処理
            m_clsOwnerGrid = Nothing
            m_intMostIndex = Nothing
            m_intDefaultWidth = Nothing
            m_intMaxIndex = Nothing
            m_intHeaderRightColIndex = Nothing
            m_intHeaderWidth = Nothing
            m_dicCols.Clear()
            m_dicCols = Nothing

            ' Tells the runtime to skip finalization for this object once it has been disposed
            ' explicitly.
            GC.SuppressFinalize(Me)

        End Sub

#End Region

#Region "  Public  "

        ''' <summary>
        ''' Resets everything about one column, its cells included, by passing all nine flags with
        ''' Col as both bounds of the range.
        ''' </summary>
        Public Sub Clean(ByVal Col As Integer)

            '-------------------------------------------------------------------------------
            '指定された列を初期化します。
            '（セルデータ、セルの装飾データ、セルのイメージ、セルタグ、列の装飾データ、列幅の初期化を行います）
            '-------------------------------------------------------------------------------

            Clean(True, True, True, True, True, True, True, True, True, Col, Col)

        End Sub
        ''' <summary>
        ''' Full reset of columns Col1 to Col2 inclusive, with every flag set.
        ''' </summary>
        Public Sub Clean(ByVal Col1 As Integer, ByVal Col2 As Integer)

            '-------------------------------------------------------------------------------
            '指定された列を初期化します。
            '（セルデータ、セルの装飾データ、セルのイメージ、セルタグ、列の装飾データ、列幅の初期化を行います）
            '-------------------------------------------------------------------------------

            Clean(True, True, True, True, True, True, True, True, True, Col1, Col2)

        End Sub
        ''' <summary>
        ''' Same as the range form with Col1 = Col2 = Col. Each flag chooses one kind of data to
        ''' reset.
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, _
                         ByVal ForeImage As Boolean, _
                         ByVal BackImage As Boolean, _
                         ByVal Tag As Boolean, _
                         ByVal Merge As Boolean, _
                         ByVal StyleCell As Boolean, _
                         ByVal StyleCol As Boolean, _
                         ByVal Visible As Boolean, _
                         ByVal Width As Boolean, _
                         ByVal Col As Integer)

            '-------------------------------------------------------------------------------
            '指定された列を初期化します。
            '-------------------------------------------------------------------------------

            Clean(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, StyleCol, Visible, Width, Col, Col)

        End Sub
        ''' <summary>
        ''' Public entry point. Layout stays suspended while Clean2 resets the cells and the column
        ''' entries, and it is resumed before the single redraw at the end.
        ''' </summary>
        Public Sub Clean(ByVal DataValue As Boolean, _
                         ByVal ForeImage As Boolean, _
                         ByVal BackImage As Boolean, _
                         ByVal Tag As Boolean, _
                         ByVal Merge As Boolean, _
                         ByVal StyleCell As Boolean, _
                         ByVal StyleCol As Boolean, _
                         ByVal Visible As Boolean, _
                         ByVal Width As Boolean, _
                         ByVal Col1 As Integer, _
                         ByVal Col2 As Integer)

            '-------------------------------------------------------------------------------
            '指定された列を初期化します。
            '-------------------------------------------------------------------------------

            'まず描画停止
            m_clsOwnerGrid.suspendLayout2()

            Clean2(DataValue, _
                   ForeImage, _
                   BackImage, _
                   Tag, _
                   Merge, _
                   StyleCell, _
                   StyleCol, _
                   Visible, _
                   Width, _
                   Col1, _
                   Col2)

            '再描画
            m_clsOwnerGrid.ResumeLayout2(False)
            Me.MeRedraw()

        End Sub
        ''' <summary>
        ''' DataValue, the images, Merge and StyleCell affect only cells. StyleCol, Visible and
        ''' Width affect only the column entries, and Tag applies to both. The cell reset covers
        ''' every row from 0 to the row MaxIndex within columns Col1 to Col2.
        ''' </summary>
        Friend Sub Clean2(ByVal DataValue As Boolean, _
                          ByVal ForeImage As Boolean, _
                          ByVal BackImage As Boolean, _
                          ByVal Tag As Boolean, _
                          ByVal Merge As Boolean, _
                          ByVal StyleCell As Boolean, _
                          ByVal StyleCol As Boolean, _
                          ByVal Visible As Boolean, _
                          ByVal Width As Boolean, _
                          ByVal Col1 As Integer, _
                          ByVal Col2 As Integer)

            '-------------------------------------------------------------------------------
            '引数で指定された列を初期化します。
            '-------------------------------------------------------------------------------

            'セルデータのクリア
            m_clsOwnerGrid.m_clsCells.Clean2(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, 0, Col1, m_clsOwnerGrid.m_clsRows.MaxIndex, Col2)
            '列データのクリア
            Clean3(Tag, StyleCol, Visible, Width, Col1, Col2)

        End Sub
        ''' <summary>
        ''' Only columns that already have an entry are touched, and nothing is redrawn here. A
        ''' range with no entries, or with Col1 greater than Col2, does nothing.
        ''' </summary>
        Friend Sub Clean3(ByVal Tag As Boolean, ByVal StyleCol As Boolean, ByVal Visible As Boolean, ByVal Width As Boolean, ByVal Col1 As Integer, ByVal Col2 As Integer)

            '列データのクリア
            Dim objCurColData As ColData
            For i As Integer = Col1 To Col2
                If m_dicCols.ContainsKey(i) Then
                    objCurColData = m_dicCols(i)
                    If StyleCol Then objCurColData.Style = Nothing
                    If Tag Then objCurColData.Tag = Nothing
                    ' The reset targets are the defaults checked below: no style, no tag, visible,
                    ' and Width 0.
                    If Visible Then objCurColData.Visible = True
                    If Width Then objCurColData.Width = 0
                    '各設定値がデフォルト、かつタグがNothingの場合は項目を削除
                    If objCurColData.Style Is Nothing AndAlso _
                       objCurColData.Tag Is Nothing AndAlso _
                       objCurColData.Visible = True AndAlso _
                       objCurColData.Width = 0 Then
                        ' An entry left holding only defaults is removed and disposed, which keeps
                        ' the map sparse. For example, a column whose only setting was Width 80
                        ' loses its entry after a Clean with Width = True.
                        m_dicCols.Remove(i)
                        objCurColData.Dispose()
                        objCurColData = Nothing
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Col must be 0 to MaxIndex. The range check runs before the event is raised.
        ''' </summary>
        Public Sub Remove(ByVal Col As Integer)

            '-------------------------------------------------------------------------------
            '指定列以降の列を左へずらす。
            '
            'Col - 削除する列位置
            '-------------------------------------------------------------------------------

            If Col > m_intMaxIndex OrElse Col < 0 Then
                Throw New ArgumentOutOfRangeException()
            End If

            '列削除中イベントの発生
            Dim objEventArgs As FlickGridEventArgs = _
                New FlickGridEventArgs(-1, Col, Nothing, Nothing, FlickGridEventArgs.enmEventType.Remove_Col)
            ' Handlers of the owner's RowColMaxIndexChange event receive a Remove_Col notice with
            ' row -1. They can set Cancel to leave the grid untouched.
            m_clsOwnerGrid.Event_RowColMaxIndexChange(m_clsOwnerGrid, objEventArgs)
            ' A cancelled removal returns before layout is suspended, so there is nothing to
            ' resume.
            If objEventArgs.Cancel Then Exit Sub

            'まず描画停止
            m_clsOwnerGrid.suspendLayout2()

            ' Shifting, cell removal, the MaxIndex change and the header width update all happen
            ' while layout is suspended.
            Remove2(Col)

            '再描画
            m_clsOwnerGrid.ResumeLayout2(False)
            Me.MeRedraw()

        End Sub
        ''' <summary>
        ''' Entries are visited in ascending order. The removed column's entry is disposed, and each
        ''' later entry is taken out and re-added one key lower. That key is always free because it
        ''' was vacated on the previous step. Example: entries at 2, 4 and 5 with Col 2 end up at 3
        ''' and 4.
        ''' </summary>
        Friend Sub Remove2(ByVal Col As Integer)

            '-------------------------------------------------------------------------------
            '指定列以降の列を左へずらす。
            '
            'Col - 削除する列位置
            '-------------------------------------------------------------------------------

            Dim objCurColData As ColData
            'Colデータを削減する
            For i As Integer = Col To m_intMaxIndex
                If m_dicCols.ContainsKey(i) Then
                    objCurColData = m_dicCols(i)
                    m_dicCols.Remove(i)
                    If i = Col Then
                        objCurColData.Dispose()
                        objCurColData = Nothing
                    Else
                        ' Index2 is lowered first and then used as the new key, so an entry's own
                        ' index and its key stay equal.
                        objCurColData.Index2 -= 1
                        m_dicCols.Add(objCurColData.Index2, objCurColData)
                    End If
                End If
            Next

            'セル情報イメージの開放
            m_clsOwnerGrid.m_clsCells.Remove(-1, Col)

            ' The count drops only after the cell store has shifted. Removing the only column at
            ' MaxIndex 0 leaves -1.
            m_intMaxIndex -= 1

            '選択セルが削除されたセルの列より後の場合はデクリメント
            m_clsOwnerGrid.SelectedCellRefresh(-1, Col, -1)

            'ヘッダ部の幅を再計算
            RefreshHeaderWidth()

        End Sub

#End Region

    End Class

End Class
