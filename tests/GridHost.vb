<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト用のホスト：300x200のグリッドをフォームに置いて表示し、利用者のマウス・キー操作を
''' コントロールの通常のイベント経路（OnMouseDown等）でグリッドへ渡します。
''' </summary>
Public Class TestGrid
    Inherits FlickGrid.FlickGrid

    Public Shared Function Show() As TestGrid
        ' With Manual start at (0,0), the 300x200 client area is a fixed screen place for DragUp's
        ' cursor positions. DoEvents lets the form show and the grid draw before the test reads
        ' it.
        Dim frmHost As New Form With {.ClientSize = New Size(300, 200), .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        Dim grdTest As New TestGrid With {.Bounds = New Rectangle(0, 0, 300, 200)}
        frmHost.Controls.Add(grdTest)
        frmHost.Show()
        Application.DoEvents()
        Return grdTest
    End Function

    Public Sub Down(x As Integer, y As Integer, Optional clicks As Integer = 1)
        ' The protected On methods are called directly, so the grid reacts as it would to real
        ' input, with no window messages sent.
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, clicks, x, y, 0))
    End Sub
    Public Sub MoveTo(x As Integer, y As Integer)
        OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub
    Public Sub Up(x As Integer, y As Integer)
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
    ''' <summary>(100,150)から上へintUp px、カーソルを動かしてドラッグします（ボタンは離しません）。</summary>
    Public Sub DragUp(intUp As Integer)
        ' DragUp moves the real cursor as well as the event point, both by intUp px, so screen and
        ' event coordinates agree for the drag.
        Dim ptStart As Point = PointToScreen(New Point(100, 150))
        Cursor.Position = ptStart
        Application.DoEvents()
        Down(100, 150)
        Cursor.Position = New Point(ptStart.X, ptStart.Y - intUp)
        MoveTo(100, 150 - intUp)
    End Sub
    ''' <summary>グリッドをフォームから外し、ウィンドウハンドルを破棄します（グリッド自体は破棄しません）。</summary>
    Public Sub TakeOffFormAndDestroyHandle()
        ' The grid is not disposed here. After this, GridTest's Dispose finds no form, so a caller
        ' must dispose the grid and the old form itself.
        Parent = Nothing
        DestroyHandle()
    End Sub
    Public Sub Key(k As Keys)
        OnPreviewKeyDown(New PreviewKeyDownEventArgs(k))
    End Sub
    Public Sub Wheel(delta As Integer)
        OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, 10, 10, delta))
    End Sub
    ''' <summary>グリッドが描いた画像（BackgroundImage）の点の色</summary>
    Public Function Pixel(x As Integer, y As Integer) As Integer
        ' This assumes the grid keeps its drawing in BackgroundImage as a Bitmap; any other image
        ' type makes the cast throw.
        Return CType(BackgroundImage, Bitmap).GetPixel(x, y).ToArgb()
    End Function
    ''' <summary>表示中の入力コントロール（スクロールバーと角のラベル以外の子コントロール）</summary>
    Public Function Editor() As Control
        ' VScrollBar derives from ScrollBar, so the scroll bars are skipped along with the corner
        ' Label.
        Return Controls.Cast(Of Control).FirstOrDefault(Function(c) Not TypeOf c Is ScrollBar AndAlso Not TypeOf c Is Label)
    End Function
    ''' <summary>子コントロール（入力コントロール、スクロールバー）へ利用者の操作をOn～メソッドで渡します。</summary>
    Public Shared Sub Raise(ctl As Control, strMethod As String, e As EventArgs)
        ' NonPublic Or Instance is needed to reach protected On methods such as OnKeyDown, OnLeave
        ' and OnScroll.
        ctl.GetType().GetMethod(strMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {e})
    End Sub
End Class

''' <summary>テストごとに新しいグリッドを表示し、終了時にフォームごと破棄します。</summary>
Public MustInherit Class GridTest
    Implements IDisposable
    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test gets its own freshly shown grid.
    ''' </summary>
    Protected ReadOnly g As TestGrid = TestGrid.Show()
    Public Sub Dispose() Implements IDisposable.Dispose
        ' FindForm returns Nothing once the grid has left its form, hence the null-conditional
        ' call. Disposing the form disposes the grid along with it.
        g.FindForm()?.Dispose()
    End Sub
End Class
