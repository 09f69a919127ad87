' Nested types of the FlickGrid control: option enumerations, the per-cell data holder, the style
' settings object, pull-down list descriptions, row/column addresses, event arguments, the
' selected-cell set and the event delegates. CellData and Style setters store a value and then
' call the owner grid's DrawGrid, so each property change triggers a redraw request on its grid.
' CellData.DataText builds the displayed string by ranking the cell, row, column and default
' styles in the order given by the grid's m_enmCellStyleOrder. It then resolves the input type,
' pull-down list and format from that ranking. The DataValue setter raises the grid's value-change
' event before storing, and the handler can cancel the change. SelectedCell keeps a list of
' Address objects and reduces it to corner addresses using the grid's row and column MaxIndex and
' visibility.
Imports System
Imports System.Math
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Runtime.InteropServices

Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "定数/列挙体"
#Region "Style"
    ''' <summary>
    ''' Only stored, copied and returned by Style.GraphDirection here; changing it on a style calls
    ''' the owner grid's DrawGrid.
    ''' </summary>
    Public Enum enmGraphDirection As Integer
        ''' <summary>左から右</summary>
        LeftToRight
        ''' <summary>右から左</summary>
        RightToLeft
        ''' <summary>上から下</summary>
        TopToBottom
        ''' <summary>下から上</summary>
        BottomToTop
    End Enum

    ''' <summary>
    ''' In DataText, None means "not set" for the cell, row and column slots, so the next slot
    ''' decides. CheckBox always yields an empty display string, and CheckBoxEx yields an empty
    ''' string only for Nothing or Boolean values.
    ''' </summary>
    Public Enum enmInputControlType As Integer
        ''' <summary>入力コントロール表示無し</summary>
        None
        ''' <summary>BorderStyle=Noneのテキストボックスが表示されます</summary>
        Text
        ''' <summary>セル内の中央にチェックボックスが表示されます</summary>
        CheckBox
        ''' <summary>左からチェックボックス、Font適用のテキストが表示されます</summary>
        CheckBoxEx
        ''' <summary>BorderStyle=Noneのコンボボックスが表示されます</summary>
        PullDownList
        ''' <summary>BorderStyle=Noneの日時ピッカーが表示されます</summary>
        DateTimePicker
        ''' <summary>BorderStyle=Noneのアップダウンボックスが表示されます</summary>
        NumericUpDown
        ''' <summary>ボタンが表示されます</summary>
        Button
    End Enum

    ''' <summary>
    ''' MostText is value 1, which matches the DefaultValue(1) on Style.ForeTxtImgWrap and the
    ''' field's initial value.
    ''' </summary>
    Public Enum enmTextImageWrap As Integer
        ''' <summary>回り込み補正無し（テキスト、イメージともAlignどおり）</summary>
        None
        ''' <summary>テキストを優先して配置し、イメージを残りの領域に配置</summary>
        MostText
        ''' <summary>イメージを優先して配置し、テキストを残りの領域に配置</summary>
        MostImage
    End Enum

    ''' <summary>
    ''' Each name lists its sources from highest to lowest priority. DataText places the three named
    ''' sources into slots 0 to 2 in that order, and the default style always goes last. With
    ''' Row_Cell_Col_Def, for example, a row Format wins over a cell Format.
    ''' </summary>
    Public Enum enmStyleOrder As Integer
        ''' <summary>セル→列→行→規定値</summary>
        Cell_Col_Row_Def
        ''' <summary>セル→行→列→規定値</summary>
        Cell_Row_Col_Def
        ''' <summary>行→列→セル→規定値</summary>
        Row_Col_Cell_Def
        ''' <summary>行→セル→列→規定値</summary>
        Row_Cell_Col_Def
        ''' <summary>列→行→セル→規定値</summary>
        Col_Row_Cell_Def
        ''' <summary>列→セル→行→規定値</summary>
        Col_Cell_Row_Def
    End Enum
#End Region

#Region "SelectedMode"
    Public Enum enmSelectedMode As Integer
        ''' <summary>セルを選択しない</summary>
        None
        ''' <summary>単一セル選択</summary>
        SingleCell
        ''' <summary>範囲セル選択</summary>
        RangeCell
        ''' <summary>複数セル選択</summary>
        MultiCell
        ''' <summary>単一行選択</summary>
        SingleRow
        ''' <summary>範囲行選択</summary>
        RangeRow
        ''' <summary>複数行選択</summary>
        MultiRow
        ''' <summary>単一列選択</summary>
        SingleCol
        ''' <summary>範囲列選択</summary>
        RangeCol
        ''' <summary>複数列選択</summary>
        MultiCol
    End Enum
#End Region

#Region "ActiveCellDraw"
    Public Enum enmActiveCellDraw As Integer
        ''' <summary>アクティブセルを描画しない</summary>
        None
        ''' <summary>フォーカスがある時のみアクティブセルを描画</summary>
        WithFocus
        ''' <summary>常にアクティブセルを描画</summary>
        Always
    End Enum
#End Region

#Region "SelectedCell"
    Public Enum enmSelectStatus As Integer
        ''' <summary>非選択時のステータス</summary>
        None
        ''' <summary>選択時のステータス</summary>
        Selected
        ''' <summary>アクティブセル</summary>
        SelectedAndActive
    End Enum
#End Region

#Region "EditorStatus"
    Public Enum enmEditorStatus As Integer
        ''' <summary>入力コントロール非表示状態</summary>
        None
        ''' <summary>入力コントロール表示開始</summary>
        BeginEdit
        ''' <summary>入力コントロール表示状態</summary>
        Editing
    End Enum
#End Region

#Region "IsHeaderCell"
    Public Enum enmIsHeaderCell As Integer
        ''' <summary>非ヘッダ部</summary>
        None
        ''' <summary>行列ヘッダ部</summary>
        RowColHeader
        ''' <summary>列ヘッダ部</summary>
        ColHeader
        ''' <summary>行ヘッダ部</summary>
        RowHeader
    End Enum
#End Region

#Region "MergeAddress"
    Public Enum enmMergePriority As Integer
        Full
        LeftBottom
        BottomLeft
    End Enum
#End Region

#End Region

#Region "CellData class"
    Partial Public Class CellData
        Implements IDisposable

        ''' <summary>
        ''' Empties the value, item, tag, images and style while keeping the row, column, owner grid
        ''' and MergeSize. Clearing the style makes DataText fall back to the row, column and
        ''' default styles. A single DrawGrid call happens at the end.
        ''' </summary>
        Public Sub Clean()
            m_clsStyle = Nothing
            m_objTag = Nothing
            m_objDataValue = Nothing
            m_objDataItem = Nothing
            ' Only a fore image copy the cell made itself is disposed here. Images the caller
            ' gave are released and stay usable to the caller and to other cells.
            If m_blnForeImageCopy Then m_imgForeImage.Dispose()
            ' The flag is cleared right after disposal so that a later ForeImage assignment does
            ' not dispose the same bitmap a second time.
            m_blnForeImageCopy = False
            m_imgForeImage = Nothing
            m_imgBackImage = Nothing
            MeRedraw()
        End Sub

        <Description("スタイルを設定/取得します。")> _
        Public Property Style() As FlickGrid.Style
            Get
                Return m_clsStyle
            End Get
            Set(ByVal Value As FlickGrid.Style)
                ' Nothing is allowed here and removes the cell's own slot from DataText's ranking.
                ' The object is stored by reference, so a style shared by several cells changes
                ' all of them.
                m_clsStyle = Value
                MeRedraw()
            End Set
        End Property
        ''' <summary>
        ''' Lazily creates a Style without blnInitMember, so InputControlType stays None and Format
        ''' stays Nothing. These still defer to the row, column and default styles in DataText.
        ''' Creating the style this way does not call DrawGrid.
        ''' </summary>
        <Description("スタイルが存在しなければ生成したスタイルを、存在する場合はそのスタイルを取得します。※Nothingを返す事はありません。")> _
        Public ReadOnly Property StyleNew() As FlickGrid.Style
            Get
                If m_clsStyle Is Nothing Then
                    m_clsStyle = New FlickGrid.Style(m_clsOwnerGrid)
                End If
                Return m_clsStyle
            End Get
        End Property

        <Description("タグ情報を設定/取得します。")> _
        Public Property Tag() As Object
            Get
                Return m_objTag
            End Get
            Set(ByVal Value As Object)
                ' Tag is never read by the grid code here and does not trigger a redraw.
                m_objTag = Value
            End Set
        End Property
        <Description("表示を取得します。※参照のみ")> _
        Public ReadOnly Property Visible() As Boolean
            Get
                ' Both row and column visibility are evaluated; a hidden row or a hidden column
                ' hides the cell. A row or column without settings is visible.
                Return (m_clsOwnerGrid.Rows.Rows2(Me.m_intRow) Is Nothing OrElse m_clsOwnerGrid.Rows.Rows2(Me.m_intRow).Visible) And _
                       (m_clsOwnerGrid.Cols.Cols2(Me.m_intCol) Is Nothing OrElse m_clsOwnerGrid.Cols.Cols2(Me.m_intCol).Visible)
            End Get
        End Property

        ''' <summary>
        ''' DataText and Visible both look up row settings by this index, so the value decides which
        ''' RowData applies to the cell.
        ''' </summary>
        <Description("行配列位置情報を取得します。※参照のみ")> _
        Public ReadOnly Property Row() As Integer
            Get
                Return m_intRow
            End Get
        End Property
        ''' <summary>
        ''' Friend setter lets grid code in the same assembly move the cell to another row index; no
        ''' redraw happens on assignment.
        ''' </summary>
        <Description("行配列位置情報を取得します。")> _
        Friend Property Row2() As Integer
            Get
                Return m_intRow
            End Get
            Set(ByVal value As Integer)
                m_intRow = value
            End Set
        End Property

        <Description("列取得します。※参照のみ")> _
        Public ReadOnly Property Col() As Integer
            Get
                Return m_intCol
            End Get
        End Property
        ''' <summary>
        ''' Same as Row2, but for the column index used by Visible and DataText.
        ''' </summary>
        <Description("列配列位置情報を取得します。")> _
        Friend Property Col2() As Integer
            Get
                Return m_intCol
            End Get
            Set(ByVal value As Integer)
                m_intCol = value
            End Set
        End Property

        <Description("DataValue値に対するセル上の表示文字を返します。Style.PullDounList.DataSourceやStyle.Formatを適用した結果を返します。")> _
        Public ReadOnly Property DataText() As String
            Get
                ' Cells without an owner grid, and cells in the header rows or header columns,
                ' skip style resolution and return the raw value's ToString. An index of -1 means
                ' there is no header band. For example, HeaderBottomRowIndex 1 makes rows 0 and 1
                ' header rows.
                If m_clsOwnerGrid Is Nothing OrElse _
                    (m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex <> -1 AndAlso m_intRow <= m_clsOwnerGrid.m_clsRows.HeaderBottomRowIndex) OrElse _
                    (m_clsOwnerGrid.m_clsCols.HeaderRightColIndex <> -1 AndAlso m_intCol <= m_clsOwnerGrid.m_clsCols.HeaderRightColIndex) Then
                    If m_objDataValue Is Nothing Then Return String.Empty Else Return m_objDataValue.ToString
                End If

                'スタイル取得
                Dim ClsStyles(3) As FlickGrid.Style
                With m_clsOwnerGrid
                    ' Rows2 and Cols2 can return Nothing for rows or columns that have no
                    ' settings, and those slots then stay Nothing.
                    Dim clsRow As FlickGrid.RowData = .m_clsRows.Rows2(Me.m_intRow)
                    Dim clsCol As FlickGrid.ColData = .m_clsCols.Cols2(Me.m_intCol)
                    ' Slot 0 has the highest priority. Each setting below takes the first slot
                    ' that has a value for it. The DefaultStyle is always the last slot, as every
                    ' order name ends in _Def.
                    ClsStyles(3) = .m_clsDefaultStyle
                    ' A RowData or ColData whose Style is Nothing also leaves its slot Nothing. An
                    ' order value outside the six cases leaves slots 0 to 2 empty, so only the
                    ' default style applies.
                    Select Case .m_enmCellStyleOrder
                        Case enmStyleOrder.Cell_Row_Col_Def
                            If Not m_clsStyle Is Nothing Then ClsStyles(0) = m_clsStyle
                            If Not clsRow Is Nothing Then ClsStyles(1) = clsRow.Style
                            If Not clsCol Is Nothing Then ClsStyles(2) = clsCol.Style
                        Case enmStyleOrder.Cell_Col_Row_Def
                            If Not m_clsStyle Is Nothing Then ClsStyles(0) = m_clsStyle
                            If Not clsCol Is Nothing Then ClsStyles(1) = clsCol.Style
                            If Not clsRow Is Nothing Then ClsStyles(2) = clsRow.Style
                        Case enmStyleOrder.Row_Col_Cell_Def
                            If Not clsRow Is Nothing Then ClsStyles(0) = clsRow.Style
                            If Not clsCol Is Nothing Then ClsStyles(1) = clsCol.Style
                            If Not m_clsStyle Is Nothing Then ClsStyles(2) = m_clsStyle
                        Case enmStyleOrder.Row_Cell_Col_Def
                            If Not clsRow Is Nothing Then ClsStyles(0) = clsRow.Style
                            If Not m_clsStyle Is Nothing Then ClsStyles(1) = m_clsStyle
                            If Not clsCol Is Nothing Then ClsStyles(2) = clsCol.Style
                        Case enmStyleOrder.Col_Row_Cell_Def
                            If Not clsCol Is Nothing Then ClsStyles(0) = clsCol.Style
                            If Not clsRow Is Nothing Then ClsStyles(1) = clsRow.Style
                            If Not m_clsStyle Is Nothing Then ClsStyles(2) = m_clsStyle
                        Case enmStyleOrder.Col_Cell_Row_Def
                            If Not clsCol Is Nothing Then ClsStyles(0) = clsCol.Style
                            If Not m_clsStyle Is Nothing Then ClsStyles(1) = m_clsStyle
                            If Not clsRow Is Nothing Then ClsStyles(2) = clsRow.Style
                    End Select
                End With

                '入力コントロールタイプ
                Dim enmInputControlType As FlickGrid.enmInputControlType = FlickGrid.enmInputControlType.None
                ' The first slot whose type is not None wins. For example, under Cell_Row_Col_Def
                ' a cell style of CheckBox beats a row style of Text, and the string is empty.
                If Not ClsStyles(0) Is Nothing AndAlso ClsStyles(0).InputControlType <> FlickGrid.enmInputControlType.None Then
                    enmInputControlType = ClsStyles(0).InputControlType
                ElseIf Not ClsStyles(1) Is Nothing AndAlso ClsStyles(1).InputControlType <> FlickGrid.enmInputControlType.None Then
                    enmInputControlType = ClsStyles(1).InputControlType
                ElseIf Not ClsStyles(2) Is Nothing AndAlso ClsStyles(2).InputControlType <> FlickGrid.enmInputControlType.None Then
                    enmInputControlType = ClsStyles(2).InputControlType
                ElseIf Not ClsStyles(3) Is Nothing Then
                    enmInputControlType = ClsStyles(3).InputControlType
                End If

                'チェックボックスタイプはString.Emptyを強制返却
                If enmInputControlType = FlickGrid.enmInputControlType.CheckBox Then
                    Return String.Empty
                ElseIf enmInputControlType = FlickGrid.enmInputControlType.CheckBoxEx Then
                    ' With CheckBoxEx a Boolean value is the check state and shows no text. Any
                    ' other value is shown with ToString, without Format or pull-down lookup.
                    If m_objDataValue Is Nothing OrElse TypeOf m_objDataValue Is Boolean Then Return String.Empty Else Return m_objDataValue.ToString
                End If

                'プルダウンリスト取得＆処理
                Dim clsPullDownList As FlickGrid.PullDownList = Nothing
                ' Only the list object has to be non-Nothing to win. A winning list whose
                ' DataSource is Nothing still ends the search and leads to plain formatting below.
                If Not ClsStyles(0) Is Nothing AndAlso Not ClsStyles(0).PullDownList Is Nothing Then
                    clsPullDownList = ClsStyles(0).PullDownList
                ElseIf Not ClsStyles(1) Is Nothing AndAlso Not ClsStyles(1).PullDownList Is Nothing Then
                    clsPullDownList = ClsStyles(1).PullDownList
                ElseIf Not ClsStyles(2) Is Nothing AndAlso Not ClsStyles(2).PullDownList Is Nothing Then
                    clsPullDownList = ClsStyles(2).PullDownList
                ElseIf Not ClsStyles(3) Is Nothing Then
                    clsPullDownList = ClsStyles(3).PullDownList
                End If

                '表示指定書式取得
                Dim strFormat As String = String.Empty
                ' VB string comparison treats Nothing as equal to String.Empty, so a Format of
                ' Nothing counts as unset. Unlike the other settings, the default slot also needs
                ' a non-empty Format here.
                If Not ClsStyles(0) Is Nothing AndAlso ClsStyles(0).Format <> String.Empty Then
                    strFormat = ClsStyles(0).Format
                ElseIf Not ClsStyles(1) Is Nothing AndAlso ClsStyles(1).Format <> String.Empty Then
                    strFormat = ClsStyles(1).Format
                ElseIf Not ClsStyles(2) Is Nothing AndAlso ClsStyles(2).Format <> String.Empty Then
                    strFormat = ClsStyles(2).Format
                ElseIf Not ClsStyles(3) Is Nothing AndAlso ClsStyles(3).Format <> String.Empty Then
                    strFormat = ClsStyles(3).Format
                End If
                If strFormat <> String.Empty Then
                    ' Turns the style format into a composite format item. For example, "#,##0"
                    ' becomes "{0:#,##0}", so the value 1234 shows as "1,234".
                    strFormat = String.Concat("{0:", strFormat, "}")
                End If

                ' Without a usable list source, the display comes from DataValue; DataItem is
                ' ignored.
                If (clsPullDownList Is Nothing OrElse clsPullDownList.DataSource Is Nothing) Then
                    'プルダウンリストスタイルがないか、設定されていない場合
                    If m_objDataValue Is Nothing Then Return String.Empty
                    If strFormat <> String.Empty Then
                        '指定書式のある場合
                        Return String.Format(strFormat, m_objDataValue)
                    Else
                        '指定書式のない場合
                        Return m_objDataValue.ToString
                    End If
                Else
                    'プルダウンリストスタイルがある場合
                    If TypeOf clsPullDownList.DataSource Is DataTable Then
                        'プルダウンソースがDataTableの場合
                        If m_objDataItem Is Nothing Then Return String.Empty
                        ' With a DataTable source the text comes from DataItem, which must be a
                        ' DataRow or DirectCast throws InvalidCastException; DataValue is not used
                        ' here.
                        Dim dtDataTable As DataTable = DirectCast(clsPullDownList.DataSource, DataTable)
                        ' The DataColumnCollection name indexer returns Nothing for an unknown
                        ' DisplayMember, and that case gives an empty string.
                        Dim clmDataColumn As DataColumn = dtDataTable.Columns(clsPullDownList.DisplayMember)
                        If clmDataColumn Is Nothing Then Return String.Empty

                        ' A DBNull field formats or converts to an empty string.
                        If strFormat <> String.Empty Then
                            '指定書式のある場合
                            Return String.Format(strFormat, DirectCast(m_objDataItem, DataRow)(clmDataColumn))
                        Else
                            '指定書式のない場合
                            Return DirectCast(m_objDataItem, DataRow)(clmDataColumn).ToString
                        End If
                    Else
                        'プルダウンソースがDataTable以外の場合
                        If m_objDataItem Is Nothing Then Return String.Empty
                        ' For any other source, reflection reads the public property named
                        ' DisplayMember on DataItem's runtime type. If that type has no such
                        ' property, the result is empty.
                        Dim prpPropertyInfo As PropertyInfo = m_objDataItem.GetType.GetProperty(clsPullDownList.DisplayMember)
                        If prpPropertyInfo Is Nothing Then Return String.Empty

                        If strFormat <> String.Empty Then
                            '指定書式のある場合
                            Return String.Format(strFormat, prpPropertyInfo.GetValue(m_objDataItem, Nothing))
                        Else
                            '指定書式のない場合（Nothingは空文字列）
                            Return Convert.ToString(prpPropertyInfo.GetValue(m_objDataItem, Nothing))
                        End If
                    End If
                End If

            End Get
        End Property

        <Description("セル内部値を設定/取得します。")> _
        Public Property DataValue() As Object
            Get
                Return m_objDataValue
            End Get
            Set(ByVal Value As Object)
                ' Is compares references, so re-assigning the same object does nothing: no event
                ' and no DrawGrid call. Two boxed copies of an equal value are different objects
                ' and still go through the event.
                If Value Is m_objDataValue Then Exit Property
                ' The event is raised before the value is stored, so handlers see the old
                ' DataValue on the cell and the new one in NewValue.
                Dim EventArgs As FlickGridEventArgs = New FlickGridEventArgs(m_intRow, m_intCol, m_objDataValue, Value, FlickGrid.FlickGridEventArgs.enmEventType.Change_Cell_DataValue)
                m_clsOwnerGrid.Event_CellDataValueChange(m_clsOwnerGrid, EventArgs)
                ' A handler that sets Cancel keeps the old value, and DrawGrid is not called.
                If EventArgs.Cancel Then Exit Property

                m_objDataValue = Value
                MeRedraw()
            End Set
        End Property

        <Description("入力コントロールの種類がプルダウンリスト時にセル選択アイテムを設定/取得します。")> _
        Public Property DataItem() As Object
            Get
                Return m_objDataItem
            End Get
            Set(ByVal Value As Object)
                ' No change event and no cancel here. DataText reads DataItem only when a
                ' pull-down list with a DataSource is resolved.
                m_objDataItem = Value
                MeRedraw()
            End Set
        End Property

        <Description("セル前景イメージを設定/取得します。")> _
        Public Property ForeImage() As System.Drawing.Image
            Get
                ' When a transparent colour was set at assignment, this returns the cell's
                ' transparent copy, not the image that was passed in.
                Return m_imgForeImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                ' A copy the cell made for the image it replaces is its own and is disposed.
                If m_blnForeImageCopy AndAlso Value IsNot m_imgForeImage Then m_imgForeImage.Dispose()
                m_blnForeImageCopy = False
                ' A colour other than Color.Empty on the grid's cells makes the cell build a new
                ' Bitmap and make that colour transparent. The caller's image is left unchanged,
                ' and the flag marks the copy as owned by the cell.
                If Not Value Is Nothing Then
                    If Not m_clsOwnerGrid.Cells.ForeImageTranceparentColor.IsEmpty Then
                        Dim bmpBitmap As Bitmap = New Bitmap(Value)
                        bmpBitmap.MakeTransparent(m_clsOwnerGrid.Cells.ForeImageTranceparentColor)
                        Value = bmpBitmap
                        m_blnForeImageCopy = True
                    End If
                End If
                m_imgForeImage = Value
                MeRedraw()
            End Set
        End Property

        <Description("セル背景イメージを設定/取得します。")> _
        Public Property BackImage() As System.Drawing.Image
            Get
                Return m_imgBackImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                ' Background images are stored by reference. They are never copied or disposed by
                ' the cell.
                m_imgBackImage = Value
                MeRedraw()
            End Set
        End Property

        <Description("セル結合情報を設定/取得します。")> _
        Public Property MergeSize() As Address
            Get
                Return m_adrMergeSize
            End Get
            Set(ByVal Value As Address)
                ' Stored by reference. Changing Row or Col on this Address later does not call
                ' DrawGrid, because Address has no redraw hook; assign a new or cloned Address to
                ' get one.
                m_adrMergeSize = Value
                MeRedraw()
            End Set
        End Property

        ''' <summary>
        ''' Each CellData setter ends here, so n property assignments make n DrawGrid calls. A cell
        ''' with no owner grid only stores values.
        ''' </summary>
        Private Sub MeRedraw()
            If Not m_clsOwnerGrid Is Nothing Then m_clsOwnerGrid.DrawGrid()
        End Sub

    End Class
#End Region

#Region "Style class"
    ''' <summary>Styleスタイル設定クラス</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Style
        'フィールド変数宣言
        Private m_clsOwnerGrid As FlickGrid '本Styleを作成したグリッドオブジェクト
        ''' <summary>
        ''' Nothing on a structure gives its default value: Color.Empty for the colours and 0 for
        ''' the alignments. A style built without blnInitMember therefore starts with these values.
        ''' </summary>
        Private m_enmTextAlign As ContentAlignment = Nothing 'テキストの表示位置
        Private m_enmImageAlign As ContentAlignment = Nothing 'イメージの表示位置
        Private m_clrForeColor As Color = Nothing '文字色
        Private m_clrBackColor As Color = Nothing '背景色1
        Private m_clrBackColor2 As Color '背景色2
        Private m_clrGraphColor As Color '棒グラフの色
        Private m_enmGraphDirection As enmGraphDirection = enmGraphDirection.LeftToRight 'グラフ表示方向
        Private m_enmBackColorMode As LinearGradientMode = LinearGradientMode.Horizontal 'セル背景のグラデーション方向
        Private m_enmForeTxtImgWrap As FlickGrid.enmTextImageWrap = FlickGrid.enmTextImageWrap.MostText '前景時のテキスト及び画像の回り込み補正設定
        Private m_enmBackImgLayout As ImageLayout = ImageLayout.None '背景画像の表示形
        Private m_blnBackImgBorder As Boolean = False '背景画像の枠を描画するかの可否
        Private m_clrBackImgBorderColor As Color '背景画像の枠色
        Private m_enmInputControlType As FlickGrid.enmInputControlType = FlickGrid.enmInputControlType.None '入力コントロールの種類
        Private m_blnInputControlAllWaysDraw As Boolean = False '入力コントロールを常に描画するか
        Private m_clsPullDownList As PullDownList = Nothing 'プルダウンリストの設定
        Private m_strFormat As String = Nothing 'フォーマット

        ''' <summary>
        ''' Passing True gives a complete set of values (TopLeft alignment, black on white, no input
        ''' control). Passing False keeps the field initializers, which DataText treats as unset for
        ''' InputControlType and Format.
        ''' </summary>
        Public Sub New(ByVal OwnerGrid As FlickGrid, Optional ByVal blnInitMember As Boolean = False)
            '作成元のグリッドオブジェクトを取得
            m_clsOwnerGrid = OwnerGrid

            'コンストラクタでのフィールド値イニシャライズ
            If blnInitMember Then
                Me.m_enmTextAlign = ContentAlignment.TopLeft
                Me.m_enmImageAlign = ContentAlignment.TopLeft
                Me.m_clrForeColor = Color.Black
                Me.m_clrBackColor = Color.White
                Me.m_clrBackColor2 = Nothing
                Me.m_clrGraphColor = Nothing
                Me.m_enmGraphDirection = FlickGrid.enmGraphDirection.LeftToRight
                Me.m_enmBackColorMode = LinearGradientMode.Horizontal
                Me.m_enmForeTxtImgWrap = FlickGrid.enmTextImageWrap.MostText
                Me.m_enmBackImgLayout = ImageLayout.None
                Me.m_blnBackImgBorder = False
                Me.m_clrBackImgBorderColor = Nothing
                Me.m_enmInputControlType = FlickGrid.enmInputControlType.None
                Me.m_blnInputControlAllWaysDraw = False
                If Not m_clsPullDownList Is Nothing Then m_clsPullDownList.Dispose()
                m_clsPullDownList = Nothing
                m_strFormat = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Shallow copy onto Style. The target also takes this style's owner grid and shares the
        ''' same PullDownList object. Every setting is copied. No redraw happens.
        ''' </summary>
        Public Sub CopyTo(ByVal Style As Style)
            ' The owner grid is copied too, so later setter calls on the target call DrawGrid on
            ' the source style's grid.
            Style.m_clsOwnerGrid = Me.m_clsOwnerGrid
            Style.m_enmTextAlign = Me.m_enmTextAlign
            Style.m_enmImageAlign = Me.m_enmImageAlign
            Style.m_clrForeColor = Me.m_clrForeColor
            Style.m_clrBackColor = Me.m_clrBackColor
            Style.m_clrBackColor2 = Me.m_clrBackColor2
            Style.m_clrGraphColor = Me.m_clrGraphColor
            Style.m_enmGraphDirection = Me.m_enmGraphDirection
            Style.m_enmBackColorMode = Me.m_enmBackColorMode
            Style.m_enmForeTxtImgWrap = Me.m_enmForeTxtImgWrap
            Style.m_enmBackImgLayout = Me.m_enmBackImgLayout
            Style.m_blnBackImgBorder = Me.m_blnBackImgBorder
            Style.m_clrBackImgBorderColor = Me.m_clrBackImgBorderColor
            Style.m_enmInputControlType = Me.m_enmInputControlType
            Style.m_blnInputControlAllWaysDraw = Me.m_blnInputControlAllWaysDraw
            ' Because the list object is shared, calling Dispose on it through either style clears
            ' DataSource and the member names for both styles.
            Style.m_clsPullDownList = Me.m_clsPullDownList
            Style.m_strFormat = Me.m_strFormat
        End Sub

#Region "テキスト"
        <DefaultValue(CType(ContentAlignment.TopLeft, Integer))> _
        <Description("テキスト表示位置を設定/取得します。")> _
        Public Property TextAlign() As ContentAlignment
            Get
                Return m_enmTextAlign
            End Get
            Set(ByVal Value As ContentAlignment)
                ' Style setters store the value without comparing it to the old one, so assigning
                ' the current value still calls DrawGrid.
                m_enmTextAlign = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(CType(ContentAlignment.TopLeft, Integer))> _
        <Description("イメージ表示位置を設定/取得します。")> _
        Public Property ImageAlign() As ContentAlignment
            Get
                Return m_enmImageAlign
            End Get
            Set(ByVal Value As ContentAlignment)
                m_enmImageAlign = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(GetType(Color), "Black")> _
        <Description("前景色を設定/取得します。")> _
        Public Property ForeColor() As Color
            Get
                Return m_clrForeColor
            End Get
            Set(ByVal Value As Color)
                m_clrForeColor = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(GetType(Color), "White")> _
        <Description("単色時又はグラデーション時の背景色を設定/取得します。")> _
        Public Property BackColor() As Color
            Get
                Return m_clrBackColor
            End Get
            Set(ByVal Value As Color)
                m_clrBackColor = Value
                MeRedraw()
            End Set
        End Property

        <Description("グラデーション時の背景色2を設定/取得します。単色にする場合は無指定にします。")> _
        Public Property BackColor2() As Color
            Get
                Return m_clrBackColor2
            End Get
            Set(ByVal Value As Color)
                m_clrBackColor2 = Value
                MeRedraw()
            End Set
        End Property

        <Description("グラフ表示する場合の棒グラフ色を設定/取得します。")> _
        Public Property GraphColor() As Color
            Get
                Return m_clrGraphColor
            End Get
            Set(ByVal Value As Color)
                m_clrGraphColor = Value
                MeRedraw()
            End Set
        End Property

        <Description("グラフ表示する場合の方向を設定/取得します。")> _
        Public Property GraphDirection() As enmGraphDirection
            Get
                Return m_enmGraphDirection
            End Get
            Set(ByVal Value As enmGraphDirection)
                m_enmGraphDirection = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(0)> _
        <Description("背景色のグラデーション方法を設定/取得します。")> _
        Public Property BackColorMode() As LinearGradientMode
            Get
                Return m_enmBackColorMode
            End Get
            Set(ByVal Value As LinearGradientMode)
                m_enmBackColorMode = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(1)> _
        <Description("セル前景にイメージとテキストの両方が配置される場合のそれぞれのAlign適用後の回り込み補正を設定/取得します。MostText,MostImage以外の指定はイメージとテキストのAlign設定が同じ場合にのみ適用されます。")> _
        Public Property ForeTxtImgWrap() As enmTextImageWrap
            Get
                Return m_enmForeTxtImgWrap
            End Get
            Set(ByVal Value As enmTextImageWrap)
                m_enmForeTxtImgWrap = Value
                MeRedraw()
            End Set
        End Property

#End Region

#Region "背景画像"
        <DefaultValue(0)> _
        <Description("セル背景のイメージ配置方法を設定/取得します。")> _
        Public Property BackImgLayout() As ImageLayout
            Get
                Return m_enmBackImgLayout
            End Get
            Set(ByVal Value As ImageLayout)
                m_enmBackImgLayout = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(False)> _
        <Description("セル背景のイメージ枠を設定/取得します。")> _
        Public Property BackImgBorder() As Boolean
            Get
                Return m_blnBackImgBorder
            End Get
            Set(ByVal Value As Boolean)
                m_blnBackImgBorder = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(GetType(Color), "LightGray")> _
        <Description("セル背景のイメージ枠の線色を設定/取得します。")> _
        Public Property BackImgBorderColor() As Color
            Get
                Return m_clrBackImgBorderColor
            End Get
            Set(ByVal Value As Color)
                m_clrBackImgBorderColor = Value
                MeRedraw()
            End Set
        End Property
#End Region

#Region "入力コントロール"
        ''' <summary>
        ''' In DataText, None in a cell, row or column style defers to the next slot, but in the
        ''' default style it is final.
        ''' </summary>
        <DefaultValue(0)> _
        <Description("入力コントロールの種類を設定/取得します。")> _
        Public Property InputControlType() As FlickGrid.enmInputControlType
            Get
                Return m_enmInputControlType
            End Get
            Set(ByVal Value As FlickGrid.enmInputControlType)
                m_enmInputControlType = Value
                MeRedraw()
            End Set
        End Property

        <DefaultValue(0)> _
        <Description("入力コントロールを常に描画するか設定/取得します。False時はアクティブの時のみ描画します。")> _
        Public Property InputControlAllWaysDraw() As Boolean
            Get
                Return m_blnInputControlAllWaysDraw
            End Get
            Set(ByVal Value As Boolean)
                m_blnInputControlAllWaysDraw = Value
                MeRedraw()
            End Set
        End Property
#End Region

#Region "プルダウンリスト"
        <DefaultValue(0)> _
        <Description("セル表示の表示パターンがプルダウンリスト時の内容を設定/取得します。")> _
        Public Property PullDownList() As PullDownList
            Get
                Return m_clsPullDownList
            End Get
            Set(ByVal Value As PullDownList)
                ' The previous list is replaced without being disposed, which matters because
                ' CopyTo can share one list between styles.
                m_clsPullDownList = Value
                MeRedraw()
            End Set
        End Property
#End Region

#Region "表示形式"
        <DefaultValue(0)> _
        <Description("セル表示の表示パターンがText型、日付時刻型の式の表示書式を設定/取得します。")> _
        Public Property Format() As String
            Get
                Return m_strFormat
            End Get
            Set(ByVal Value As String)
                ' Nothing or an empty string means no formatting. Any other value is wrapped as
                ' "{0:" + value + "}" by DataText and passed to String.Format.
                m_strFormat = Value
                MeRedraw()
            End Set
        End Property
#End Region

        Private Sub MeRedraw()
            ' Same pattern as CellData: a style without an owner grid only stores values.
            If Not m_clsOwnerGrid Is Nothing Then m_clsOwnerGrid.DrawGrid()
        End Sub
    End Class
#End Region

#Region "PullDownList"
    ''' <summary>
    ''' Pairs a list source with the member names used for display and value. DataText looks up
    ''' DisplayMember as a column name for a DataTable source, and as a property name on DataItem
    ''' for other sources. The values are fixed at construction; only Dispose changes them.
    ''' </summary>
    Public Class PullDownList
        Implements IDisposable

        Private m_objDataSource As Object = Nothing
        Private m_strDisplayMember As String = Nothing
        Private m_strValueMember As String = Nothing

        Public Sub New(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String)
            m_objDataSource = DataSource
            m_strDisplayMember = DisplayMember
            m_strValueMember = ValueMember
        End Sub

        Public ReadOnly Property DataSource() As Object
            Get
                Return m_objDataSource
            End Get
        End Property

        Public ReadOnly Property DisplayMember() As String
            Get
                Return m_strDisplayMember
            End Get
        End Property

        Public ReadOnly Property ValueMember() As String
            Get
                Return m_strValueMember
            End Get
        End Property

        ''' <summary>
        ''' Only drops references; the DataSource object itself is not disposed. Afterwards
        ''' DataSource is Nothing, so DataText falls back to plain value formatting for styles that
        ''' use this list.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_strDisplayMember = Nothing
            m_strValueMember = Nothing
            m_objDataSource = Nothing

            System.GC.SuppressFinalize(Me)
        End Sub
    End Class
#End Region

#Region "Address"
    ''' <summary>行列位置指定クラス</summary>
    Public Class Address
        Implements IEquatable(Of Address)
        Implements IComparable

        ''' <summary>
        ''' Row and Col are mutable. The grid's own uses rely on Clone when an independent copy is
        ''' needed.
        ''' </summary>
        Private m_intRow As Integer
        Private m_intCol As Integer

        Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
            m_intRow = Row
            m_intCol = Col
        End Sub

        Public Property Row() As Integer
            Get
                Return m_intRow
            End Get
            Set(ByVal Value As Integer)
                m_intRow = Value
            End Set
        End Property

        Public Property Col() As Integer
            Get
                Return m_intCol
            End Get
            Set(ByVal Value As Integer)
                m_intCol = Value
            End Set
        End Property

        ''' <summary>
        ''' Orders column-major: Col is compared first and Row only breaks ties. For example, Row 5
        ''' Col 1 sorts before Row 0 Col 2. A Nothing argument counts as smaller, so this instance
        ''' compares greater.
        ''' </summary>
        Public Function CompareTo(ByVal obj As [Object]) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then Return 1

            ' The check requires the exact same runtime type, so an instance of a derived type
            ' also raises ArgumentException.
            If Not Me.[GetType]() Is obj.[GetType]() Then
                Throw New ArgumentException("別の型とは比較できません。", "obj")
            End If

            Dim adrCast As Address = CType(obj, Address)

            If Me.Col < adrCast.Col Then
                Return -1
            End If
            If Me.Col > adrCast.Col Then
                Return 1
            End If
            If Me.Row < adrCast.Row Then
                Return -1
            End If
            If Me.Row > adrCast.Row Then
                Return 1
            End If
            Return 0
        End Function

        Public Overloads Function Equals(ByVal obj As Address) As Boolean Implements IEquatable(Of Address).Equals
            If obj Is Nothing Then
                Return False
            End If

            ' Value equality on both coordinates; the reference identity of the two objects does
            ' not matter.
            If Me.Col <> obj.Col OrElse Me.Row <> obj.Row Then
                Return False
            End If

            Return True
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The exact-type check matches CompareTo, so a derived-type instance is never equal to
            ' a plain Address.
            If obj Is Nothing OrElse Not Me.[GetType]() Is obj.[GetType]() Then
                Return False
            End If

            Return Me.Equals(CType(obj, Address))
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the text "Col-Row"; for example, Row 3 Col 7 hashes "7-3". Equal addresses
            ' build equal strings, which keeps the hash consistent with Equals. Changing Row or
            ' Col while the address is a key in a hashed collection makes later lookups miss it.
            Return (Me.Col.ToString() + "-" + Row.ToString()).GetHashCode()
        End Function

        Public Function Clone() As Address
            ' A new object with the same coordinates, so changing the copy leaves the original
            ' untouched.
            Return New Address(m_intRow, m_intCol)
        End Function
    End Class
#End Region

#Region "FlickGridEventArgs"
    ''' <summary>
    ''' Public fields are shared by every delegate below, and EventType says which change occurred.
    ''' Cancel starts False. The CellData.DataValue setter reads it after the handler returns and
    ''' keeps the old value when it is True.
    ''' </summary>
    Public Class FlickGridEventArgs
        Public Row As Integer
        Public Col As Integer
        Public OldValue As Object
        Public NewValue As Object
        Public Cancel As Boolean
        Public EventType As enmEventType

        Public Sub New(ByVal pRow As Integer, ByVal pCol As Integer, ByVal pOldValue As Object, ByVal pNewValue As Object, ByVal pEventType As enmEventType)
            Row = pRow
            Col = pCol
            OldValue = pOldValue
            NewValue = pNewValue
            EventType = pEventType
        End Sub

        ''' <summary>
        ''' Values are explicit so that the numbers stay fixed if members are reordered.
        ''' CellData.DataValue sends Change_Cell_DataValue.
        ''' </summary>
        Public Enum enmEventType As Integer
            None = 0
            Remove_Row = 1
            Insert_Row = 2
            Remove_Col = 3
            Insert_Col = 4
            Change_Row_MaxIndex = 5
            Change_Col_MaxIndex = 6
            Change_Row_Height = 7
            Change_Col_Width = 8
            Change_Cell_DataValue = 9
            Change_ActiveAndSelectCell = 10
            Change_SelectCell = 11
            MouceLeftButtonSingleClick = 12
            MouceLeftButtonDoubleClick = 13
            AutoAddBegin = 14
            AutoAddAfter = 15
            AutoRemoveBegin = 16
        End Enum
    End Class
#End Region

#Region "SelectedCell"
    ''' <summary>
    ''' Holds the selected addresses; changing the list does not call DrawGrid. The Cells setter may
    ''' replace the list with another list or with Nothing, which the corner properties treat as no
    ''' selection.
    ''' </summary>
    Public Class SelectedCell
        Private m_clsOwnerGrid As FlickGrid
        Private m_lstSelectedCells As New List(Of Address)

        Public Sub New(ByVal OwnerGrid As FlickGrid)
            'オーナーグリッドオブジェクト連結
            m_clsOwnerGrid = OwnerGrid
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Address
            Get
                ' Index must be within the list, or List.Item throws ArgumentOutOfRangeException.
                Return m_lstSelectedCells.Item(Index)
            End Get
        End Property

        Public Property Cells() As List(Of Address)
            Get
                Return m_lstSelectedCells
            End Get
            Set(ByVal value As List(Of Address))
                m_lstSelectedCells = value
            End Set
        End Property

        ''' <summary>
        ''' Row and column minimums are taken separately, so the corner need not be a selected
        ''' address itself. For example, selections (Row 2, Col 5) and (Row 4, Col 1) give (Row 2,
        ''' Col 1).
        ''' </summary>
        Public ReadOnly Property LeftTopAddress() As Address
            Get
                If m_lstSelectedCells Is Nothing OrElse m_lstSelectedCells.Count = 0 Then
                    'セル選択が無い場合Nothingを返す
                    Return Nothing
                End If

                'セル選択ありの場合
                'まず初期値に最大位置を設定する
                Dim adrLeftTop As New Address(m_clsOwnerGrid.m_clsRows.MaxIndex, m_clsOwnerGrid.m_clsCols.MaxIndex)

                ' The search starts at the grid's MaxIndex values so that any selected coordinate
                ' at or below them lowers the result.
                For Each adr As Address In m_lstSelectedCells
                    If adrLeftTop.Row > adr.Row Then adrLeftTop.Row = adr.Row
                    If adrLeftTop.Col > adr.Col Then adrLeftTop.Col = adr.Col
                Next

                ' A minimum of -1 is replaced by the lowest-index visible row; a row with no
                ' RowData counts as visible. For example, with row 0 hidden and row 1 without
                ' settings, the result row is 1.
                If adrLeftTop.Row = -1 Then
                    '行位置が-1の場合Rowの画面表示されている位置を最小にする
                    Dim intRow As Integer
                    For intRow = 0 To m_clsOwnerGrid.m_clsRows.MaxIndex
                        Dim clsRow As FlickGrid.RowData = m_clsOwnerGrid.m_clsRows.Rows2(intRow)
                        If clsRow Is Nothing OrElse clsRow.Visible Then
                            adrLeftTop.Row = intRow
                            Exit For
                        End If
                    Next
                End If

                If adrLeftTop.Col = -1 Then
                    '列位置が-1の場合Colの画面表示されている位置を最小にする
                    Dim intCol As Integer
                    For intCol = 0 To m_clsOwnerGrid.m_clsCols.MaxIndex
                        Dim clsCol As FlickGrid.ColData = m_clsOwnerGrid.m_clsCols.Cols2(intCol)
                        If clsCol Is Nothing OrElse clsCol.Visible Then
                            adrLeftTop.Col = intCol
                            Exit For
                        End If
                    Next
                End If

                ' Nothing is also returned when no row or column is visible, or when MaxIndex is
                ' -1 so the loop never runs.
                If adrLeftTop.Row = -1 OrElse adrLeftTop.Col = -1 Then
                    Return Nothing
                Else
                    Return adrLeftTop
                End If
            End Get
        End Property

        ''' <summary>
        ''' The counterpart of LeftTopAddress with maximums. For the same selections (Row 2, Col 5)
        ''' and (Row 4, Col 1), the result is (Row 4, Col 5).
        ''' </summary>
        Public ReadOnly Property RightBottomAddress() As Address
            Get
                If m_lstSelectedCells Is Nothing OrElse m_lstSelectedCells.Count = 0 Then
                    'セル選択が無い場合Nothingを返す
                    Return Nothing
                End If

                'セル選択ありの場合
                'まず初期値に最小初期値を設定する
                Dim adrRightBottom As New Address(-1, -1)

                ' The search starts at -1, so the result stays -1 only when every address has -1
                ' or less in that coordinate.
                For Each adr As Address In m_lstSelectedCells
                    If adrRightBottom.Row < adr.Row Then adrRightBottom.Row = adr.Row
                    If adrRightBottom.Col < adr.Col Then adrRightBottom.Col = adr.Col
                Next

                If adrRightBottom.Row = -1 Then
                    '行位置がすべて-1の場合Rowの画面表示されている位置を最大Rowにする
                    Dim intRow As Integer
                    ' Scans down from MaxIndex, so the highest-index visible row replaces -1; a
                    ' row without RowData counts as visible.
                    For intRow = m_clsOwnerGrid.m_clsRows.MaxIndex To 0 Step -1
                        Dim clsRow As FlickGrid.RowData = m_clsOwnerGrid.m_clsRows.Rows2(intRow)
                        If clsRow Is Nothing OrElse clsRow.Visible Then
                            adrRightBottom.Row = intRow
                            Exit For
                        End If
                    Next
                End If

                If adrRightBottom.Col = -1 Then
                    '列位置がすべて-1の場合Colの画面表示されている位置を最大Colにする
                    Dim intCol As Integer
                    For intCol = m_clsOwnerGrid.m_clsCols.MaxIndex To 0 Step -1
                        Dim clsCol As FlickGrid.ColData = m_clsOwnerGrid.m_clsCols.Cols2(intCol)
                        If clsCol Is Nothing OrElse clsCol.Visible Then
                            adrRightBottom.Col = intCol
                            Exit For
                        End If
                    Next
                End If

                ' Nothing when no visible row or column exists to stand in for -1.
                If adrRightBottom.Row = -1 OrElse adrRightBottom.Col = -1 Then
                    Return Nothing
                Else
                    Return adrRightBottom
                End If
            End Get
        End Property
    End Class

#End Region

#Region "イベントデリゲート"
    ''' <summary>
    ''' Takes only the sender, unlike the event handler delegates below.
    ''' </summary>
    Public Delegate Sub CallThTimerTick_Delegate(ByVal sender As Object)

    ''' <summary>
    ''' Each of these delegates has the same (sender, FlickGridEventArgs) signature; the EventType
    ''' field in the arguments tells which change is reported.
    ''' </summary>
    Public Delegate Sub CellPreviewKeyDownEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub CellAutoAddEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub CellAutoRemoveEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub RowColResizeEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub RowColMaxIndexChangeEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub CellMouceClickEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub SelectCellChangeEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
    Public Delegate Sub CellDataValueChangeEventHandler(ByVal sender As Object, ByVal e As FlickGridEventArgs)
#End Region

End Class
