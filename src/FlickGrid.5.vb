' Fills the grid from its DataSource and forwards the grid's change events. SetDataSource turns
' off header settings and wipes existing row, column and cell data. It then lays the source out
' with row 0 and column 0 as headers: column 0 numbers the data rows from 1, and row 0 holds
' captions under a "Row" corner cell. A DataTable is copied cell by cell. Any other collection is
' first copied into an array, then shown either as one value column or as one column per public
' property or field of its first element. The grid is drawn once at the end.
Imports System.ComponentModel
Imports System.Reflection

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "  イベント宣言  "

    '行、列の最大配列数が変更された時に発生するイベント

    '指定されたnRowとnColが指すセルのデータ変更時に発生するイベント
    ' RowまたはColがnothing,.. の場合、それぞれ行および列すべてのセルが対象。

#End Region

#Region "  Member  "

    ' 行関連クラス
    ' 列関連クラス
    ' セル関連クラス

#End Region

#Region "  Private  "

    ''' <summary>
    ''' When DataSource is Nothing the method returns before clearing anything, so the previous
    ''' contents stay in the grid.
    ''' </summary>
    Private Sub SetDataSource()
        '-------------------------------------------------------------------------------
        'DataSourceに設定されたDataTable又はオブジェクトをグリッドへ反映します。
        '-------------------------------------------------------------------------------

        If m_objDataSource Is Nothing Then
            Exit Sub
        End If
        ' GetInterface matches by name, and generic interface names carry a backtick suffix. So
        ' this check accepts DataTable, arrays and types that implement the non-generic
        ' ICollection.
        If Not TypeOf m_objDataSource Is DataTable AndAlso _
           m_objDataSource.GetType().GetInterface("ICollection") Is Nothing Then
            ' The check runs before any cleanup, so a rejected source leaves the grid as it was.
            Throw New ApplicationException("DataSourceに設定できるのはDataTable型又はICollectionインターフェースを持つ型のみです")
        End If

        Me.suspendLayout2()
        ' Header rows and columns are turned off before clearing. On the row side this also moves
        ' MostIndex back by the old header row count.
        m_clsRows.HeaderBottomRowIndex = -1
        Me.suspendLayout2()
        m_clsCols.HeaderRightColIndex = -1
        Me.suspendLayout2()

        ' Row entries, column entries and all cells are cleared over the old extents, before
        ' either MaxIndex changes. The Friend workers used here do not redraw.
        m_clsRows.Clean3(True, True, True, True, 0, m_clsRows.MaxIndex)
        m_clsCols.Clean3(True, True, True, True, 0, m_clsCols.MaxIndex)
        m_clsCells.Clean2(True, True, True, True, True, True, 0, 0, m_clsRows.MaxIndex, m_clsCols.MaxIndex)

        If TypeOf (m_objDataSource) Is DataTable Then
            'DataTable型のDataSource設定

            Dim objDataTable As DataTable = m_objDataSource

            '配列をずらす
            m_clsRows.MaxIndex = objDataTable.Rows.Count
            ' Index 0 holds headers, so a table of 3 rows and 2 columns gives row MaxIndex 3 and
            ' column MaxIndex 2, with data at rows 1 to 3 and columns 1 to 2. Each MaxIndex setter
            ' raises its own cancellable change event.
            m_clsCols.MaxIndex = objDataTable.Columns.Count
            ' Only row 0 and column 0 are headers.
            m_clsRows.HeaderBottomRowIndex = 0
            Me.suspendLayout2()
            m_clsCols.HeaderRightColIndex = 0
            Me.suspendLayout2()

            Dim objHeaderCell As CellData
            Dim i As Integer, j As Integer
            For i = 0 To objDataTable.Columns.Count - 1
                ' Table column i becomes grid column i + 1. A caption that is Nothing or only
                ' whitespace falls back to the column name.
                objHeaderCell = New CellData(Me, 0, i + 1)
                If objDataTable.Columns(i).Caption IsNot Nothing AndAlso objDataTable.Columns(i).Caption.Trim() <> String.Empty Then
                    objHeaderCell.DataValue = objDataTable.Columns(i).Caption
                Else
                    objHeaderCell.DataValue = objDataTable.Columns(i).ColumnName
                End If
                m_clsCells.Cells3(0, i + 1) = objHeaderCell
            Next

            ' The corner cell labels the numbering column.
            m_clsCells.Cells(0, 0).DataValue = "Row"

            Dim objCell As CellData
            For i = 0 To objDataTable.Rows.Count - 1
                ' Table row i lands on grid row i + 1, and column 0 of that row shows the number i
                ' + 1.
                m_clsCells.Cells(i + 1, 0).DataValue = i + 1
                For j = 0 To objDataTable.Columns.Count - 1
                    objCell = New CellData(Me, i + 1, j + 1)
                    ' Values are stored exactly as the DataRow returns them, so a database null
                    ' appears as DBNull rather than Nothing.
                    objCell.DataValue = objDataTable.Rows(i).Item(j)
                    m_clsCells.Cells3(i + 1, j + 1) = objCell
                Next
            Next
        Else
            'オブジェクト型のDataSource設定

            Dim clsType As Type = m_objDataSource.GetType()

            ' Only arrays and types with a public Count property produce a count. Otherwise
            ' intCount stays 0, and the grid is left empty after the cleanup above.
            Dim intCount As Integer
            If clsType.IsArray Then
                '配列群の場合は配列数をそのまま取得
                intCount = CType(m_objDataSource, Array).Length
            Else
                'Countプロパティがある場合はその数を取得
                If clsType.GetProperty("Count") IsNot Nothing Then
                    intCount = CInt(clsType.GetProperty("Count").GetValue(m_objDataSource, Nothing))
                End If
            End If

            ' The source is copied into a zero-based Object array, so the layout code below reads
            ' every kind of source by index.
            If intCount > 0 Then
                'DataSource内のオブジェクト要素数を取得し、一時配列に要素を格納します。
                Dim objDataSource(0 To intCount - 1) As Object
                Dim i As Integer
                If clsType.IsArray Then
                    Dim clsArray As Array = m_objDataSource
                    For i = 0 To intCount - 1
                        objDataSource(i) = clsArray.GetValue(i)
                    Next
                    clsArray = Nothing
                Else
                    ' Elements are read through a property named Item called with an Integer
                    ' index, as List(Of T) exposes it. A collection without one, such as a
                    ' Queue, is copied out in its own order.
                    If clsType.GetProperty("Item", {GetType(Integer)}) IsNot Nothing Then
                        Dim clsPropertyInfo As PropertyInfo = clsType.GetProperty("Item", {GetType(Integer)})
                        For i = 0 To intCount - 1
                            ' Each element is read through the Item property, with the index
                            ' passed in an Object array.
                            objDataSource(i) = clsPropertyInfo.GetValue(m_objDataSource, New Object() {i})
                        Next
                    Else
                        ' CopyTo fills the array from position 0 in the collection's own
                        ' enumeration order.
                        CType(m_objDataSource, Collections.ICollection).CopyTo(objDataSource, 0)
                    End If
                End If

                If objDataSource.Length > 0 Then

                    '要素数を配列数へ設定しヘッダ部を設定します
                    m_clsRows.MaxIndex = intCount
                    ' The grid starts with one value column; the property and field branches below
                    ' widen it to their member count. Row 0 and column 0 become headers.
                    m_clsCols.MaxIndex = 1
                    m_clsRows.HeaderBottomRowIndex = 0
                    m_clsCols.HeaderRightColIndex = 0

                    ' The layout is chosen from the first element only. Value types and String are
                    ' shown whole in column 1, with the type name as header. Example: a list of
                    ' three Integers gives rows 1 to 3 numbered in column 0, the values in column
                    ' 1, and "Int32" in the header.
                    If objDataSource(0).GetType().IsValueType OrElse _
                       objDataSource(0).GetType().Name = "String" Then
                        '要素の先頭がValueTypeの場合

                        m_clsCells.Cells(0, 0).DataValue = "Row"
                        m_clsCells.Cells(0, 1).DataValue = objDataSource(0).GetType().Name
                        For i = 1 To intCount
                            m_clsCells.Cells(i, 0).DataValue = i
                            m_clsCells.Cells(i, 1).DataValue = objDataSource(i - 1)
                        Next

                    Else
                        'オブジェクトの場合

                        If objDataSource(0).GetType().GetProperties().Length > 0 Then
                            'プロパティがある場合

                            Dim clsBasePropertyInfoarr() As PropertyInfo = _
                                    objDataSource(0).GetType().GetProperties()
                            Dim clsBasePropertyInfo As PropertyInfo = Nothing
                            Dim lstUsePropertyInfo As List(Of PropertyInfo) = New List(Of PropertyInfo)
                            For i = 0 To clsBasePropertyInfoarr.Length - 1
                                'インデックス付きプロパティ以外
                                clsBasePropertyInfo = clsBasePropertyInfoarr(i)
                                ' Only readable public properties without index parameters become
                                ' columns, in the order GetProperties returns them.
                                If clsBasePropertyInfo.CanRead AndAlso clsBasePropertyInfo.GetIndexParameters().Length = 0 Then
                                    lstUsePropertyInfo.Add(clsBasePropertyInfo)
                                End If
                            Next
                            ' If no property qualifies, no cells are filled and the MaxIndex and
                            ' header settings made above stay as they are.
                            If lstUsePropertyInfo.Count > 0 Then

                                '要素数を配列数へ設定しヘッダ部を設定します
                                m_clsCols.MaxIndex = lstUsePropertyInfo.Count
                                m_clsCells.Cells(0, 0).DataValue = "Row"
                                For i = 1 To lstUsePropertyInfo.Count
                                    clsBasePropertyInfo = lstUsePropertyInfo(i - 1)
                                    ' A DescriptionAttribute on the property supplies the header
                                    ' text. The first one found is used.
                                    For Each objBaseAttribute As Object In clsBasePropertyInfo.GetCustomAttributes(False)
                                        If TypeOf objBaseAttribute Is System.ComponentModel.DescriptionAttribute Then
                                            m_clsCells.Cells(0, i).DataValue = CType(objBaseAttribute, System.ComponentModel.DescriptionAttribute).Description
                                            Exit For
                                        End If
                                    Next
                                    ' Otherwise the property name is used. This test depends on
                                    ' the header cell being empty after the earlier cleanup.
                                    If m_clsCells.Cells(0, i).DataValue Is Nothing Then
                                        m_clsCells.Cells(0, i).DataValue = clsBasePropertyInfo.Name
                                    End If
                                Next

                                Dim j As Integer, objTempData As Object

                                For i = 1 To intCount
                                    m_clsCells.Cells(i, 0).DataValue = i
                                    objTempData = objDataSource(i - 1)
                                    For j = 1 To lstUsePropertyInfo.Count
                                        clsBasePropertyInfo = lstUsePropertyInfo(j - 1)
                                        ' Each value is read through a property looked up by name
                                        ' on that element's own runtime type, not through the
                                        ' first element's PropertyInfo.
                                        m_clsCells.Cells(i, j).DataValue = objTempData.GetType().GetProperty(clsBasePropertyInfo.Name).GetValue(objTempData, Nothing)
                                    Next
                                Next
                            End If
                            clsBasePropertyInfo = Nothing
                            clsBasePropertyInfoarr = Nothing
                            lstUsePropertyInfo.Clear()
                            lstUsePropertyInfo = Nothing

                        ElseIf objDataSource(0).GetType().GetFields().Length > 0 Then
                            'プロパティがない場合はフィールド設定

                            Dim clsBaseFieldInfoarr() As FieldInfo = _
                                    objDataSource(0).GetType().GetFields()
                            Dim clsBaseFieldInfo As FieldInfo = Nothing
                            Dim lstUseFieldInfo As List(Of FieldInfo) = New List(Of FieldInfo)
                            For i = 0 To clsBaseFieldInfoarr.Length - 1
                                clsBaseFieldInfo = clsBaseFieldInfoarr(i)
                                ' Fields are used only when the first element has no public
                                ' properties at all. Array-typed fields are skipped.
                                If clsBaseFieldInfo.FieldType.IsArray = False Then
                                    lstUseFieldInfo.Add(clsBaseFieldInfo)
                                End If
                            Next
                            If lstUseFieldInfo.Count > 0 Then

                                '要素数を配列数へ設定しヘッダ部を設定します
                                m_clsCols.MaxIndex = lstUseFieldInfo.Count
                                m_clsCells.Cells(0, 0).DataValue = "Row"
                                For i = 1 To lstUseFieldInfo.Count
                                    ' Field headers are always the field name. Attributes are not
                                    ' consulted here.
                                    m_clsCells.Cells(0, i).DataValue = lstUseFieldInfo(i - 1).Name
                                Next

                                Dim j As Integer, objTempData As Object

                                For i = 1 To intCount
                                    m_clsCells.Cells(i, 0).DataValue = i
                                    objTempData = objDataSource(i - 1)
                                    For j = 1 To lstUseFieldInfo.Count
                                        clsBaseFieldInfo = lstUseFieldInfo(j - 1)
                                        ' As with properties, each field is looked up by name on
                                        ' the element's own runtime type.
                                        m_clsCells.Cells(i, j).DataValue = objTempData.GetType().GetField(clsBaseFieldInfo.Name).GetValue(objTempData)
                                    Next
                                Next
                            End If
                            clsBaseFieldInfo = Nothing
                            clsBaseFieldInfoarr = Nothing
                            lstUseFieldInfo.Clear()
                            lstUseFieldInfo = Nothing

                        End If
                    End If
                    objDataSource = Nothing
                    clsType = Nothing
                End If
            End If
        End If

        ' Layout resumes once, after every cell has been written, and then the whole grid is
        ' drawn.
        Me.ResumeLayout2(False)

        'グリッド描画
        DrawGrid()

    End Sub

    ''' <summary>
    ''' The nested row and column classes cannot raise this class's events themselves, because
    ''' RaiseEvent works only in the declaring class. They call these private forwarders instead,
    ''' which nested types can reach.
    ''' </summary>
    Private Sub Event_RowColMaxIndexChange(ByVal sender As Object, ByVal e As FlickGridEventArgs)
        RaiseEvent RowColMaxIndexChange(sender, e)
    End Sub
    ''' <summary>
    ''' Same forwarding pattern, for cell value changes.
    ''' </summary>
    Private Sub Event_CellDataValueChange(ByVal sender As Object, ByVal e As FlickGridEventArgs)
        RaiseEvent CellDataValueChange(sender, e)
    End Sub
#End Region

    ''' <summary>
    ''' Drawing is repeated whenever the control is shown or hidden.
    ''' </summary>
    Private Sub FlickGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        '-------------------------------------------------------------------------------
        '表示状態変化時には再描画を行う
        '-------------------------------------------------------------------------------
        DrawGrid()

    End Sub

End Class
