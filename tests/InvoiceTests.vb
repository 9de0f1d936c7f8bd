''' <summary>What RPT_IN does, run as the host runs the dialog.</summary>
Public Class InvoiceTests
    Inherits Db

    ''' <summary>
    ''' Each test starts from the freshly loaded data.sql, so the values asserted here are the
    ''' seed's. Inv() shows the form modelessly and pumps messages once, so its load handlers have
    ''' already run when the assertions read the controls.
    ''' </summary>
    <Fact>
    Public Sub Open_AppliesTheDefaultTemplate_WithTheSalesLabels()
        Dim F = Inv()
        Assert.Equal("Tax invoice", F.C_PRO_PRINT.Text)
        ' Asserting the selected indexes of several combos and check boxes in one array keeps the
        ' order significant; a mismatch reports the whole array, not the control at fault.
        Assert.Equal({0, 0, 1, 1, 0, 0}, {F.C_PAPER.SelectedIndex, F.C_HEADER.SelectedIndex, F.C_TYPE.SelectedIndex, F.C_NUM.SelectedIndex, F.C_DESC.SelectedIndex, F.C_DISC.SelectedIndex})
        Assert.Equal({True, False, True, True, False, False, True, False, True, False}, {F.K_PRE.Checked, F.K_PAID.Checked, F.K_VAT.Checked, F.K_WHT.Checked, F.K_ZERO.Checked, F.K_FUN_CUR.Checked, F.K_SYMBOL.Checked, F.K_STATUS.Checked, F.K_LOGO.Checked, F.K_KHR_AMT.Checked})
        Assert.Equal({"Invoice", "Tax Invoice"}, F.C_TYPE.Items.Cast(Of String))
        Assert.Equal("Show ST", F.K_WHT.Text)
        Assert.Equal({"Prepared by", "Approved by"}, F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
        Assert.Equal(1, F.TC.TabCount)
        ' A saved option out of range is reported, not dropped.
        UpdateTable("ame_sys_pro_pri_2", {"var_modid", "=", "AR-IN", "AND", "int_line", "=", 1}, "var_desc", "0|9")
        ' Message runs Inv() under the timer from Modal, returns the text of the first modal box
        ' that opens and closes that box, so an empty string here would mean no message was shown.
        Assert.NotEqual("", Message(Sub() Inv()))
    End Sub

    <Fact>
    Public Sub Open_FormTemplateItemsFollowTheDocumentType()
        Dim F = Inv("AP-IN")
        Assert.Equal({"Goods Received Note", "Purchase Invoice"}, F.C_TYPE.Items.Cast(Of String))
        Assert.NotEqual("Show ST", F.K_WHT.Text)
        ' A second dialog for another document type is opened inline; this works because Dispose
        ' closes every open form after the test.
        Assert.Equal({"Quotation"}, Inv("AR-QUO").C_TYPE.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub Open_WithClient_ListsItsCustomReports()
        ' The client is set before the form opens, since the custom tab and its report list are
        ' asserted straight after load.
        Custom_Client = "C01"
        Dim F = Inv()
        Assert.Equal(2, F.TC.TabCount)
        Assert.Equal({"IN_C01.RPT"}, F.C_REP.Items.Cast(Of DataRowView).Select(Function(r) r("var_id")))
    End Sub

    <Fact>
    Public Sub ChoosingATemplate_LoadsItsOptions_AndTheSharedRowsWhenItHasNone()
        Dim F = Inv()
        ' Focus comes before the change, as it would for a user picking a template.
        F.C_PRO_PRINT.Focus() : F.C_PRO_PRINT.SelectedIndex = 1
        Assert.Equal({1, 3, 3, 3}, {F.C_PAPER.SelectedIndex, F.C_HEADER.SelectedIndex, F.C_DESC.SelectedIndex, F.C_DISC.SelectedIndex})
        Assert.True(F.K_PAID.Checked And F.K_KHR_AMT.Checked And F.TC.Enabled)
        Assert.False(F.K_LOGO.Visible Or F.T_LOGO.Visible)
        Assert.Equal({"Issued by"}, F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
    End Sub

    <Fact>
    Public Sub HeaderAndLogoChoices_ShowOrHideTheLogoControls()
        Dim F = Inv()
        F.C_HEADER.Focus() : F.C_HEADER.SelectedIndex = 3
        Assert.False(F.K_LOGO.Visible Or F.T_LOGO.Visible Or F.B_LOGO.Visible)
        F.C_HEADER.SelectedIndex = 2
        Assert.True(F.K_LOGO.Visible And F.T_LOGO.Visible And F.B_LOGO.Visible)
        F.K_LOGO.Focus() : F.K_LOGO.Checked = False
        Assert.False(F.T_LOGO.Visible Or F.B_LOGO.Visible)
    End Sub

    <Fact>
    Public Sub ACheckBoxCommitsOnClick_IsSavedAtOnce_AndClosingPutsItBack()
        Dim F = Inv()
        ' These steps act out a click on the check box cell: edit mode, a new formatted value, the
        ' dirty flag, then the form's CellContentClick handler called directly.
        F.DGV.CurrentCell = F.DGV(6, 0) : F.DGV.BeginEdit(False)
        CType(F.DGV.CurrentCell, IDataGridViewEditingCell).EditingCellFormattedValue = True
        F.DGV.NotifyCurrentCellDirty(True)
        F.DGV_CellContentClick(F.DGV, New DataGridViewCellEventArgs(6, 0))
        Assert.Equal(True, Sign("AR-IN", 1, 1, "tin_per3"))
        F.Close()
        ' The read after Close sees the seed value again, so closing restores what the click
        ' wrote.
        Assert.Equal(False, Sign("AR-IN", 1, 1, "tin_per3"))
    End Sub

    <Fact>
    Public Sub Preview_ShowsTheStandardReport_ThenPutsTheEditsBack()
        ' With Dialog, the form is shown modally and the lambda runs once the timer finds it, so
        ' the edit and the print happen inside the modal loop.
        Inv(Dialog:=Sub(F)
                         F.DGV(2, 1).Value = "Director"
                         F.M_PRINT.PerformClick()
                     End Sub)
        Dim V = Viewer()
        Assert.EndsWith("\File\RPT\AME_AR_IN.RPT", V.RepPath)
        ' The values are compared as objects, so 1S (a Short) does not equal an Integer 1; the
        ' types must match too.
        Assert.Equal(New Object() {"1", 0, 0, 1, "AR-IN", "1", "logo.png", 1S, "1;admin;1", 0, 1, 0, 0, 1S, 0S, 1S, 1S, 0S, 0S, 0S, 0S}, V.Value.ToArray)
        ' The viewer sets the default cursor only when its deferred Render has run, so this waits
        ' up to ten seconds for rendering before checking the database.
        Pump(Function() V.CRV.Cursor = Cursors.Default)
        Assert.Equal("Manager", Sign("AR-IN", 1, 2, "var_desc2"))
    End Sub

    <Fact>
    Public Sub Preview_OnTheCustomTab_OpensTheChosenReport_OrNothing()
        Custom_Client = "C01"
        Dim F = Inv()
        F.TC.SelectedIndex = 1 : F.C_REP.SelectedIndex = -1
        F.M_PRINT.PerformClick()
        ' With no report chosen, no viewer opens and the dialog stays open.
        Assert.Null(Viewer())
        Assert.False(F.IsDisposed)
        F.C_REP.SelectedIndex = 0
        F.M_PRINT.PerformClick()
        Assert.EndsWith("\File\RPT\CUSTOM\IN_C01.RPT", Viewer.RepPath)
    End Sub

    <Fact>
    Public Sub SaveAdd_InsertsTheTemplateAndItsSignatureRows()
        Dim F = Inv(Mode:="ADD")
        F.C_PRO_PRINT.Text = "Receipt" : F.C_PAPER.SelectedIndex = 1 : F.K_VAT.Checked = True : F.DGV(1, 0).Value = "Received by"
        ' MyCondition is read before saving because a successful save disposes the form.
        Dim Desc As String = F.MyCondition
        F.M_SAVE.PerformClick()
        Assert.True(F.IsDisposed)
        ' Single fails unless exactly one template has this name, which also catches a duplicate
        ' insert.
        Dim T = Rows("ame_sys_pro_pri_2", "int_line, var_desc", "int_line", "var_modid", "=", "AR-IN", "AND", "var_name", "=", "Receipt").Single
        Assert.Equal({3, Desc}, {T(0), T(1)})
        Assert.Equal({"Received by"}, Rows("ame_sys_sign", "var_desc1", "int_sortor", "var_id", "=", "AR-IN", "AND", "int_line", "=", 3).Select(Function(r) r(0)))
        Assert.Equal("Issued by", Sign("AR-IN", 0, 1))
    End Sub

    <Fact>
    Public Sub SaveEdit_UpdatesTheTemplateAndRewritesItsRows()
        Dim F = Inv(Mode:="EDIT", Line:=2)
        Assert.Equal("Invoice A5", F.C_PRO_PRINT.Text)
        F.C_PRO_PRINT.Text = "Tax invoice A5" : F.K_PRO_PRINT.Checked = False
        F.M_SAVE.PerformClick()
        Dim T = Rows("ame_sys_pro_pri_2", "var_name, tin_per", "int_line", "var_modid", "=", "AR-IN", "AND", "int_line", "=", 2).Single
        Assert.Equal({"Tax invoice A5", False}, {T(0), T(1)})
        Assert.Equal({"Issued by"}, Rows("ame_sys_sign", "var_desc1", "int_sortor", "var_id", "=", "AR-IN", "AND", "int_line", "=", 2).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub Save_RefusesABlankOrTakenName_AndStaysOpen()
        Dim F = Inv(Mode:="EDIT", Line:=2)
        F.K_PRO_PRINT.Focus() : F.C_PRO_PRINT.Text = "Tax invoice"
        ' This is the text that Exist in CustomModule builds, with "template name" as its first
        ' part.
        Assert.Equal("The template name ""Tax invoice"" already exists.", Message(Sub() F.M_SAVE.PerformClick()))
        F.C_PRO_PRINT.Text = ""
        Assert.Equal("The template name cannot be blank. Please specify a name.", Message(Sub() F.M_SAVE.PerformClick()))
        Assert.False(F.IsDisposed)
        ' The stored name is unchanged, so neither refused save reached the database.
        Assert.Equal("Invoice A5", Rows("ame_sys_pro_pri_2", "var_name", "int_line", "var_modid", "=", "AR-IN", "AND", "int_line", "=", 2).Single()(0))
    End Sub

    <Fact>
    Public Sub Close_FromTheMenu_ClosesTheDialog()
        Dim F = Inv()
        F.M_CLOSE.PerformClick()
        Assert.True(F.IsDisposed)
    End Sub
End Class
