' Handles clearing of cell merges, scrolling a chosen cell into view, searching cells by value,
' resetting the scroll origin, and keyboard navigation. A key press enters the PreviewKeyDown
' handler, which works out a start position, an end index and a step sign, then passes them to
' SelectCell. If the selection changed it raises SelectCellChange, puts the old state back on
' cancel, and otherwise calls SelectShowCell and DrawGrid. SelectShowCell and the Page Up/Down
' paths share the top-row index MostIndex2 and the partial-row offset m_intAdjustY, and use
' m_intAdjustX for columns, so a change to one must stay consistent with the others. The work
' variables wR, wC and wCell are not declared in these methods, so they keep their values between
' calls.
Option Strict On
Option Explicit On
Imports FlickGrid.FlickGrid.FlickGridEventArgs.enmEventType

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "変数"

#Region "Event"

    '選択セルの変更

    'プレビューキー押下

#End Region

#Region "変数（private）"

#Region "選択方法関連"

    '選択モード

    '現在選択されているセットの情報

    'アクティブセル

#End Region

#Region "データセット関連（外部公開なし）"

    '行関連のデータ一式

    '列関連のデータ一式

    'セル関連のデータ一式

#End Region

#Region "その他"

    'スクロールの調整で生じた余白のピクセル

#End Region

#End Region

#Region "ワーク変数"

#End Region

#Region "セル結合"

    ''' <summary>
    ''' Clears the merge data of every merge that touches the inclusive rectangle from (TopRow,
    ''' LeftCol) to (TopRow + DiffRow, LeftCol + DiffCol), including any part of those merges
    ''' outside the rectangle. DiffRow and DiffCol of 0 check a single cell.
    ''' </summary>
    Friend Sub DelMergeFromDiff2(
                                    ByVal TopRow As Integer _
                                    , ByVal LeftCol As Integer _
                                    , ByVal DiffRow As Integer _
                                    , ByVal DiffCol As Integer _
                                )

        Dim cR As Integer
        Dim cC As Integer
        Dim pR As Integer
        Dim pC As Integer
        Dim adr As Address

        For cC = LeftCol To LeftCol + DiffCol
            For cR = TopRow To TopRow + DiffRow

                ' Positions with no cell object, and cells outside any merge, are skipped.
                If (Not m_clsCells.Cells2(cR, cC) Is Nothing) AndAlso _
                   (Not m_clsCells.Cells2(cR, cC).MergeSize Is Nothing) Then

                    ' pR and pC end up at the top-left cell of the merge that the current cell
                    ' belongs to, and adr ends up holding that merge's extent.
                    pR = cR
                    pC = cC
                    adr = m_clsCells.Cells2(cR, cC).MergeSize

                    ' A negative offset sum marks a covered cell whose MergeSize points back to
                    ' the merge's top-left cell, and that cell holds the extent. Example: a block
                    ' at (2,3) with extent (1,1) covers rows 2–3 and columns 3–4. Visiting (3,4)
                    ' with offset (-1,-1) gives a sum of -2, so pR becomes 2, pC becomes 3, and
                    ' the extent (1,1) is reread from there.
                    If adr.Col + adr.Row < 0 Then
                        pR = cR + adr.Row
                        pC = cC + adr.Col

                        adr = m_clsCells.Cells2(pR, pC).MergeSize
                    End If

                    ' Only the reread extent can be Nothing here, and in that case nothing is
                    ' cleared for this cell.
                    If Not adr Is Nothing Then

                        ' Clears the whole block, top-left cell included, so later cells of the
                        ' same block fail the check above in the outer loops. An extent of (1,1)
                        ' sets four cells to Nothing.
                        For wR = pR To pR + adr.Row
                            For wC = pC To pC + adr.Col

                                m_clsCells.Cells2(wR, wC).MergeSize = Nothing

                            Next
                        Next

                    End If

                End If

            Next
        Next


    End Sub


#End Region

#End Region

#Region "メソッド"

#Region "Public"

    '指定された行・列の座標でアクティブセルを設定し、その行が見えるように画面をスクロールする
    Public Sub SelectShowCell(ByVal Row As Integer, ByVal Col As Integer)
        Dim DispRows As Integer
        Dim RowHeight As Integer
        Dim RowData As RowData
        Dim DispCols As Integer
        Dim ColWidth As Integer
        Dim ColData As ColData

        ' Rows up to HeaderBottomRowIndex are frozen header rows, so only rows below them can
        ' change the vertical scroll position. Columns are handled the same way further down.
        If Row > m_clsRows.HeaderBottomRowIndex Then

            '指定された行は表示フリーズエリアでない場合の処理

            If Row <= m_clsRows.MostIndex Then

                '表示領域内の場合
                m_clsRows.MostIndex = Row

            Else

                '描画エリアの基本サイズを算出
                DispRows = ClientRectangle.Height - m_clsRows.HeaderHeight
                ' DispRows is the pixel height left for scrolled rows: the client height minus the
                ' header height, minus the scroll bar height less one pixel when the horizontal
                ' bar shows.
                If HScrollBar1.Visible Then DispRows = DispRows - (HScrollBar1.Height - 1)

                RowHeight = 0

                '行の描画位置・サイズ計算開始
                '   開始位置は、描画開始の行からとする
                wR = Row
                ' Walks upward from the target row and sums the heights of visible rows. It stops
                ' when the rows from the current top to the target already fit, or when the sum
                ' fills the area and the row reached becomes the new top. Example: DispRows 100,
                ' rows 30 high, MostIndex 0, target row 5. Rows 5, 4 and 3 sum to 30, 60 and 90,
                ' then row 2 makes 120, so MostIndex2 becomes 2 and m_intAdjustY becomes -20.
                Do

                    RowData = m_clsRows.Rows2(wR)

                    ' Hidden rows add nothing. A row with no RowData object counts as visible, and
                    ' it adds DefaultHeight, as does a height below 1.
                    If RowData Is Nothing OrElse RowData.Visible Then
                        If RowData Is Nothing OrElse RowData.Height < 1 Then
                            RowHeight = RowHeight + m_clsRows.DefaultHeight
                        Else
                            RowHeight = RowHeight + RowData.Height
                        End If
                    End If

                    ' If the walk reaches or passes the current top row while the sum plus the
                    ' existing offset still fits, the target row is already shown, and the scroll
                    ' position is left alone.
                    If wR <= m_clsRows.MostIndex AndAlso RowHeight + m_intAdjustY <= DispRows Then
                        '表示領域内になった
                        Exit Do
                    End If

                    ' m_intAdjustY is zero or negative here: it is the number of pixels by which
                    ' the new top row is cut off, so that the target row ends at the bottom of the
                    ' area.
                    If RowHeight >= DispRows Then

                        '描画セルがセルエリアの高さを超えた

                        '最上表示行の調整
                        m_clsRows.MostIndex2 = wR

                        '最上行の調整で生じた余白調整
                        m_intAdjustY = DispRows - RowHeight

                        Exit Do

                    End If

                    wR = wR - 1
                Loop
            End If

        End If

        ' Same procedure on widths. DispCols subtracts the header width and the vertical scroll
        ' bar, and the column that fills the area becomes MostIndex2, with the remainder in
        ' m_intAdjustX.
        If Col > m_clsCols.HeaderRightColIndex Then

            '指定された列は表示フリーズエリアでない場合の処理

            If Col <= m_clsCols.MostIndex Then

                '表示領域内の場合
                m_clsCols.MostIndex = Col

            Else

                '描画エリアの基本幅を算出
                DispCols = ClientRectangle.Width - m_clsCols.HeaderWidth
                If VScrollBar1.Visible Then DispCols = DispCols - (VScrollBar1.Width - 1)

                ColWidth = 0

                '列の描画位置・幅計算開始
                wC = Col
                Do

                    ColData = m_clsCols.Cols2(wC)

                    If ColData Is Nothing OrElse ColData.Visible Then
                        If ColData Is Nothing OrElse ColData.Width < 1 Then
                            ColWidth = ColWidth + m_clsCols.DefaultWidth
                        Else
                            ColWidth = ColWidth + ColData.Width
                        End If
                    End If

                    If wC <= m_clsCols.MostIndex AndAlso ColWidth + m_intAdjustX <= DispCols Then
                        '表示領域内になった
                        Exit Do
                    End If

                    ' Example: DispCols 150, all columns at a default width of 50, MostIndex 0,
                    ' target column 4. Columns 4, 3 and 2 sum to 50, 100 and 150, which reaches
                    ' DispCols, so MostIndex2 becomes 2 and m_intAdjustX becomes 0.
                    If ColWidth >= DispCols Then

                        '描画セルがセルエリアの幅を超えた

                        '最左表示列の調整
                        m_clsCols.MostIndex2 = wC

                        '最左表示列の調整で生じた余白調整
                        m_intAdjustX = DispCols - ColWidth

                        Exit Do

                    End If

                    wC = wC - 1
                Loop
            End If

        End If



    End Sub

#Region "Find"

    ''' <summary>
    ''' Finds the first row at or below StartRowIndex where every listed column meets its own test.
    ''' Values(i) is compared with column ColIndexs(i), using DataText when DataTextModes(i) is
    ''' True, and a mismatch is required when UnMatchModes(i) is True. Returns -1 as soon as any one
    ''' column has no qualifying row left. An empty ColIndexs returns StartRowIndex unchanged.
    ''' </summary>
    Public Function FindRow(ByVal ColIndexs As Integer() _
                            , ByVal Values As Object() _
                            , Optional ByVal StartRowIndex As Integer = -1 _
                            , Optional ByVal DataTextModes As Boolean() = Nothing _
                            , Optional ByVal UnMatchModes As Boolean() = Nothing _
                            ) As Integer
        '機能: 指定された列より下に向って指定された値を持つセルがあれば、その行のインデックスを返す
        '戻り: 行の Index
        '       指定された値を持つ行が存在しなかった場合、-1

        '検索列と値の数が一致しているか確認
        If ColIndexs.Length <> Values.Length Then
            ' The arrays are matched by position, so their lengths must agree. The two optional
            ' arrays may be Nothing, which means False for every column.
            Throw New ApplicationException("検索列配列と値配列の配列数が不一致です。")
        End If

        If Not DataTextModes Is Nothing Then
            '全ての配列の配列数が同じであるか
            If DataTextModes.Length <> ColIndexs.Length Then
                Throw New ApplicationException("DataTextModesとその他の配列の配列数が不一致です。")
            End If
        End If

        If Not UnMatchModes Is Nothing Then
            '全ての配列の配列数が同じであるか
            If UnMatchModes.Length <> ColIndexs.Length Then
                Throw New ApplicationException("DataTextModesとその他の配列の配列数が不一致です。")
            End If
        End If

        ' NStartRowIndex carries the candidate row between passes. It starts at -1 by default,
        ' which the single-column search turns into the first row below the headers.
        Dim NStartRowIndex As Integer = StartRowIndex

        Dim NColIndex As Integer
        Dim NFoundRowIndex As Integer
        Dim Value As Object
        Dim DataTextMode As Boolean
        Dim UnMatchMode As Boolean
        Dim Idx As Integer

        For Idx = 0 To ColIndexs.Length - 1

            NColIndex = ColIndexs(Idx)
            Value = Values(Idx)
            DataTextMode = False
            UnMatchMode = False

            If Not DataTextModes Is Nothing Then DataTextMode = DataTextModes(Idx)
            If Not UnMatchModes Is Nothing Then UnMatchMode = UnMatchModes(Idx)

            ' Each column's search starts at the row the previous column's search returned. A
            ' later column that matches further down starts the search again from that row, so
            ' only a row where every column matches is returned.
            NFoundRowIndex = FindRow(NColIndex, Value, NStartRowIndex, DataTextMode, UnMatchMode)

            'NOTE:この部分にEnumを入れたらだめ
            If NFoundRowIndex = -1 Then
                'ここが失敗なら、処理終了
                Return -1
            End If
            ' The first column sets the candidate, so the check starts at Idx 1. Example with
            ' columns A and B: A first matches at row 3, and B searched from row 3 finds row 7.
            ' Idx is then set to -1, Next makes it 0, and A is searched again from row 7. If A and
            ' B both match at row 7, row 7 is returned.
            If Idx > 0 AndAlso NFoundRowIndex <> NStartRowIndex Then Idx = -1
            NStartRowIndex = NFoundRowIndex

        Next

        Return NStartRowIndex

    End Function

    ''' <summary>
    ''' Scans one column from the start row down to MaxIndex and returns the first row whose cell
    ''' passes the test. Values are compared with Object.Equals, so type matters: a boxed Integer 1
    ''' does not equal a Long 1 or the string "1". A negative start row selects the first row below
    ''' the headers, and only indexes above MaxIndex throw here.
    ''' </summary>
    Public Function FindRow(ByVal ColIndex As Integer _
                            , ByVal Value As Object _
                            , Optional ByVal StartRowIndex As Integer = -1 _
                            , Optional ByVal DataTextMode As Boolean = False _
                            , Optional ByVal UnMatchMode As Boolean = False _
                            ) As Integer
        '機能: 指定された列より下に向って指定された値を持つセルがあれば、その行のインデックスを返す
        '戻り: 行の Index
        '       指定された値を持つ行が存在しなかった場合、-1

        '列インデックスの範囲指定チェック
        If (ColIndex > m_clsCols.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        '開始行インデックスの範囲チェック
        If (StartRowIndex > m_clsRows.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        If StartRowIndex < 0 Then
            '検索を開始する行インデックス (見出し行以外の最上位行)
            wR = m_clsRows.HeaderBottomRowIndex + 1
        Else
            wR = StartRowIndex
        End If

        '指定列の全行をスキャン
        For wR = wR To m_clsRows.MaxIndex
            ' A position with no cell object counts as holding Nothing. It matches only a Nothing
            ' Value, and in UnMatchMode it counts as a mismatch for any other Value.
            wCell = m_clsCells.Cells2(wR, ColIndex)

            ' UnMatchMode reverses the test and returns the first row whose cell differs from
            ' Value. For example, with Value Nothing it returns the first row whose DataValue is
            ' not Nothing.
            If Not UnMatchMode Then
                '指定値と合致するかチェック

                'セルが空でないなら
                If wCell Is Nothing Then
                    If Value Is Nothing Then Return wR
                Else
                    If DataTextMode = False Then
                        ' Object.Equals treats two Nothing values as equal, so a Nothing Value
                        ' also matches an existing cell whose DataValue is Nothing.
                        If Object.Equals(Value, wCell.DataValue) Then
                            'DataValue比較
                            Return wR
                        End If
                    Else
                        If Object.Equals(Value, wCell.DataText) Then
                            'DataText比較
                            Return wR
                        End If
                    End If
                End If
            Else
                '指定値と合致しないかチェック

                'セルが空でないなら
                If wCell Is Nothing Then
                    If Value IsNot Nothing Then Return wR
                Else
                    If DataTextMode = False Then
                        If Not Object.Equals(Value, wCell.DataValue) Then
                            'DataValue比較
                            Return wR
                        End If
                    Else
                        If Not Object.Equals(Value, wCell.DataText) Then
                            'DataText比較
                            Return wR
                        End If
                    End If
                End If
            End If
        Next

        '発見できないまま指定行範囲の末尾に来たら、その旨を返す
        Return -1

    End Function

    ''' <summary>
    ''' Same as the five-argument search with every default: start at the first row below the
    ''' headers and compare DataValue for equality.
    ''' </summary>
    Public Function FindRow(ByVal ColIndex As Integer _
                            , ByVal Value As Object) As Integer
        Return FindRow(ColIndex, Value, -1, False, False)
    End Function


    ''' <summary>
    ''' Works like the multi-key FindRow, but across columns: each row in RowIndexs is tested
    ''' against its value, moving right from StartColIndex. Returns the first column where all rows
    ''' pass, or -1 when any row runs out of columns.
    ''' </summary>
    Public Function FindCol(ByVal RowIndexs As Integer() _
                            , ByVal Values As Object() _
                            , Optional ByVal StartColIndex As Integer = -1 _
                            , Optional ByVal DataTextModes As Boolean() = Nothing _
                            , Optional ByVal UnMatchModes As Boolean() = Nothing _
                            ) As Integer
        '機能: 指定された行より右に向って指定された値を持つセルがあれば、その列のインデックスを返す
        '戻り: 列の Index
        '       指定された値を持つ列が存在しなかった場合、-1

        '検索行と値の数が一致しているか確認
        If RowIndexs.Length <> Values.Length Then
            Throw New ApplicationException("検索行配列と値配列の配列数が不一致です。")
        End If

        If Not DataTextModes Is Nothing Then
            '全ての配列の配列数が同じであるか
            If DataTextModes.Length <> RowIndexs.Length Then
                Throw New ApplicationException("DataTextModesとその他の配列の配列数が不一致です。")
            End If
        End If

        If Not UnMatchModes Is Nothing Then
            '全ての配列の配列数が同じであるか
            If UnMatchModes.Length <> RowIndexs.Length Then
                Throw New ApplicationException("DataTextModesとその他の配列の配列数が不一致です。")
            End If
        End If

        Dim NStartColIndex As Integer = StartColIndex

        Dim NRowIndex As Integer
        Dim NFoundColIndex As Integer
        Dim Value As Object
        Dim DataTextMode As Boolean
        Dim UnMatchMode As Boolean
        Dim Idx As Integer

        For Idx = 0 To RowIndexs.Length - 1

            NRowIndex = RowIndexs(Idx)
            Value = Values(Idx)
            DataTextMode = False
            UnMatchMode = False

            If Not DataTextModes Is Nothing Then DataTextMode = DataTextModes(Idx)
            If Not UnMatchModes Is Nothing Then UnMatchMode = UnMatchModes(Idx)

            ' A later row that matches further right starts the search again from that column.
            NFoundColIndex = FindCol(NRowIndex, Value, NStartColIndex, DataTextMode, UnMatchMode)

            'NOTE:この部分にEnumを入れたらだめ
            If NFoundColIndex = -1 Then
                'ここが失敗なら、処理終了
                Return -1
            End If
            ' Setting Idx to -1 restarts the key list at the new column once Next adds one. Each
            ' search begins at the current candidate, so the candidate never moves left. The loop
            ' ends when all rows pass at one column or one search returns -1.
            If Idx > 0 AndAlso NFoundColIndex <> NStartColIndex Then Idx = -1
            NStartColIndex = NFoundColIndex

        Next

        Return NStartColIndex

    End Function

    ''' <summary>
    ''' Scans one row rightward from the start column to MaxIndex; a negative start column means the
    ''' first column after the headers. It uses the same Nothing handling and Object.Equals rules as
    ''' FindRow, and returns the column index or -1.
    ''' </summary>
    Public Function FindCol(ByVal RowIndex As Integer _
                            , ByVal Value As Object _
                            , Optional ByVal StartColIndex As Integer = -1 _
                            , Optional ByVal DataTextMode As Boolean = False _
                            , Optional ByVal UnMatchMode As Boolean = False _
                            ) As Integer
        '機能: 指定された行より右に向って指定された値を持つセルがあれば、その列のインデックスを返す
        '戻り: 列の Index
        '       指定された値を持つ列が存在しなかった場合、-1

        '行インデックスの範囲指定チェック
        If (RowIndex > m_clsRows.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        '開始列インデックスの範囲チェック
        If (StartColIndex > m_clsCols.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        If StartColIndex < 0 Then
            '検索を開始する列インデックス (見出し列以外の最左列)
            wC = m_clsCols.HeaderRightColIndex + 1
        Else
            wC = StartColIndex
        End If


        '指定行の全列をスキャン
        For wC = wC To m_clsCols.MaxIndex
            wCell = m_clsCells.Cells2(RowIndex, wC)

            If Not UnMatchMode Then
                '指定値と合致するかチェック

                'セルが空でないなら
                If wCell Is Nothing Then
                    If Value Is Nothing Then Return wC
                Else
                    If Not DataTextMode Then
                        If Object.Equals(Value, wCell.DataValue) Then
                            'DataValue比較
                            Return wC
                        End If
                    Else
                        If Object.Equals(Value, wCell.DataText) Then
                            'DataText比較
                            Return wC
                        End If
                    End If
                End If
            Else
                '指定値と合致しないかチェック

                'セルが空でないなら
                If wCell Is Nothing Then
                    If Value IsNot Nothing Then Return wC
                Else
                    If Not DataTextMode Then
                        If Not Object.Equals(Value, wCell.DataValue) Then
                            'DataValue比較
                            Return wC
                        End If
                    Else
                        If Not Object.Equals(Value, wCell.DataText) Then
                            'DataText比較
                            Return wC
                        End If
                    End If
                End If
            End If
        Next

        '発見できないまま指定列範囲の末尾に来たら、その旨を返す
        Return -1

    End Function

    Public Function FindCol(ByVal RowIndex As Integer _
                            , ByVal Value As Object) As Integer
        ' Default search from the first column after the headers, comparing DataValue for
        ' equality.
        Return FindCol(RowIndex, Value, -1, False, False)
    End Function

    ''' <summary>
    ''' Searches row by row, left to right within each row, beginning at (StartRowIndex,
    ''' StartColIndex), and returns the first cell that passes the same test as FindRow. The
    ''' returned Point holds the row in X and the column in Y, and is (-1, -1) when nothing
    ''' qualifies.
    ''' </summary>
    Public Function FindRowCol(ByVal Value As Object _
                               , Optional ByVal StartRowIndex As Integer = -1 _
                               , Optional ByVal StartColIndex As Integer = -1 _
                               , Optional ByVal DataTextMode As Boolean = False _
                               , Optional ByVal UnMatchMode As Boolean = False _
                               ) As Point

        '開始行インデックスの範囲チェック
        If (StartRowIndex > m_clsRows.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        '開始列インデックスの範囲チェック
        If (StartColIndex > m_clsCols.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If


        If StartRowIndex < 0 Then
            '検索を開始する行インデックス (見出し行以外の最上位行)
            wR = m_clsRows.HeaderBottomRowIndex + 1
        Else
            wR = StartRowIndex
        End If

        If StartColIndex < 0 Then
            '検索を開始する列インデックス (見出し列以外の最左列)
            wC = m_clsCols.HeaderRightColIndex + 1
        Else
            wC = StartColIndex
        End If


        '全行・全列をスキャン
        For wR = wR To m_clsRows.MaxIndex

            ' The start column applies only to the first row scanned, because the reset after this
            ' loop makes every later row begin at the first column after the headers. Example: a
            ' start of (5, 3) checks (5,3) through (5,MaxIndex), then continues from row 6 at the
            ' first data column.
            For wC = wC To m_clsCols.MaxIndex

                wCell = m_clsCells.Cells2(wR, wC)

                If Not UnMatchMode Then
                    '指定値と合致するかチェック

                    'セルが空でないなら
                    If wCell Is Nothing Then
                        If Value Is Nothing Then Return New Point(wR, wC)
                    Else
                        If DataTextMode = False Then
                            If Object.Equals(Value, wCell.DataValue) Then
                                'DataValue比較
                                Return New Point(wR, wC)
                            End If
                        Else
                            If Object.Equals(Value, wCell.DataText) Then
                                'DataText比較
                                Return New Point(wR, wC)
                            End If
                        End If
                    End If
                Else
                    '指定値と合致しないかチェック

                    'セルが空でないなら
                    If wCell Is Nothing Then
                        If Value IsNot Nothing Then Return New Point(wR, wC)
                    Else
                        If DataTextMode = False Then
                            If Not Object.Equals(Value, wCell.DataValue) Then
                                'DataValue比較
                                Return New Point(wR, wC)
                            End If
                        Else
                            If Not Object.Equals(Value, wCell.DataText) Then
                                'DataText比較
                                Return New Point(wR, wC)
                            End If
                        End If
                    End If
                End If
            Next

            '次の行は見出し列以外の最左列から検索する
            wC = m_clsCols.HeaderRightColIndex + 1
        Next

        '発見できないまま指定範囲の末尾に来たら、その旨を返す
        Return New Point(-1, -1)

    End Function

    Public Function FindRowCol(ByVal Value As Object) As Point
        ' Row-major search of the whole data area for cells whose DataValue equals Value.
        Return FindRowCol(Value, -1, -1, False, False)
    End Function

    ''' <summary>
    ''' Scans like FindRowCol but column by column: each column is read top to bottom from
    ''' (StartRowIndex, StartColIndex), then the next column starts at the first row below the
    ''' headers. The Point again holds the row in X and the column in Y.
    ''' </summary>
    Public Function FindColRow(ByVal Value As Object _
                               , Optional ByVal StartRowIndex As Integer = -1 _
                               , Optional ByVal StartColIndex As Integer = -1 _
                               , Optional ByVal DataTextMode As Boolean = False _
                               , Optional ByVal UnMatchMode As Boolean = False _
                               ) As Point

        '開始行インデックスの範囲チェック
        If (StartRowIndex > m_clsRows.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        '開始列インデックスの範囲チェック
        If (StartColIndex > m_clsCols.MaxIndex) Then
            Throw New ArgumentOutOfRangeException
        End If

        If StartRowIndex < 0 Then
            '検索を開始する行インデックス (見出し行以外の最上位行)
            wR = m_clsRows.HeaderBottomRowIndex + 1
        Else
            wR = StartRowIndex
        End If

        If StartColIndex < 0 Then
            '検索を開始する列インデックス (見出し列以外の最左列)
            wC = m_clsCols.HeaderRightColIndex + 1
        Else
            wC = StartColIndex
        End If


        '全列・全行をスキャン
        For wC = wC To m_clsCols.MaxIndex

            ' Only the first column starts at the given row. The two scan orders can return
            ' different hits: with matches at (2,5) and (4,1), FindRowCol gives (2,5) and
            ' FindColRow gives (4,1).
            For wR = wR To m_clsRows.MaxIndex

                wCell = m_clsCells.Cells2(wR, wC)

                If Not UnMatchMode Then
                    '指定値と合致するかチェック

                    'セルが空でないなら
                    If wCell Is Nothing Then
                        If Value Is Nothing Then Return New Point(wR, wC)
                    Else
                        If DataTextMode = False Then
                            If Object.Equals(Value, wCell.DataValue) Then
                                'DataValue比較
                                Return New Point(wR, wC)
                            End If
                        Else
                            If Object.Equals(Value, wCell.DataText) Then
                                'DataText比較
                                Return New Point(wR, wC)
                            End If
                        End If
                    End If
                Else
                    '指定値と合致しないかチェック

                    'セルが空でないなら
                    If wCell Is Nothing Then
                        If Value IsNot Nothing Then Return New Point(wR, wC)
                    Else
                        If DataTextMode = False Then
                            If Not Object.Equals(Value, wCell.DataValue) Then
                                'DataValue比較
                                Return New Point(wR, wC)
                            End If
                        Else
                            If Not Object.Equals(Value, wCell.DataText) Then
                                'DataText比較
                                Return New Point(wR, wC)
                            End If
                        End If
                    End If
                End If
            Next

            '次の列は見出し行以外の最上位行から検索する
            wR = m_clsRows.HeaderBottomRowIndex + 1
        Next

        '発見できないまま指定範囲の末尾に来たら、その旨を返す
        Return New Point(-1, -1)

    End Function

    Public Function FindColRow(ByVal Value As Object) As Point
        Return FindColRow(Value, -1, -1, False, False)
    End Function

#End Region

#End Region

#Region "Private"

    '初期化
    Private Sub InitMostIndex()
        ' Moves the scroll origin and the selection to the start of the data area. It finds the
        ' first visible row and column after the headers, makes them the top and left displayed
        ' indexes, and places the active cell and a single selected address there.
        suspendLayout2()

        '見えている最上位の行インデックスを算出
        For wR = m_clsRows.HeaderBottomRowIndex + 1 To m_clsRows.MaxIndex
            wRow = m_clsRows.Rows2(wR)

            ' A row with no RowData object counts as visible. If every row after the headers is
            ' hidden, the finished For loop leaves wR at MaxIndex + 1, and that value then becomes
            ' the top row and the active row.
            If wRow Is Nothing Then Exit For
            If wRow.Visible Then Exit For
        Next

        '見えている最左位の列インデックスを算出
        For wC = m_clsCols.HeaderRightColIndex + 1 To m_clsCols.MaxIndex
            wCol = m_clsCols.Cols2(wC)

            ' Same rule for columns: if all are hidden, wC ends at MaxIndex + 1.
            If wCol Is Nothing Then Exit For
            If wCol.Visible Then Exit For
        Next


        '見えている最上位の行インデックス、最左位の列インデックスを設定
        m_clsRows.MostIndex = wR
        m_clsCols.MostIndex = wC


        ' The selected set is rebuilt with one address whose shape follows the selection mode. Row
        ' modes put -1 in the column, and column modes put -1 in the row.
        m_clsSelectedCells.Cells.Clear()

        'アクティブセル情報設定
        Select Case m_enmSelectedMode
            Case enmSelectedMode.SingleRow, _
                 enmSelectedMode.RangeRow, _
                 enmSelectedMode.MultiRow

                m_clsSelectedCells.Cells.Add(New Address(wR, -1))

            Case enmSelectedMode.SingleCol, _
                 enmSelectedMode.RangeCol, _
                 enmSelectedMode.MultiCol

                m_clsSelectedCells.Cells.Add(New Address(-1, wC))

            Case Else
                m_clsSelectedCells.Cells.Add(New Address(wR, wC))
        End Select

        m_adrActiveCell.Row = wR
        m_adrActiveCell.Col = wC

        ResumeLayout2(False)


    End Sub


    ''' <summary>
    ''' Returns the pixel width to use for a column index. Within 0..MaxIndex it is the column's
    ''' width, or DefaultWidth for a missing column or a width of 0. An index below 0 gets the
    ''' control width minus column 0's width minus 3, and an index above MaxIndex gets the control
    ''' width minus the last column's width minus 3. Example: control 200 wide, DefaultWidth 60,
    ''' column 0 with no width: index -1 gives 200 - 60 - 3 = 137.
    ''' </summary>
    Private Function GetColWidth(ByVal Index As Integer) As Integer
        Dim Width As Integer

        ' With no columns (MaxIndex -1) neither of the first two branches applies, so every index
        ' goes to the plain lookup.
        If m_clsCols.MaxIndex <> -1 AndAlso 0 > Index Then
            If m_clsCols.Cols2(0) Is Nothing OrElse m_clsCols.Cols2(0).Width = 0 Then
                Width = Me.Width - m_clsCols.DefaultWidth - 3
            Else
                Width = Me.Width - m_clsCols.Cols2(0).Width - 3
            End If

        ElseIf m_clsCols.MaxIndex <> -1 AndAlso m_clsCols.MaxIndex < Index Then
            If m_clsCols.Cols2(m_clsCols.MaxIndex) Is Nothing OrElse _
               m_clsCols.Cols2(m_clsCols.MaxIndex).Width = 0 Then

                Width = Me.Width - m_clsCols.DefaultWidth - 3
            Else

                Width = Me.Width - m_clsCols.Cols2(m_clsCols.MaxIndex).Width - 3
            End If
        Else
            If m_clsCols.Cols2(Index) Is Nothing OrElse m_clsCols.Cols2(Index).Width = 0 Then
                Width = m_clsCols.DefaultWidth
            Else
                Width = m_clsCols.Cols2(Index).Width
            End If
        End If

        ' A negative result, such as a 50-pixel control with a 60-pixel last column (50 - 60 - 3 =
        ' -13), is replaced by DefaultWidth.
        If Width < 0 Then Width = m_clsCols.DefaultWidth

        Return Width

    End Function

    ''' <summary>
    ''' Height version of GetColWidth, with the same three branches based on row 0, the last row and
    ''' the row itself. Example: control 120 high, last row 150 high, index above MaxIndex: 120 -
    ''' 150 - 3 = -33, which the check below replaces with DefaultHeight.
    ''' </summary>
    Private Function GetRowHeight(ByVal Index As Integer) As Integer
        Dim Height As Integer

        If m_clsRows.MaxIndex <> -1 AndAlso 0 > Index Then

            If m_clsRows.Rows2(0) Is Nothing OrElse m_clsRows.Rows2(0).Height = 0 Then
                Height = Me.Height - m_clsRows.DefaultHeight - 3
            Else
                Height = Me.Height - m_clsRows.Rows2(0).Height - 3
            End If

        ElseIf m_clsRows.MaxIndex <> -1 AndAlso m_clsRows.MaxIndex < Index Then
            If m_clsRows.Rows2(m_clsRows.MaxIndex) Is Nothing OrElse _
               m_clsRows.Rows2(m_clsRows.MaxIndex).Height = 0 Then
                Height = Me.Height - m_clsRows.DefaultHeight - 3
            Else
                Height = Me.Height - m_clsRows.Rows2(m_clsRows.MaxIndex).Height - 3
            End If
        Else
            If m_clsRows.Rows2(Index) Is Nothing OrElse m_clsRows.Rows2(Index).Height = 0 Then
                Height = m_clsRows.DefaultHeight
            Else
                Height = m_clsRows.Rows2(Index).Height
            End If
        End If

        If Height < 0 Then Height = m_clsRows.DefaultHeight

        Return Height

    End Function

    ''' <summary>
    ''' プレビューキー押下イベント
    ''' </summary>
    Private Sub AGrid_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        'キー操作によるカーソル移動
        Dim Shift As Boolean
        Dim Ctrl As Boolean
        Dim IsInputKey As Boolean
        Dim EndLFlg As Boolean
        Dim nC As Integer
        Dim nR As Integer
        Dim nCEd As Integer
        Dim nREd As Integer

        'Ｘ方向、Ｙ方向移動幅(サインで表す)
        Dim MoveSgnY As Integer
        ' MoveSgnY and MoveSgnX stay 0 unless set below. Page Up and Page Down leave both signs at
        ' 0, and they also leave nREd and nCEd at 0.
        Dim MoveSgnX As Integer

        Dim ActiveCell As Address
        Dim SelectedCellClone As List(Of Address)

        Dim ChangeCancelled As Boolean
        Dim ActiveCellChange As Boolean
        Dim SelectCellChanged As Boolean


        ' CellPreviewKeyDown is raised first, with the current active cell and no selection lists.
        ' Cancelling it marks the key as an input key and stops here, so the key does not move the
        ' cursor and does not go on to dialog-key handling.
        Dim ev As New FlickGridEventArgs(m_adrActiveCell.Row, m_adrActiveCell.Col, Nothing, Nothing, None)
        RaiseEvent CellPreviewKeyDown(Me, ev)

        If ev.Cancel Then
            e.IsInputKey = True
            Exit Sub
        End If

        'タブキーは、フォーカスコントロールの遷移で利用
        If e.KeyCode = Keys.Tab Then
            ' Tab returns before IsInputKey is set, so it keeps its normal role of moving focus to
            ' the next control.
            Exit Sub
        End If

        Shift = e.Shift
        Ctrl = e.Control

        ' Every other key is claimed as an input key from here on, including arrow keys that the
        ' None selection mode then ignores.
        e.IsInputKey = True


        '行インデックスの終端結果によるオートオープン処理
        If e.KeyCode = Keys.Up AndAlso _
           m_adrActiveCell.Row = m_clsRows.MostIndex2 Then


            ' When the active cell is on MostIndex2 for Up, or on LeastIndex(False) for Down,
            ' AutoAddRowCol gets the direction (-1 or 1) before the move is worked out. Left and
            ' Right do the same for columns.
            AutoAddRowCol(-1, 0)

        ElseIf e.KeyCode = Keys.Down AndAlso _
               m_adrActiveCell.Row = m_clsRows.LeastIndex(False) Then

            AutoAddRowCol(1, 0)


        ElseIf e.KeyCode = Keys.Left AndAlso _
               m_adrActiveCell.Col = m_clsCols.MostIndex2 Then

            AutoAddRowCol(0, -1)

        ElseIf e.KeyCode = Keys.Right AndAlso _
               m_adrActiveCell.Col = m_clsCols.LeastIndex(False) Then

            AutoAddRowCol(0, 1)
        End If


        '縦横移動キーが押された場合の判定
        If e.KeyCode = Keys.Up OrElse _
           e.KeyCode = Keys.Down OrElse _
           e.KeyCode = Keys.Left OrElse _
           e.KeyCode = Keys.Right Then

            '選択モードが「セルを選択しない」なら以降の処理はスキップする
            If m_enmSelectedMode = enmSelectedMode.None Then Exit Sub

            'アクティブセル位置決定処理
            If Shift = False Then

                'シフトキー押下でない場合、アクティブセル情報を対象とする
                nR = m_adrActiveCell.Row
                nC = m_adrActiveCell.Col

            Else

                '選択セットの末尾のセル情報を対象とする
                nR = m_clsSelectedCells.Cells(m_clsSelectedCells.Cells.Count - 1).Row
                nC = m_clsSelectedCells.Cells(m_clsSelectedCells.Cells.Count - 1).Col

                ' With Shift, the move starts from the most recently added selected address rather
                ' than from the active cell. A -1 coordinate in that address, from a row-mode or
                ' column-mode entry, is taken from the active cell.
                If nR = -1 Then nR = m_adrActiveCell.Row
                If nC = -1 Then nC = m_adrActiveCell.Col

            End If

            'カーソル先決定処理
            'ここは、さらにカーソル位置の決定及び各移動幅の決定処理に分かれる

        ElseIf e.KeyCode = Keys.Home Then

            If Ctrl = False Then

                '選択モードの判定
                Select Case m_enmSelectedMode
                    ' Home starts from the last header index on each axis that the mode moves
                    ' along, and a sign of +1 is set further down. Column modes move only the row,
                    ' row and cell modes only the column, and None and Ctrl+Home move both.
                    Case enmSelectedMode.None
                        '行・列とも先頭位置に移動
                        nR = m_clsRows.HeaderBottomRowIndex
                        nC = m_clsCols.HeaderRightColIndex

                    Case enmSelectedMode.SingleCol, _
                         enmSelectedMode.RangeCol, _
                         enmSelectedMode.MultiCol

                        '現在の列の先頭位置に移動
                        nR = m_clsRows.HeaderBottomRowIndex
                        nC = m_adrActiveCell.Col

                    Case Else

                        '現在の行の先頭位置に移動
                        nR = m_adrActiveCell.Row
                        nC = m_clsCols.HeaderRightColIndex

                End Select

            Else

                nR = m_clsRows.HeaderBottomRowIndex
                nC = m_clsCols.HeaderRightColIndex

            End If

        ElseIf e.KeyCode = Keys.End Then

            If Ctrl = False Then

                '選択モードの判定
                Select Case m_enmSelectedMode
                    ' End starts one past the last row or column (MaxIndex + 1), paired with a
                    ' sign of -1 further down. The axes follow the same mode rules as Home.
                    Case enmSelectedMode.None
                        '行・列とも末端位置に移動
                        nR = m_clsRows.MaxIndex + 1
                        nC = m_clsCols.MaxIndex + 1

                    Case enmSelectedMode.SingleCol, _
                         enmSelectedMode.RangeCol, _
                         enmSelectedMode.MultiCol

                        '現在の列の末端位置に移動
                        nR = m_clsRows.MaxIndex + 1
                        nC = m_adrActiveCell.Col

                    Case Else

                        '現在の行の末端位置に移動
                        nR = m_adrActiveCell.Row
                        nC = m_clsCols.MaxIndex + 1

                End Select

            Else

                nR = m_clsRows.MaxIndex + 1
                nC = m_clsCols.MaxIndex + 1

            End If


        ElseIf e.KeyCode = Keys.PageUp Then
            'ページアップキーが押されたとき

            nC = m_adrActiveCell.Col

            ' A non-zero m_intAdjustY means the top row is only partly shown. In that case Page Up
            ' moves only to that top row instead of measuring a full page.
            If m_intAdjustY <> 0 Then
                'ちらつきを抑えるために
                nR = m_clsRows.MostIndex2

            Else

                Dim DispRows As Integer
                Dim RowHeight As Integer
                Dim nRWork As Integer
                Dim RowData As RowData

                '1ページアップ分のカーソル位置設定
                '   行方向

                'セルの表示エリアの始点座標及び描画の大きさを取得
                With Me.ClientRectangle
                    ' Available height is the client height, minus the header height when header
                    ' rows exist, minus the system horizontal scroll bar height when that bar
                    ' shows.
                    DispRows = .Height
                End With

                '行幅の算出
                '   見出し行はここでは除外する
                If m_clsRows.HeaderBottomRowIndex <> -1 Then _
                    DispRows = DispRows - m_clsRows.HeaderHeight

                '水平スクロールバーの下端にカーソルが移動することを防ぐ
                If HScrollBar1.Visible Then _
                    DispRows = DispRows - SystemInformation.HorizontalScrollBarHeight

                ' Measures one page upward from the current top row, counting the top row itself,
                ' and stops at the last row that still fits. Example: 100 pixels available, rows
                ' 30 high, top row 10. Rows 10, 9 and 8 sum to 90, and row 7 would make 120, so nR
                ' becomes 8.
                nR = m_clsRows.MostIndex2
                RowHeight = 0
                nRWork = -1

                For nR = nR To m_clsRows.HeaderBottomRowIndex + 1 Step -1

                    RowData = m_clsRows.Rows2(nR)

                    ' Hidden rows add no height and are never recorded in nRWork, so the page
                    ' stops on a visible row whenever one is seen.
                    If RowData Is Nothing OrElse RowData.Visible Then

                        If RowData Is Nothing Then
                            RowHeight = RowHeight + m_clsRows.DefaultHeight

                        Else
                            ' IIf evaluates both branches and returns Object, which is why CInt is
                            ' needed under Option Strict. A stored height of 0 counts as
                            ' DefaultHeight.
                            RowHeight = RowHeight + _
                                        CInt(IIf(RowData.Height = 0, m_clsRows.DefaultHeight, RowData.Height))

                        End If

                        If RowHeight > DispRows Then

                            '1ページ分の始点になったインデックス
                            nR = nRWork
                            EndLFlg = True

                            Exit For
                        End If

                        '表示行インデックスの記録
                        nRWork = nR

                    End If

                Next

                ' If the first data row is reached before a page is filled, nR is the highest
                ' visible row seen. If the loop ran to its end without seeing any visible row, it
                ' leaves nR at HeaderBottomRowIndex.
                If Not EndLFlg AndAlso nRWork <> -1 Then
                    '1ページ分の行高さに満たなかった場合
                    nR = nRWork
                End If

            End If

            '   列方向は、"HOME"と同様
            EndLFlg = True

        ElseIf e.KeyCode = Keys.PageDown Then
            'ページダウンキーが押された場合

            Dim DispRows As Integer
            Dim RowHeight As Integer
            Dim nRWork As Integer
            Dim RowData As RowData

            nC = m_adrActiveCell.Col

            '1ページダウン分のカーソル位置設定
            '   行方向

            'セルの表示エリアの始点座標及び描画の大きさを取得
            With Me.ClientRectangle
                DispRows = .Height
            End With

            '行幅の算出
            '   見出し行はここでは除外する
            If m_clsRows.HeaderBottomRowIndex <> -1 Then _
                DispRows = DispRows - m_clsRows.HeaderHeight

            '水平スクロールバーの下端にカーソルが移動することを防ぐ
            If HScrollBar1.Visible Then _
                DispRows = DispRows - SystemInformation.HorizontalScrollBarHeight

            ' Measures one page downward from the current top row. The first row that no longer
            ' fits becomes both the new top row (MostIndex2) and the target. Example: 100 pixels,
            ' rows 30 high, m_intAdjustY -10, top row 4. Row 4 gives 30, then 20 after the offset;
            ' rows 5 and 6 bring the sum to 50 and 80; row 7 makes 110, so row 7 becomes the top
            ' row and the target.
            nR = m_clsRows.MostIndex2
            RowHeight = 0
            nRWork = -1

            For nR = nR To m_clsRows.MaxIndex

                RowData = m_clsRows.Rows2(nR)

                If RowData Is Nothing OrElse RowData.Visible Then

                    If RowData Is Nothing Then
                        RowHeight = RowHeight + m_clsRows.DefaultHeight

                    Else
                        RowHeight = RowHeight + _
                                    CInt(IIf(RowData.Height = 0, m_clsRows.DefaultHeight, RowData.Height))

                    End If

                    If RowHeight > DispRows Then

                        '最上位行インデックスの再設定
                        m_clsRows.MostIndex2 = nR
                        EndLFlg = True

                        Exit For
                    End If
                    '表示行インデックスの記録
                    nRWork = nR

                    ' Only the current top row is shown short by the sub-row offset.
                    If nR = m_clsRows.MostIndex2 Then
                        RowHeight = RowHeight + m_intAdjustY
                    End If

                End If

            Next

            ' With less than a page of rows left, the target is the last visible row, and
            ' MostIndex2 is not changed here.
            If Not EndLFlg AndAlso nRWork <> -1 Then
                '1ページ分の行高さに満たなかった場合
                nR = nRWork
            End If

            '   列方向は、"END"と同様
            EndLFlg = True

        End If

        ' nREd and nCEd hold the far index along the move: the first data row or column for Up and
        ' Left, MaxIndex for Down and Right, the active cell for Home, and the first data row and
        ' column for End.
        If e.KeyCode = Keys.Up Then
            nREd = m_clsRows.HeaderBottomRowIndex + 1

        ElseIf e.KeyCode = Keys.Down Then
            nREd = m_clsRows.MaxIndex

        ElseIf e.KeyCode = Keys.Left Then
            nCEd = m_clsCols.HeaderRightColIndex + 1

        ElseIf e.KeyCode = Keys.Right Then
            nCEd = m_clsCols.MaxIndex

        ElseIf e.KeyCode = Keys.Home Then
            nREd = m_adrActiveCell.Row
            nCEd = m_adrActiveCell.Col

        ElseIf e.KeyCode = Keys.End Then
            nREd = m_clsRows.HeaderBottomRowIndex + 1
            nCEd = m_clsCols.HeaderRightColIndex + 1

        ElseIf e.KeyCode = Keys.PageUp Then

        ElseIf e.KeyCode = Keys.PageDown Then

        End If

        ' The sign points from the current position toward that far index, and is 0 when the
        ' cursor is already on it. Example: Up from row 5 with the first data row at 1 gives
        ' Math.Sign(1 - 5) = -1, and Up from row 1 gives 0.
        If e.KeyCode = Keys.Up OrElse _
           e.KeyCode = Keys.Down Then
            '縦方向移動幅
            MoveSgnY = Math.Sign(nREd - nR)

        ElseIf e.KeyCode = Keys.Left OrElse _
               e.KeyCode = Keys.Right Then
            MoveSgnX = Math.Sign(nCEd - nC)

        ElseIf e.KeyCode = Keys.Home Then
            If Ctrl = False Then

                Select Case m_enmSelectedMode
                    Case enmSelectedMode.None
                        ' None moves both ways, as Ctrl+Home does.
                        MoveSgnY = 1
                        MoveSgnX = 1

                    Case enmSelectedMode.SingleCol, _
                         enmSelectedMode.RangeCol, _
                         enmSelectedMode.MultiCol
                        MoveSgnY = 1

                    Case Else
                        MoveSgnX = 1
                End Select

            Else
                MoveSgnY = 1
                MoveSgnX = 1
            End If

        ElseIf e.KeyCode = Keys.End Then
            If Ctrl = False Then

                Select Case m_enmSelectedMode
                    Case enmSelectedMode.None
                        ' None moves both ways, as Ctrl+End does.
                        MoveSgnY = -1
                        MoveSgnX = -1

                    Case enmSelectedMode.SingleCol, _
                         enmSelectedMode.RangeCol, _
                         enmSelectedMode.MultiCol

                        MoveSgnY = -1

                    Case Else
                        MoveSgnX = -1
                End Select

            Else
                MoveSgnY = -1
                MoveSgnX = -1
            End If

        ElseIf e.KeyCode = Keys.PageUp Then

        ElseIf e.KeyCode = Keys.PageDown Then

        End If


        ' Copies of the selection and the active cell are taken before SelectCell changes them.
        ' They supply the old values for the event and are restored if the change is cancelled.
        SelectedCellClone = GetSelectedCellsClone(m_clsSelectedCells.Cells)
        ActiveCell = New Address(m_adrActiveCell.Row, m_adrActiveCell.Col)

        'アクティブセルと選択セット設定
        SelectCell(MoveSgnY, _
                   MoveSgnX, _
                   nR, nC, _
                   nREd, _
                   nCEd, _
                   EndLFlg, _
                   IsInputKey, _
                   Shift, _
                   Ctrl, _
                   enmIsHeaderCell.None)


        ' SelectCellChange is raised only when the selected set changed. A move of the active cell
        ' with an unchanged selection raises nothing, and the event type tells whether the active
        ' cell moved as well.
        ActiveCellChange = Not (m_adrActiveCell.Row = ActiveCell.Row AndAlso m_adrActiveCell.Col = ActiveCell.Col)

        SelectCellChanged = Not GetSelectedCellsEquals(m_clsSelectedCells.Cells, SelectedCellClone)

        ChangeCancelled = False

        If ActiveCellChange AndAlso SelectCellChanged Then
            Dim SelEv As New FlickGridEventArgs(ActiveCell.Row, ActiveCell.Col, _
                                                SelectedCellClone, _
                                                m_clsSelectedCells.Cells, _
                                                Change_ActiveAndSelectCell)
            RaiseEvent SelectCellChange(Me, SelEv)

            If SelEv.Cancel Then ChangeCancelled = True

        ElseIf SelectCellChanged Then

            Dim SelEv As New FlickGridEventArgs(ActiveCell.Row, ActiveCell.Col, _
                                                SelectedCellClone, _
                                                m_clsSelectedCells.Cells, _
                                                Change_SelectCell)
            RaiseEvent SelectCellChange(Me, SelEv)

            If SelEv.Cancel Then ChangeCancelled = True

        End If

        ' On cancel, the saved active cell and selection are put back, and the method returns
        ' before any scrolling or redrawing.
        If ChangeCancelled Then
            m_adrActiveCell = ActiveCell
            m_clsSelectedCells.Cells = SelectedCellClone
            Exit Sub
        End If


        ' Scrolls so that (nR, nC) is in view, with layout suspended around the change, and then
        ' redraws the grid.
        suspendLayout2()

        '指定行が表示されるように描画位置調整
        SelectShowCell(nR, nC)

        ResumeLayout2(False)

        DrawGrid()

    End Sub

#End Region

#End Region

End Class
