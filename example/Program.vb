''' <summary>
''' FlickGridの使用例：小さなDataTableを見出しスタイル付きで表示し、クリックでセルを選択します。
''' Price列はダブルクリックでテキスト編集できます。
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        ' The grid gets these three columns as columns 1 to 3, because a DataTable source puts row
        ' numbers in column 0 and captions in row 0, as ValueTests expects; Price therefore lands
        ' in column 3.
        Dim tblFruit As New DataTable
        tblFruit.Columns.Add("Name", GetType(String))
        tblFruit.Columns.Add("Qty", GetType(Integer))
        tblFruit.Columns.Add("Price", GetType(Decimal))
        tblFruit.Rows.Add("Apple", 3, 120D)
        tblFruit.Rows.Add("Banana", 12, 35D)
        tblFruit.Rows.Add("Cherry", 40, 8.5D)
        tblFruit.Rows.Add("Grape", 2, 450D)

        Dim frmMain As New Form With {.Text = "FlickGrid", .ClientSize = New Size(320, 140)}
        ' SingleCell makes a click select just one cell. ActiveCellDraw Always frames the active
        ' cell, which DrawTests shows is not drawn under the default setting.
        Dim grdFruit As New FlickGrid.FlickGrid With {.Dock = DockStyle.Fill, .ScrollBar = True,
            .SelectedMode = FlickGrid.FlickGrid.enmSelectedMode.SingleCell,
            .ActiveCellDraw = FlickGrid.FlickGrid.enmActiveCellDraw.Always}
        frmMain.Controls.Add(grdFruit)
        ' The styles below are set after binding, because binding is what makes row 0 the caption
        ' row and column 3 the Price column that they address.
        grdFruit.DataSource = tblFruit

        '見出しスタイル
        With grdFruit.Rows.Rows(0).StyleNew
            .BackColor = Color.SteelBlue
            .ForeColor = Color.White
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        grdFruit.Cols.Cols(0).StyleNew.BackColor = Color.LightSteelBlue
        ' The Text input type makes a double-click on a Price cell open a TextBox over it, which
        ' Enter or leaving the box commits and Escape discards.
        grdFruit.Cols.Cols(3).StyleNew.InputControlType = FlickGrid.FlickGrid.enmInputControlType.Text

        Application.Run(frmMain)
    End Sub
End Module
