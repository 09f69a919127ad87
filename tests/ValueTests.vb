Public Class ValueTests
    Inherits GridTest

    <Fact>
    Public Sub DefaultPropertySetsAndReadsCellValues()
        g.Rows.MaxIndex = 3
        g.Cols.MaxIndex = 2
        g(2, 1) = "pear"
        Assert.Equal("pear", g(2, 1))
        Assert.Equal("pear", g.Cells(2, 1).DataText)
        Assert.Null(g(1, 1))
    End Sub
End Class
