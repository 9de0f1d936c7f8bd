''' <summary>The signature grid's attached button, the employee lookup and the Delete key.</summary>
Public Class SignatureGridTests
    Inherits Db

    <Fact>
    Public Sub TheButtonShowsOnEmployeeIdCellsOnly()
        Dim F = PySd()
        ' Column 3 holds employee ids, so the attached button shows and is tagged for that lookup;
        ' column 2 hides it.
        F.DGV.CurrentCell = F.DGV(3, 1)
        Assert.True(F.DGV.att_Button.Visible)
        Assert.Equal("Employee ID", F.DGV.att_Button.Tag)
        F.DGV.CurrentCell = F.DGV(2, 1)
        Assert.False(F.DGV.att_Button.Visible)
    End Sub

    <Fact>
    Public Sub PickingAnEmployee_PutsItsIdInTheCell_AndSavesIt()
        Dim F = PySd()
        F.DGV.CurrentCell = F.DGV(3, 0)
        ' Modal performs the click, then runs the second delegate on the dialog it opens;
        ' double-clicking row 1 picks E002.
        Modal(Sub() F.DGV.att_Button.PerformClick(), Sub(D) CType(D, DIALOG).dgv_CellDoubleClick(D, New DataGridViewCellEventArgs(0, 1)))
        Assert.Equal("E002", F.DGV(3, 0).Value)
        ' Sign reads the stored value, so this checks that the pick was saved, not just shown in
        ' the grid.
        Assert.Equal("E002", Sign("AR-PY-SD", 1, 1, "var_empid"))
    End Sub

    <Fact>
    Public Sub PickingInRptIn_ThenCancelling_LeavesTheCell()
        Dim F = Inv()
        F.DGV.CurrentCell = F.DGV(3, 1)
        Modal(Sub() F.DGV.att_Button.PerformClick(), Sub(D) CType(D, DIALOG).dgv_CellDoubleClick(D, New DataGridViewCellEventArgs(0, 1)))
        Assert.Equal("E001", Sign("AR-IN", 1, 2, "var_empid"))
        ' Closing the dialog without a double-click picks nothing, so the earlier E001 stays.
        Modal(Sub() F.DGV.att_Button.PerformClick(), Sub(D) D.Close())
        Assert.Equal("E001", F.DGV(3, 1).Value)
    End Sub

    <Fact>
    Public Sub Delete_ClearsTheSelectedEditableCell()
        Dim F = PySd()
        F.DGV.CurrentCell = F.DGV(1, 0)
        ' OnKeyDown is protected, so reflection is used to send the Delete key straight to the
        ' grid.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.DGV, {New KeyEventArgs(Keys.Delete)})
        Assert.Null(F.DGV(1, 0).Value)
        ' The grid cell becomes Nothing while the saved value reads back as an empty string.
        Assert.Equal("", Sign("AR-PY-SD", 1, 1))
        F.DGV.Columns(1).ReadOnly = True : F.DGV(1, 1).Selected = True
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.DGV, {New KeyEventArgs(Keys.Delete)})
        ' A read-only column ignores Delete, so the text stays.
        Assert.Equal("Approved by", F.DGV(1, 1).Value)
    End Sub
End Class
