' Implements a WinForms user control that draws a cell grid from three stores of rows, columns and
' cells, with an active cell, a selection, shared brushes and a default style that its properties
' expose. Almost every property setter and editing method ends by calling DrawGrid, so the picture
' follows each change. Batch edits such as Clear, Clean and DelMergeFromDiff bracket their work
' with a private suspend flag that is kept apart from the public SuspendLayout flag, so a caller's
' own suspend can span them. Merged areas live in each cell's MergeSize: AddMergeFromDiff gives
' the top-left cell the positive row and column span and every other covered cell a non-positive
' offset back to it.
Option Strict On
Option Explicit On

Imports System.Threading
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FlickGrid
    Inherits System.Windows.Forms.UserControl

#Region "イベント"
    ''' <summary>
    ''' Public notifications for clicks, row/column count and size changes, value and selection
    ''' changes, key preview and automatic cell add/remove; subscribers attach through the listed
    ''' delegate types.
    ''' </summary>
    Public Event CellMouceClick As CellMouceClickEventHandler
    Public Event RowColMaxIndexChange As RowColMaxIndexChangeEventHandler
    Public Event RowColResize As RowColResizeEventHandler
    Public Event CellDataValueChange As CellDataValueChangeEventHandler
    Public Event SelectCellChange As SelectCellChangeEventHandler
    Public Event CellPreviewKeyDown As CellPreviewKeyDownEventHandler
    Public Event CellAutoAdd As CellAutoAddEventHandler
    Public Event CellAutoRemove As CellAutoRemoveEventHandler

#End Region '############################################################################

#Region "プロパティ メンバー変数"

    Dim m_blnDebugMode As Boolean = False
    Dim m_blnStartedTextEditorWithSingleClick As Boolean = False
    Dim m_blnFlickScroll As Boolean = False
    Dim m_blnScrollBar As Boolean = False
    Dim m_enmCellStyleOrder As enmStyleOrder = enmStyleOrder.Cell_Col_Row_Def
    ''' <summary>
    ''' Created with the grid as owner during field initialization, before the constructor runs
    ''' InitializeComponent; DefaultStyle can replace it with another instance.
    ''' </summary>
    Dim m_clsDefaultStyle As New Style(Me, True)
    ''' <summary>
    ''' The three brushes are created once; the color properties change their Color in place instead
    ''' of making new brushes, so any holder of a brush sees the new color.
    ''' </summary>
    Dim m_blsGridBackColor As New SolidBrush(Color.DarkGray)
    Dim m_enmSelectedMode As enmSelectedMode = enmSelectedMode.None
    Dim m_clsSelectedCells As New SelectedCell(Me)
    ''' <summary>
    ''' Starts at row 0, column 0. ActiveCellAddress hands out this same instance, and Row/Col
    ''' mutate its fields in place.
    ''' </summary>
    Dim m_adrActiveCell As New Address(0, 0)
    Dim m_blsSelectedCellBackColor As New SolidBrush(Color.Navy)
    Dim m_blsSelectedCellForeColor As New SolidBrush(Color.White)
    Dim m_enmActiveCellDraw As enmActiveCellDraw = enmActiveCellDraw.None

    ''' <summary>
    ''' The row, column and cell stores each get the grid reference; Rows, Cols and Cells expose
    ''' them read-only, and their MaxIndex values bound the active-cell checks.
    ''' </summary>
    Dim m_clsRows As New RowBase(Me)
    Dim m_clsCols As New ColBase(Me)
    Dim m_clsCells As New CellBase(Me)

    ''' <summary>
    ''' Holds only the last value assigned; the DataSource setter calls SetDataSource to apply it.
    ''' </summary>
    Dim m_objDataSource As Object

    ''' <summary>
    ''' Backs the shadowed Cursor property; its setter writes only this field.
    ''' </summary>
    Dim m_clsCursor As Cursor = Cursors.Default

#End Region '############################################################################

#Region "レイアウト停止フラグ"

    ''' <summary>
    ''' Set by the public SuspendLayout; the second flag belongs to the internal batch methods. Base
    ''' layout stays suspended while either is True.
    ''' </summary>
    Dim m_blnSuspendLayouted As Boolean = False
    Dim m_blnSuspendLayouted2 As Boolean = False

#End Region '############################################################################

    Dim m_enmEditorStatus As enmEditorStatus
    Dim m_ctlEditor As Control
    Dim m_blnLostFocus As Boolean
    ''' <summary>
    ''' System.Threading.Timer runs its callback on a thread-pool thread, not the UI thread, so
    ''' ThTimer_Tick can be entered off the control's thread.
    ''' </summary>
    Dim timerDelegate As TimerCallback = New TimerCallback(AddressOf ThTimer_Tick)
    Dim ThTimer As System.Threading.Timer = Nothing
    Dim m_DownMouseLocation As Point
    Dim m_lastMousePosition As Point
    Dim m_mouseCapture As Boolean = False
    Dim m_dblOffsetXBk As Double = 0
    Dim m_dblOffsetYBk As Double = 0
    Dim m_intOffsetX As Integer = 0
    Dim m_intOffsetY As Integer = 0
    Dim m_objResizeRowCol As Object = Nothing
    Dim m_intAdjustX As Integer = 0
    Dim m_intAdjustY As Integer = 0
    Dim m_penSelectedCell As New Pen(Color.Black, 1)
    Dim m_Img As Bitmap
    Dim m_g As Graphics
    Dim wX As Integer
    Dim wY As Integer
    Dim wC As Integer
    Dim wR As Integer
    Dim wW As Integer
    Dim wH As Integer
    Dim wS As String
    Dim wAdr As Address
    Dim wSf As New StringFormat
    Dim wTxtA As ContentAlignment
    Dim wImgA As ContentAlignment
    Dim wWrap As enmTextImageWrap
    Dim wImg As Image
    Dim wRct As RectangleF
    Dim wRctCtl As Rectangle
    Dim wRatio As Double
    Dim wInpTp As enmInputControlType
    Dim wInpDr As Boolean
    Dim wRctFr As RectangleF
    Dim wRctBk As RectangleF
    Dim wRow As RowData
    Dim wCol As ColData
    Dim wCell As CellData
    Dim wRowColSizeChangeEventArgs As FlickGridEventArgs
    Dim CallThTimerTick As CallThTimerTick_Delegate = New CallThTimerTick_Delegate(AddressOf ThTimer_Tick)

    ''' <summary>
    ''' Field initializers, including those that pass Me to Style, SelectedCell and the row, column
    ''' and cell stores, run before this body, so those constructors see the grid before its scroll
    ''' bars and label exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' MeDispose runs only when disposing, as components are disposed; on the finalizer
            ' thread the grid's graphics are already gone. The Finally makes sure the base
            ' Dispose still runs if it throws.
            If disposing Then MeDispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(133, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 150)
        Me.VScrollBar1.TabIndex = 0
        Me.VScrollBar1.Visible = False
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 133)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(150, 17)
        Me.HScrollBar1.TabIndex = 1
        Me.HScrollBar1.Visible = False
        '
        'lbl2
        '
        Me.lbl2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl2.Location = New System.Drawing.Point(133, 133)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.Size = New System.Drawing.Size(17, 17)
        Me.lbl2.TabIndex = 2
        Me.lbl2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl2.Visible = False
        '
        'FlickGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbl2)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.DoubleBuffered = True
        Me.Name = "AGrid"
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Both scroll bars and the corner label start hidden at designer sizes; the ScrollBar setter
    ''' resizes and places them, and ScrollBarAutoVisible decides what shows.
    ''' </summary>
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents lbl2 As System.Windows.Forms.Label

#Region "基本"

    ''' <summary>
    ''' Shadows, not Overrides: only calls made through a FlickGrid-typed reference reach this; a
    ''' call through Control or UserControl goes straight to the base and leaves the flags alone.
    ''' Base layout is suspended only when both flags were False.
    ''' </summary>
    Public Shadows Sub SuspendLayout()
        If Not m_blnSuspendLayouted AndAlso Not m_blnSuspendLayouted2 Then MyBase.SuspendLayout()
        m_blnSuspendLayouted = True
    End Sub
    ''' <summary>
    ''' Both flags are Booleans, not counters: one resume clears any number of suspends of the same
    ''' kind. So base layout is suspended once, by whichever flag is set first.
    ''' </summary>
    Private Sub suspendLayout2()
        If Not m_blnSuspendLayouted AndAlso Not m_blnSuspendLayouted2 Then MyBase.SuspendLayout()
        m_blnSuspendLayouted2 = True
    End Sub
    ''' <summary>
    ''' Clears only the public flag. If an internal batch still holds the second flag, base layout
    ''' stays suspended and nothing is drawn here; ResumeLayout2 resumes it later. performLayout
    ''' defaults to False, unlike the base parameterless ResumeLayout, which performs layout.
    ''' </summary>
    Public Shadows Sub ResumeLayout(Optional performLayout As Boolean = False)
        m_blnSuspendLayouted = False
        If m_blnSuspendLayouted2 = False Then
            MyBase.ResumeLayout(performLayout)
            DrawGrid()
        End If
    End Sub
    ''' <summary>
    ''' Counterpart of suspendLayout2: resumes the base only when no public suspend is active, and
    ''' never draws, so each caller follows it with DrawGrid. Example: SuspendLayout, then Clear;
    ''' Clear's ResumeLayout2 sees the public flag, keeps base layout suspended, and Clear still
    ''' calls DrawGrid.
    ''' </summary>
    Private Sub ResumeLayout2(Optional performLayout As Boolean = False)
        m_blnSuspendLayouted2 = False
        If m_blnSuspendLayouted = False Then
            MyBase.ResumeLayout(performLayout)
        End If
    End Sub
    ''' <summary>
    ''' Shrinks the grid, then wipes what remains. With keepHeader and a header, MaxIndex drops to
    ''' the header's last index, e.g. HeaderBottomRowIndex 1 leaves rows 0 and 1; otherwise MaxIndex
    ''' becomes 0, leaving one row and one column.
    ''' </summary>
    Public Sub Clear(keepHeader As Boolean)

        suspendLayout2()
        If keepHeader = True AndAlso m_clsRows.HeaderBottomRowIndex <> -1 Then
            m_clsRows.MaxIndex = m_clsRows.HeaderBottomRowIndex
        Else
            m_clsRows.MaxIndex = 0
        End If
        ' The flag is a Boolean, so this second call changes nothing; the single ResumeLayout2
        ' below ends both.
        suspendLayout2()
        If keepHeader = True AndAlso m_clsCols.HeaderRightColIndex <> -1 Then
            m_clsCols.MaxIndex = m_clsCols.HeaderRightColIndex
        Else
            m_clsCols.MaxIndex = 0
        End If
        ' Clean still receives keepHeader, so the header rows and columns kept above are skipped
        ' when values, images, tags, merges, styles, visibility and sizes are reset.
        Clean(keepHeader, True, True, True, True, True, True, True, True, True, True)
        InitMostIndex()
        ResumeLayout2(False)
        DrawGrid()
    End Sub
    ''' <summary>
    ''' Resets every category: data values, fore and back images, tags, merges, cell/row/column
    ''' styles, visibility and sizes.
    ''' </summary>
    Public Sub Clean(keepHeader As Boolean)
        Clean(keepHeader, True, True, True, True, True, True, True, True, True, True)
    End Sub
    ''' <summary>
    ''' Ranges start just past the header when keepHeader is set and a header exists, and end at the
    ''' current MaxIndex, so the grid keeps its size. Example: HeaderBottomRowIndex 0 and
    ''' HeaderRightColIndex -1 give intSR 1 and intSC 0: row 0 is kept, and all columns plus the
    ''' cells from row 1 down are reset.
    ''' </summary>
    Public Sub Clean(keepHeader As Boolean, DataValue As Boolean, ForeImage As Boolean, BackImage As Boolean, Tag As Boolean, Merge As Boolean, StyleCell As Boolean, StyleRow As Boolean, StyleCol As Boolean, Visible As Boolean, Size As Boolean)
        Dim intSC As Integer
        Dim intSR As Integer

        If keepHeader = True AndAlso m_clsRows.HeaderBottomRowIndex <> -1 Then
            intSR = m_clsRows.HeaderBottomRowIndex + 1
        Else
            intSR = 0
        End If
        If keepHeader = True AndAlso m_clsCols.HeaderRightColIndex <> -1 Then
            intSC = m_clsCols.HeaderRightColIndex + 1
        Else
            intSC = 0
        End If

        suspendLayout2()

        ' The row and column stores take their own style flags while the cell store takes
        ' StyleCell, so row, column and cell styles can be reset independently.
        m_clsRows.Clean3(Tag, StyleRow, Visible, Size, intSR, m_clsRows.MaxIndex)
        m_clsCols.Clean3(Tag, StyleCol, Visible, Size, intSC, m_clsCols.MaxIndex)
        m_clsCells.Clean2(DataValue, ForeImage, BackImage, Tag, Merge, StyleCell, intSR, intSC, m_clsRows.MaxIndex, m_clsCols.MaxIndex)

        ResumeLayout2(False)
        DrawGrid()
    End Sub

    ''' <summary>
    ''' Returns a fresh Address copied from the cell's MergeSize, so changing the result does not
    ''' alter the stored merge; Nothing means no cell object or no merge. For a merge from (2,3) to
    ''' (4,5), (2,3) gives (2,2) and (4,4) gives (-2,-1), the offset back to the top-left.
    ''' </summary>
    Public Function GetMergeInfo(Row As Integer, Col As Integer) As Address
        If m_clsCells.Cells2(Row, Col) IsNot Nothing AndAlso m_clsCells.Cells2(Row, Col).MergeSize IsNot Nothing Then
            Dim ret As New Address(0, 0)
            Dim mergeSize As Address = m_clsCells.Cells2(Row, Col).MergeSize

            ret.Row = mergeSize.Row
            ret.Col = mergeSize.Col

            Return ret
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' DiffRow and DiffCol are spans beyond the top-left cell, so (0,0) or any negative value is
    ''' rejected. Full first calls DelMergeFromDiff over the same area; the other priorities keep
    ''' existing merges and shrink the new area around them in two passes.
    ''' </summary>
    Public Sub AddMergeFromDiff(TopRow As Integer, LeftCol As Integer, DiffRow As Integer, DiffCol As Integer, Optional MergePriority As enmMergePriority = enmMergePriority.Full)
        If DiffRow < 0 Then Exit Sub
        If DiffCol < 0 Then Exit Sub
        If DiffRow + DiffCol <= 0 Then Exit Sub
        Dim blnRet As Boolean = False
        Dim BottomRow As Integer = TopRow + DiffRow
        Dim RightCol As Integer = LeftCol + DiffCol

        If MergePriority = enmMergePriority.Full Then
            DelMergeFromDiff(TopRow, LeftCol, DiffRow, DiffCol)
            blnRet = True
        Else
            ' In pass one, LeftBottom walks down each column and pulls BottomRow above the first
            ' merged cell, while BottomLeft pulls RightCol left of that cell's column. Example on
            ' rows 0-3, cols 0-3 where only (2,1) has a MergeSize: LeftBottom ends with rows 0-1,
            ' cols 0-3; BottomLeft ends with rows 0-3, col 0.
            For intC As Integer = LeftCol To RightCol
                ' The outer bound is read once, so a RightCol cut by BottomLeft ends the scan here.
                If intC > RightCol Then Exit For
                For intR As Integer = TopRow To BottomRow
                    Select Case MergePriority
                        Case enmMergePriority.LeftBottom
                            If m_clsCells.Cells2(intR, intC) IsNot Nothing AndAlso m_clsCells.Cells2(intR, intC).MergeSize IsNot Nothing Then
                                BottomRow = intR - 1
                                Exit For
                            End If
                        Case enmMergePriority.BottomLeft
                            If m_clsCells.Cells2(intR, intC) IsNot Nothing AndAlso m_clsCells.Cells2(intR, intC).MergeSize IsNot Nothing Then
                                RightCol = intC - 1
                                Exit For
                            End If
                    End Select
                Next
            Next
            ' Pass two walks each row across the columns left after pass one: LeftBottom now pulls
            ' RightCol left of a merged cell, BottomLeft pulls BottomRow above it. The check below
            ' stops the row loop early, since its limit was read before BottomRow changed.
            For intR As Integer = TopRow To BottomRow
                If intR > BottomRow Then Exit For
                For intC As Integer = LeftCol To RightCol
                    Select Case MergePriority
                        Case enmMergePriority.LeftBottom
                            If m_clsCells.Cells2(intR, intC) IsNot Nothing AndAlso m_clsCells.Cells2(intR, intC).MergeSize IsNot Nothing Then
                                RightCol = intC - 1
                                Exit For
                            End If
                        Case enmMergePriority.BottomLeft
                            If m_clsCells.Cells2(intR, intC) IsNot Nothing AndAlso m_clsCells.Cells2(intR, intC).MergeSize IsNot Nothing Then
                                BottomRow = intR - 1
                                Exit For
                            End If
                    End Select
                Next
            Next

            ' Spans recomputed from the trimmed corners; they replace the caller's values for the
            ' write below.
            DiffRow = BottomRow - TopRow
            DiffCol = RightCol - LeftCol

            ' If trimming leaves only the top-left cell, or a negative span, no merge is made.
            blnRet = (DiffRow >= 0 AndAlso DiffCol >= 0 AndAlso DiffRow + DiffCol > 0)
        End If

        If blnRet = False Then Exit Sub

        ' Each covered cell gets a data object if it has none, plus a MergeSize of (TopRow - intR,
        ' LeftCol - intC) pointing back to the top-left; at the top-left itself this writes (0,0).
        For intR As Integer = TopRow To TopRow + DiffRow
            For intC As Integer = LeftCol To LeftCol + DiffCol
                If m_clsCells.Cells2(intR, intC) Is Nothing Then
                    m_clsCells.Cells2(intR, intC) = New CellData(Me, intR, intC)
                End If
                m_clsCells.Cells2(intR, intC).MergeSize = New Address(TopRow - intR, LeftCol - intC)
            Next
        Next
        ' Written after the loop so the top-left ends with the positive span rather than the (0,0)
        ' the loop left there.
        m_clsCells.Cells2(TopRow, LeftCol).MergeSize = New Address(DiffRow, DiffCol)

        DrawGrid()
    End Sub
    ''' <summary>
    ''' Converts inclusive corners to spans: (1,1) to (3,2) gives DiffRow 2, DiffCol 1. Reversed
    ''' corners give a negative span, which AddMergeFromDiff rejects.
    ''' </summary>
    Public Sub AddMergeFromTo(TopRow As Integer, LeftCol As Integer, BottomRow As Integer, RightCol As Integer, Optional MergePriority As enmMergePriority = enmMergePriority.Full)
        AddMergeFromDiff(TopRow, LeftCol, BottomRow - TopRow, RightCol - LeftCol, MergePriority)
    End Sub
    ''' <summary>
    ''' Same corner-to-span conversion as AddMergeFromTo.
    ''' </summary>
    Public Sub DelMergeFromTo(TopRow As Integer, LeftCol As Integer, BottomRow As Integer, RightCol As Integer)
        DelMergeFromDiff(TopRow, LeftCol, BottomRow - TopRow, RightCol - LeftCol)
    End Sub
    ''' <summary>
    ''' Wraps the removal in the internal suspend so a caller's SuspendLayout is not ended by it,
    ''' then redraws.
    ''' </summary>
    Public Sub DelMergeFromDiff(TopRow As Integer, LeftCol As Integer, DiffRow As Integer, DiffCol As Integer)
        suspendLayout2()
        DelMergeFromDiff2(TopRow, LeftCol, DiffRow, DiffCol)
        ResumeLayout2(False)
        DrawGrid()
    End Sub

#End Region '############################################################################
#Region "カスタムプロパティ"
    ''' <summary>
    ''' Browsable(False) hides it from the designer property grid; setting it redraws.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.Description("デバッグ表示")> _
Public Property DebugMode As Boolean
        Get
            Return m_blnDebugMode
        End Get
        Set(value As Boolean)
            m_blnDebugMode = value
            DrawGrid()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.Description("テキストエディタのシングルクリック起動 ※通常はダブルクリック起動(False)"), _
        System.ComponentModel.Category("テキストエディタのシングルクリック起動 ※通常はダブルクリック起動(False)")> _
    Public Property StartedTextEditorWithSingleClick As Boolean
        Get
            ' Only stored; nothing in this property redraws or starts an editor.
            Return m_blnStartedTextEditorWithSingleClick
        End Get
        Set(value As Boolean)
            m_blnStartedTextEditorWithSingleClick = value
        End Set
    End Property
    ''' <summary>フリック操作でのスクロールを設定/取得します。</summary>
    ''' <returns>フリック操作でのスクロールを設定/取得します。</returns>    
    <System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.Description("フリック操作でのスクロールを設定/取得します。"), _
    System.ComponentModel.DefaultValue(False)> _
    Public Property FlickScroll As Boolean
        Get
            Return m_blnFlickScroll
        End Get
        Set(value As Boolean)
            ' Only stored; the setter has no other effect.
            m_blnFlickScroll = value
        End Set
    End Property

    ''' <summary>スクロールバーを設定/取得します。True時は必要に応じて縦/横スクロールバーを表示します。</summary>
    ''' <returns>スクロールバーを設定/取得します。True時は必要に応じて縦/横スクロールバーを表示します。</returns>    
    <System.ComponentModel.Description("スクロールバーを設定/取得します。True時は必要に応じて縦/横スクロールバーを表示します。"),
    System.ComponentModel.DefaultValue(False),
    System.ComponentModel.Category("カスタムプロパテイ")>
    Public Property ScrollBar As Boolean
        Get
            Return m_blnScrollBar
        End Get
        Set(value As Boolean)
            m_blnScrollBar = value

            ' Sizes come from the system metrics, then both bars are pinned to the right and
            ' bottom edges of the client area. Example: a client width of 150 and a 17-pixel bar
            ' put VScrollBar1.Left at 133.
            VScrollBar1.Width = SystemInformation.VerticalScrollBarWidth
            HScrollBar1.Height = SystemInformation.HorizontalScrollBarHeight

            VScrollBar1.Left = Me.ClientRectangle.Width - VScrollBar1.Width
            HScrollBar1.Top = Me.ClientRectangle.Height - HScrollBar1.Height

            ' lbl2 fills the square where the two bars meet, taking the vertical bar's left and
            ' width and the horizontal bar's top and height.
            lbl2.Left = VScrollBar1.Left
            lbl2.Top = HScrollBar1.Top
            lbl2.Width = VScrollBar1.Width
            lbl2.Height = HScrollBar1.Height

            ' Placement runs for True and False alike; showing or hiding is left to
            ' ScrollBarAutoVisible.
            ScrollBarAutoVisible()
        End Set
    End Property

    <System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.DefaultValue(0),
    System.ComponentModel.Description("セルスタイル適用モード")>
    Public Property CellStyleOrder As enmStyleOrder
        Get
            Return m_enmCellStyleOrder
        End Get
        Set(value As enmStyleOrder)
            m_enmCellStyleOrder = value
            Me.DrawGrid()
        End Set
    End Property
    <System.ComponentModel.Category("カスタムプロパテイ"),
    System.ComponentModel.Description("スタイル規定値")>
    Public Property DefaultStyle As Style
        Get
            Return m_clsDefaultStyle
        End Get
        Set(value As Style)
            ' Replaces the reference outright, so the instance created with the grid is no longer
            ' returned by this property.
            m_clsDefaultStyle = value
            Me.DrawGrid()
        End Set
    End Property

    ''' <summary>グリッドの背景色を設定/取得します。</summary>
    ''' <returns>グリッドの背景色を設定/取得します。</returns>    
    <System.ComponentModel.Description("グリッドの背景色を設定/取得します。"), _
   System.ComponentModel.DefaultValue(GetType(Color), "DarkGray"),
   System.ComponentModel.Category("カスタムプロパテイ")>
    Public Property GridBackColor As Color
        Get
            Return m_blsGridBackColor.Color
        End Get
        Set(value As Color)
            m_blsGridBackColor.Color = value
            DrawGrid()
        End Set
    End Property
    ''' <summary>セル選択モードを設定/取得します。</summary>
    ''' <returns>セル選択モードを設定/取得します。</returns>    
    <System.ComponentModel.Description("セル選択モードを設定/取得します。"), _
    System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.DefaultValue(0)> _
    Public Property SelectedMode As enmSelectedMode
        Get
            Return m_enmSelectedMode
        End Get
        Set(value As enmSelectedMode)
            m_enmSelectedMode = value
            InitMostIndex()     'clsRowColsは選択要素を除いた外側(Nothing)を返す必要があるのでclear
            DrawGrid()
        End Set
    End Property

    ''' <summary>選択セル背景色を設定/取得します。</summary>
    ''' <returns>選択セル背景色を設定/取得します。</returns>    
    <System.ComponentModel.Description("選択セル背景色を設定/取得します。"), _
    System.ComponentModel.DefaultValue(GetType(Color), "Navy"), _
    System.ComponentModel.Category("カスタムプロパテイ")> _
    Public Property SelectedCellBackColor As Color
        Get
            Return m_blsSelectedCellBackColor.Color
        End Get
        Set(value As Color)
            m_blsSelectedCellBackColor.Color = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>選択セル前景色を設定/取得します。</summary>
    ''' <returns>選択セル前景色を設定/取得します。</returns>    
    <System.ComponentModel.Description("選択セル前景色を設定/取得します。"), _
    System.ComponentModel.DefaultValue(GetType(Color), "White"), _
    System.ComponentModel.Category("カスタムプロパテイ")> _
    Public Property SelectedCellForeColor As Color
        Get
            Return m_blsSelectedCellForeColor.Color
        End Get
        Set(value As Color)
            m_blsSelectedCellForeColor.Color = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>アクティブセル描画を設定/取得します。</summary>
    ''' <returns>アクティブセル描画を設定/取得します。</returns>    
    <System.ComponentModel.Description("アクティブセル描画を設定/取得します。"), _
    System.ComponentModel.DefaultValue(0), _
    System.ComponentModel.Category("カスタムプロパテイ")> _
    Public Property ActiveCellDraw As enmActiveCellDraw
        Get
            Return m_enmActiveCellDraw
        End Get
        Set(value As enmActiveCellDraw)
            m_enmActiveCellDraw = value
            DrawGrid()
        End Set
    End Property


    ''' <summary>行情報を取得します。※参照のみ</summary>
    ''' <returns>行情報を取得します。※参照のみ</returns>
    <System.ComponentModel.Description("行情報を取得します。※参照のみ"), _
    System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
   Public ReadOnly Property Rows() As RowBase
        Get
            ' Content serialization makes the designer write the store's contents rather than the
            ' reference, since the property has no setter.
            Return m_clsRows
        End Get
    End Property

    ''' <summary>列情報を取得します。※参照のみ</summary>        
    ''' <returns>列情報を取得します。※参照のみ</returns>    
    <System.ComponentModel.Description("列情報を取得します。※参照のみ"), _
    System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Cols() As ColBase
        Get
            Return m_clsCols
        End Get
    End Property

    ''' <summary>セル情報を取得します。※参照のみ</summary>                
    ''' <returns>セル情報を取得します。※参照のみ</returns>
    <System.ComponentModel.Description("セル情報を取得します。※参照のみ"), _
   System.ComponentModel.Category("カスタムプロパテイ"), _
   System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Cells() As CellBase
        Get
            Return m_clsCells
        End Get
    End Property

    ''' <summary>セル内部値</summary>
    ''' <returns>セル内部値</returns>
    ''' <param name="Row">Row指定子</param>
    ''' <param name="Col">Col指定子</param>
    <System.ComponentModel.Description("セル内部値")>
    Default Public Property DataValue(Row As Integer, Col As Integer) As Object
        Get
            Return m_clsCells(Row, Col).DataValue
        End Get
        Set(value As Object)
            ' Each set redraws the grid, so a loop of N writes makes N DrawGrid calls.
            m_clsCells(Row, Col).DataValue = value
            DrawGrid()
        End Set
    End Property
    ''' <summary>アクティブセル位置</summary>                        
    ''' <returns>アクティブセル位置</returns>    
    <System.ComponentModel.Description("アクティブセル位置")>
    Public Property ActiveCellAddress As Address
        Get
            ' Returns the stored instance itself, so changing Row or Col on the result moves the
            ' active cell without the range check or a redraw.
            Return m_adrActiveCell
        End Get
        Set(value As Address)
            ' Both coordinates must lie in 0..MaxIndex; e.g. with Rows.MaxIndex 9, Row 10 throws
            ' IndexOutOfRangeException and the active cell is unchanged.
            If value.Row < 0 OrElse value.Row > m_clsRows.MaxIndex OrElse value.Col < 0 OrElse value.Col > m_clsCols.MaxIndex Then _
                Throw New IndexOutOfRangeException

            ' Stores the caller's object, not a copy, so later changes to it also move the active
            ' cell.
            m_adrActiveCell = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>アクティブ行配列位置</summary>            
    ''' <returns>アクティブ行配列位置</returns>    
    <System.ComponentModel.Description("アクティブ行配列位置")>
    Public Property Row As Integer
        Get
            Return m_adrActiveCell.Row
        End Get
        Set(value As Integer)
            ' The range check applies only once the window handle exists; before that, such as
            ' during designer initialization, any value including -1 is stored.
            If Me.IsHandleCreated = True Then
                If value < 0 OrElse value > m_clsRows.MaxIndex Then _
                    Throw New IndexOutOfRangeException
            End If

            ' Mutates the shared Address in place, so references taken from ActiveCellAddress see
            ' the change.
            m_adrActiveCell.Row = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>アクティブ列配列位置</summary>                    
    ''' <returns>アクティブ列配列位置</returns>    
    <System.ComponentModel.Description("アクティブ列配列位置")>
    Public Property Col As Integer
        Get
            Return m_adrActiveCell.Col
        End Get
        Set(value As Integer)
            ' Same handle-dependent check as Row, against Cols.MaxIndex.
            If Me.IsHandleCreated = True Then
                If value < 0 OrElse value > m_clsCols.MaxIndex Then _
                    Throw New IndexOutOfRangeException
            End If

            m_adrActiveCell.Col = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>データソースを設定/取得します。</summary>
    ''' <returns>データソースを設定/取得します。</returns>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.Description("データソース"), _
    System.ComponentModel.Category("カスタムプロパテイ")> _
  Public Property DataSource() As Object
        Get
            Return m_objDataSource
        End Get
        Set(value As Object)
            ' Stored first because SetDataSource takes no arguments and must read the new source
            ' from the field or property.
            m_objDataSource = value
            SetDataSource()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(Cursor), "Default"), _
    System.ComponentModel.Category("カスタムプロパテイ"), _
    System.ComponentModel.Description("マウスカーソル")> _
    Public Shadows Property Cursor As Cursor
        Get
            Return m_clsCursor
        End Get
        Set(value As Cursor)
            ' Shadows the base Cursor: only this field changes here, and the base Control.Cursor
            ' is not assigned in this setter.
            m_clsCursor = value
        End Set
    End Property

    ''' <summary>セル選択情報※参照のみ</summary>                    
    ''' <returns>セル選択情報※参照のみ</returns>
    <System.ComponentModel.Browsable(False), _
   System.ComponentModel.Category("カスタムプロパテイ"), _
   System.ComponentModel.Description("セル選択情報※参照のみ")> _
   Public ReadOnly Property SelectedCells() As SelectedCell
        Get
            ' Read-only reference to the selection store created with the grid; Browsable(False)
            ' keeps it out of the designer.
            Return m_clsSelectedCells
        End Get
    End Property
#End Region
End Class
