''' <summary>What RPT_PY_SD does, run as the host runs the dialog.</summary>
Public Class PaymentScheduleTests
    Inherits Db

    <Fact>
    Public Sub Open_AppliesTheDefaultTemplateAndItsSignatureRows()
        ' PySd() opens the dialog with RPT_PY_SD's three parameters and the base class's ADMIN
        ' role, modelessly.
        Dim F = PySd()
        Assert.Equal("Schedule", F.C_PRO_PRINT.Text)
        Assert.True(F.C_PRO_PRINT.Enabled And F.TC.Enabled)
        Assert.Equal({0, 1}, {F.C_HEADER.SelectedIndex, F.C_TYPE.SelectedIndex})
        Assert.True(F.K_SYMBOL.Checked And F.K_LOGO.Checked And F.T_LOGO.Visible)
        Assert.Equal("logo.png", F.T_LOGO.Text)
        Assert.Equal({"Prepared by", "Approved by", "Received by"}, F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
        ' Column 4 of the first signature row is a check box cell whose seed value is True.
        Assert.Equal(True, F.DGV(4, 0).Value)
        Assert.Equal(1, F.TC.TabCount)
    End Sub

    <Fact>
    Public Sub Open_WithClient_ListsItsCustomReports()
        Custom_Client = "C01"
        Dim F = PySd()
        Assert.Equal(2, F.TC.TabCount)
        Assert.Equal({"PY_SD_C01.RPT"}, F.C_REP.Items.Cast(Of DataRowView).Select(Function(r) r("var_id")))
    End Sub

    <Fact>
    Public Sub Open_WithoutDefaultTemplate_ChoosesNothingAndLocksTheOptions()
        ' Setting UID after the base constructor changes the session user, which decides which
        ' templates the form treats as default.
        UID = "vanna"
        Dim F = PySd()
        Assert.Equal(-1, F.C_PRO_PRINT.SelectedIndex)
        Assert.False(F.TC.Enabled Or F.C_PRO_PRINT.Enabled)
        Assert.Equal({"Prepared by", "Received by"}, F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
    End Sub

    <Fact>
    Public Sub ChoosingATemplate_LoadsItsOptions_AndTheSharedRowsWhenItHasNone()
        Dim F = PySd()
        ' Focus first, as for a user's pick, then the second template in the list.
        F.C_PRO_PRINT.Focus() : F.C_PRO_PRINT.SelectedIndex = 1
        Assert.Equal({2, 2}, {F.C_HEADER.SelectedIndex, F.C_TYPE.SelectedIndex})
        Assert.False(F.K_SYMBOL.Checked Or F.K_LOGO.Checked Or F.T_LOGO.Visible)
        Assert.False(F.TC.Enabled)
        ' Column 2 is read here, unlike the column 1 text checked on open.
        Assert.Equal({"Accountant", "Customer"}, F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(2).Value))
    End Sub

    <Fact>
    Public Sub HeaderAndLogoChoices_ShowOrHideTheLogoControls()
        Dim F = PySd()
        F.C_HEADER.Focus() : F.C_HEADER.SelectedIndex = 1
        Assert.False(F.K_LOGO.Visible Or F.T_LOGO.Visible Or F.B_LOGO.Visible)
        F.C_HEADER.SelectedIndex = 2
        Assert.True(F.K_LOGO.Visible And F.T_LOGO.Visible And F.B_LOGO.Visible)
        F.K_LOGO.Focus() : F.K_LOGO.Checked = False
        ' Here the logo check box stays visible when unchecked; only the path box and its button
        ' hide.
        Assert.True(F.K_LOGO.Visible)
        Assert.False(F.T_LOGO.Visible Or F.B_LOGO.Visible)
    End Sub

    <Fact>
    Public Sub EditingARow_SavesItAtOnce_AndClosingPutsItBack()
        Dim F = PySd()
        ' The cell is set without edit mode, and the database already holds the new text on the
        ' next line.
        F.DGV(1, 1).Value = "Checked by"
        Assert.Equal("Checked by", Sign("AR-PY-SD", 1, 2))
        F.Close()
        ' Closing the form brings back the seed text.
        Assert.Equal("Approved by", Sign("AR-PY-SD", 1, 2))
    End Sub

    <Fact>
    Public Sub Preview_ShowsTheStandardReport_ThenPutsTheEditsBack()
        PySd(Dialog:=Sub(F)
                          F.DGV(1, 1).Value = "Checked by"
                          F.M_PRINT.PerformClick()
                      End Sub)
        Dim V = Viewer()
        Assert.EndsWith("\File\RPT\AME_PY_SD_M.RPT", V.RepPath)
        ' The list has fewer values than RPT_IN's; each must match in both value and type.
        Assert.Equal(New Object() {"1", 0, 0, 1, "AR-PY-SD", "1", "logo.png", 1S, "1;admin;1"}, V.Value.ToArray)
        ' Waits for the viewer's deferred Render before reading the database, so the restore is
        ' checked after preview finishes.
        Pump(Function() V.CRV.Cursor = Cursors.Default)
        Assert.Equal("Approved by", Sign("AR-PY-SD", 1, 2))
    End Sub

    <Fact>
    Public Sub Preview_OnTheCustomTab_OpensTheChosenReport_OrNothing()
        Custom_Client = "C01"
        Dim F = PySd()
        F.TC.SelectedIndex = 1 : F.C_REP.SelectedIndex = -1
        F.M_PRINT.PerformClick()
        Assert.Null(Viewer())
        Assert.False(F.IsDisposed)
        F.C_REP.SelectedIndex = 0
        F.M_PRINT.PerformClick()
        Assert.EndsWith("\File\RPT\CUSTOM\PY_SD_C01.RPT", Viewer.RepPath)
    End Sub

    <Fact>
    Public Sub SaveAdd_InsertsTheTemplateAndItsSignatureRows()
        Dim F = PySd("ADD")
        F.C_PRO_PRINT.Text = "Weekly" : F.C_HEADER.SelectedIndex = 3 : F.DGV(1, 1).Value = "Paid by"
        ' MyCondition is read before the save disposes the form.
        Dim Desc As String = F.MyCondition
        F.M_SAVE.PerformClick()
        Assert.True(F.IsDisposed)
        Dim T = Rows("ame_sys_pro_pri_2", "int_line, var_desc", "int_line", "var_modid", "=", "AR-PY-SD", "AND", "var_name", "=", "Weekly").Single
        Assert.Equal({3, Desc}, {T(0), T(1)})
        ' Both signature rows of the new template are stored, the unedited one included, in
        ' int_sortor order.
        Assert.Equal({"Prepared by", "Paid by"}, Rows("ame_sys_sign", "var_desc1", "int_sortor", "var_id", "=", "AR-PY-SD", "AND", "int_line", "=", 3).Select(Function(r) r(0)))
        Assert.Equal("Received by", Sign("AR-PY-SD", 0, 2))
    End Sub

    <Fact>
    Public Sub SaveEdit_UpdatesTheTemplateAndRewritesItsRows()
        Dim F = PySd("EDIT", 1)
        Assert.Equal("Schedule", F.C_PRO_PRINT.Text)
        F.C_PRO_PRINT.Text = "Schedule A" : F.DGV(2, 0).Value = "Cashier"
        F.M_SAVE.PerformClick()
        Assert.Equal("Schedule A", Rows("ame_sys_pro_pri_2", "var_name", "int_line", "var_modid", "=", "AR-PY-SD", "AND", "int_line", "=", 1).Single()(0))
        ' Every row of the template is read back in int_sortor order, so the edited one and the
        ' untouched ones are all checked.
        Assert.Equal({"Cashier", "Manager", "Customer"}, Rows("ame_sys_sign", "var_desc2", "int_sortor", "var_id", "=", "AR-PY-SD", "AND", "int_line", "=", 1).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub Save_RefusesABlankOrTakenName_AndStaysOpen()
        Dim F = PySd("ADD")
        ' A name made only of a space gets the blank-name message as well.
        F.C_PRO_PRINT.Text = " "
        Assert.Equal("The template name cannot be blank. Please specify a name.", Message(Sub() F.M_SAVE.PerformClick()))
        F.C_PRO_PRINT.Text = "Schedule on letter head"
        Assert.Equal("The template name ""Schedule on letter head"" already exists.", Message(Sub() F.M_SAVE.PerformClick()))
        Assert.False(F.IsDisposed)
        ' The template count for AR-PY-SD stays at the seed's two, so neither refused save added a
        ' row.
        Assert.Equal(2, Rows("ame_sys_pro_pri_2", "int_line", "int_line", "var_modid", "=", "AR-PY-SD").Length)
    End Sub
End Class
