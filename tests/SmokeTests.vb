Public Class SmokeTests
    Inherits Db
    <Fact>
    Public Sub Opens()
        Dim F As New Rep1.RPT_PY_SD With {.RoleID = "ADMIN"}
        F.Param.AddRange({"1", "1", 0})
        F.Show() : Application.DoEvents()
        Assert.Equal("Schedule", F.C_PRO_PRINT.Text)
        Assert.Equal(3, F.DGV.RowCount)
        F.Close()
    End Sub
End Class
