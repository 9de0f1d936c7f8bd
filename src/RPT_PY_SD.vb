' Lets the user pick a saved print profile for the AR-PY-SD report, adjust its header, logo, type
' and signature rows, then print it in a Crystal report viewer or, in template upkeep mode, save
' it as a template. Form_Load fetches DTS, with profiles in table 0 and signature rows in table 1.
' MyRefreshProfilePrinting then copies a profile's pipe-joined settings into the controls and its
' signature rows into DGV. MyCondition writes those settings in the same control order that is
' read back, so both must change together. Outside upkeep mode, grid edits go straight to
' ame_sys_sign and set EditMode. MyResetSignature later writes the rows loaded at open back over
' them. Template upkeep mode is recognised throughout by C_PRO_PRINT having the Simple drop-down
' style.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CustomClass
Public Class RPT_PY_SD
    ''' <summary>
    ''' Result of the load procedure. Table 0 holds the profiles (int_line, var_name, var_desc,
    ''' tin_per1, tin_per2, tin_focus). Table 1 holds the signature rows, laid out like the grid
    ''' columns, with int_line at index 7.
    ''' </summary>
    Dim DTS As DataSet
    ''' <summary>
    ''' Adapter over ame_sys_sign keyed by var_id, int_line and int_sortor, built in New. Save and
    ''' MyResetSignature push Ds.Tables(0) through its first element.
    ''' </summary>
    Dim Da() As MySql.Data.MySqlClient.MySqlDataAdapter
    Dim Ds As DataSet
    ''' <summary>
    ''' Set once any grid cell has been written to ame_sys_sign, so the rows loaded at open must be
    ''' restored later.
    ''' </summary>
    Dim EditMode As Boolean
    ''' <summary>
    ''' Set when Print opens the viewer, which moves the restore from FormClosed to the viewer's
    ''' cursor change.
    ''' </summary>
    Dim PrintMode As Boolean
    Sub New()
        InitializeComponent()
        MyIcon(Me)
        Me.BTN_GRID = DGV.att_Button
        Me.Param = New List(Of Object)
        ' The adapter is built before Form_Load, so Ds.Tables(0) is ready for Save and
        ' MyResetSignature to add rows to.
        Me.Da = MySqlDataAdapter({"ame_sys_sign"}, "FL_USER_PER_PRI", {"var_id = @var_id AND int_line = @int_line AND int_sortor = @int_sortor"}, Ds)
    End Sub

    Public Sub MyVisible()
        ' Header choices 0 and 2 offer a logo. The logo path box and browse button show only while
        ' the logo checkbox is ticked.
        If {0, 2}.Contains(Me.C_HEADER.SelectedIndex) Then
            K_LOGO.Visible = True
            If Me.K_LOGO.Checked Then
                VisibleCtrl(True, Me.T_LOGO, Me.B_LOGO)
            Else 'none
                VisibleCtrl(False, Me.T_LOGO, Me.B_LOGO)
            End If
        Else 'letterhead, none
            VisibleCtrl(False, Me.K_LOGO, Me.T_LOGO, Me.B_LOGO)
        End If
    End Sub

    ''' <summary>
    ''' Joins the settings in the fixed order TC, header, type, symbol, logo flag, logo path, custom
    ''' report. For example, tab 0, header 2, type 1, symbol on, logo on, path C:\a.png and no
    ''' custom report give "0|2|1|1|1|C:\a.png|-1".
    ''' </summary>
    Public Function MyCondition() As String
        Return TC.SelectedIndex & "|" & Me.C_HEADER.SelectedIndex & "|" & Me.C_TYPE.SelectedIndex & "|" & If(Me.K_SYMBOL.Checked, 1, 0) & "|" & If(Me.K_LOGO.Checked, 1, 0) & "|" & Me.T_LOGO.Text.Trim & "|" & Me.C_REP.SelectedIndex
    End Function

    ''' <summary>
    ''' SelectedValueChanged is False on first load, where the profile flagged tin_focus is chosen.
    ''' It is True after the user picks a profile, where the picked one is read instead.
    ''' </summary>
    Public Sub MyRefreshProfilePrinting(SelectedValueChanged As Boolean)
        Try
            ' A new template (Tag "ADD") keeps the control defaults and only fills the grid below.
            If Me.Tag <> "ADD" Then
                Me.C_PRO_PRINT.Text = ""
                Me.C_PRO_PRINT.ValueMember = "int_line"
                Me.C_PRO_PRINT.DisplayMember = "var_name"
                Me.C_PRO_PRINT.DataSource = DTS.Tables(0)

                ' Must list controls in the same order MyCondition writes them, because field n of
                ' var_desc is applied to Ctrl(n).
                Dim Ctrl() As Control = {Me.TC, Me.C_HEADER, Me.C_TYPE, Me.K_SYMBOL, Me.K_LOGO, Me.T_LOGO, Me.C_REP}

                ' Upkeep mode: the template being edited is the one whose int_line is held in
                ' C_PRO_PRINT.Tag.
                If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then
                    Me.C_PRO_PRINT.SelectedValue = Me.C_PRO_PRINT.Tag
                    Dim RW = (From r1 As DataRow In DTS.Tables(0).Rows Where NullOK(r1("int_line")) = NullOK(Me.C_PRO_PRINT.SelectedValue) Select r1).FirstOrDefault
                    Dim Str() As String = NullOK(RW("var_desc")).Split("|")
                    For n = 0 To Str.Length - 1
                        If TypeOf Ctrl(n) Is TabControl Then
                            CType(Ctrl(n), TabControl).SelectedIndex = CInt(Str(n))
                        ElseIf TypeOf Ctrl(n) Is ComboBox Then
                            CType(Ctrl(n), ComboBox).SelectedIndex = CInt(Str(n))
                        ElseIf TypeOf Ctrl(n) Is CheckBox Then
                            ' CBool on the stored "1" or "0" gives True or False.
                            CType(Ctrl(n), CheckBox).Checked = CBool(Str(n))
                        ElseIf TypeOf Ctrl(n) Is TextBox Then
                            CType(Ctrl(n), TextBox).Text = Str(n)
                        End If
                    Next
                    Me.K_PRO_PRINT.Checked = ToBoolean(RW("tin_per2"))
                    MyVisible()
                Else
                    ' The profile list can be changed only when at least one profile has tin_per1
                    ' = 1.
                    Me.C_PRO_PRINT.Enabled = Not IsNothing(DTS.Tables(0).Rows.Cast(Of DataRow).Where(Function(r1) r1("tin_per1") = 1).FirstOrDefault)
                    Dim RW = DTS.Tables(0).Rows.Cast(Of DataRow).Where(Function(r1) r1("tin_focus") = 1).FirstOrDefault
                    ' With no focus profile on first load, nothing is selected and the tabs are
                    ' locked.
                    If IsNothing(RW) And SelectedValueChanged = False Then
                        Me.C_PRO_PRINT.SelectedValue = -1
                        Me.TC.Enabled = False
                    Else
                        If SelectedValueChanged = False Then
                            Me.C_PRO_PRINT.SelectedValue = RW("int_line")
                        Else
                            RW = (From r1 As DataRow In DTS.Tables(0).Rows Where NullOK(r1("int_line")) = NullOK(Me.C_PRO_PRINT.SelectedValue) Select r1).FirstOrDefault
                        End If
                        If IsNothing(RW) = False Then
                            ' tin_per2 decides whether the user may change the settings on the
                            ' tabs, and it also sets K_PRO_PRINT.
                            Me.TC.Enabled = ToBoolean(RW("tin_per2"))
                            Dim Str() As String = NullOK(RW("var_desc")).Split("|")
                            For n = 0 To Str.Length - 1
                                If TypeOf Ctrl(n) Is TabControl Then
                                    CType(Ctrl(n), TabControl).SelectedIndex = CInt(Str(n))
                                ElseIf TypeOf Ctrl(n) Is ComboBox Then
                                    CType(Ctrl(n), ComboBox).SelectedIndex = CInt(Str(n))
                                ElseIf TypeOf Ctrl(n) Is CheckBox Then
                                    CType(Ctrl(n), CheckBox).Checked = CBool(Str(n))
                                ElseIf TypeOf Ctrl(n) Is TextBox Then
                                    CType(Ctrl(n), TextBox).Text = Str(n)
                                End If
                            Next
                            Me.K_PRO_PRINT.Checked = ToBoolean(RW("tin_per2"))
                            MyVisible()
                        End If
                    End If
                End If
            End If
            ' Grid rows are the table 1 rows of the selected profile's line, copied column for
            ' column through ItemArray.
            Me.DGV.Rows.Clear()
            DTS.Tables(1).Rows.Cast(Of DataRow).Where(Function(r1) ToDouble(r1("int_line"), 0) = ToDouble(Me.C_PRO_PRINT.SelectedValue, 0)).ToList.ForEach(Sub(r1) Me.DGV.Rows.Add(r1.ItemArray))
            If Me.DGV.RowCount = 0 Then DTS.Tables(1).Rows.Cast(Of DataRow).Where(Function(r1) ToDouble(r1("int_line"), 0) = 0).ToList.ForEach(Sub(r1) Me.DGV.Rows.Add(r1.ItemArray))
        Catch ex As Exception
            Loading_Message(MSG_TYPE.Group, MSG_KEY.Information, ex.Message)
        End Try
    End Sub

    Public Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = 0
        GridProperty("SIGNATURE", "RPT", Me.DGV)
        Me.DGV.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.DGV.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' Sorting is blocked because each grid row's index plus one is used as its int_sortor when
        ' writing to ame_sys_sign.
        Me.DGV.Columns.Cast(Of DataGridViewColumn).ToList.ForEach(Sub(c) c.SortMode = DataGridViewColumnSortMode.NotSortable)
        If Custom_Client <> "" Then
            ' Custom report files are listed only for the configured client and this module.
            ' var_id is the file name used at print time.
            Dim DT As DataTable = GetTable("ame_sys_custom_rep T1", "T1.var_id, T1.var_name", "T1.int_line", {"T1.var_cusid", "=", Custom_Client, "AND", "T1.var_modid", "=", "AR-PY-SD"}, Nothing, Nothing)
            Me.C_REP.ValueMember = "var_id"
            Me.C_REP.DisplayMember = "var_name"
            Me.C_REP.DataSource = DT
        End If

        ' The procedure is passed the module, role, user and the form's Tag (such as "ADD" or
        ' "EDIT"), which shape the profile and signature tables returned.
        Me.DTS = GetProcedure("AME_PRO_LOAD_FL_USER_PRO_PRI_1", "P1", "AR-PY-SD", "P2", Me.RoleID, "P3", UID, "P4", Me.Tag)
        MyRefreshProfilePrinting(False)
        If Custom_Client = "" Then
            ' Without a client there are no custom reports, so the second tab is removed after the
            ' profile has been applied.
            Me.TC.TabPages.RemoveAt(1)
        End If
    End Sub

    Public Sub Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_PRINT.Click, M_SAVE.Click, M_CLOSE.Click
        If sender Is Me.M_PRINT Then
            Me.DGV.EndEdit()
            With New CrystalView
                .Name = Me.Name
                If Me.TC.SelectedIndex = 0 Then 'standard
                    ' Param(2) chooses the report layout: 0 gives the M layout, and any other
                    ' value gives the D layout.
                    If Me.Param(2) = 0 Then
                        .RepPath = Application.StartupPath & "\File\RPT\AME_PY_SD_M.RPT"
                    Else
                        .RepPath = Application.StartupPath & "\File\RPT\AME_PY_SD_D.RPT"
                    End If
                Else '-> custom report
                    If Me.C_REP.SelectedIndex <> -1 Then
                        .RepPath = Application.StartupPath & "\File\RPT\CUSTOM\" & Me.C_REP.SelectedValue
                    Else
                        ' On the custom tab with no report chosen, the sub exits before Me.Close,
                        ' so the form stays open.
                        Exit Sub
                    End If
                End If

                ' The parameters are positional, so this order must match what the report expects.
                ' Logo path is empty when the logo is unticked, and the symbol flag becomes 0 or
                ' 1.
                .Value.Add(Me.Param(0))
                .Value.Add(Me.C_HEADER.SelectedIndex)
                .Value.Add(Me.Param(2))
                .Value.Add(Me.C_TYPE.SelectedIndex)
                .Value.Add("AR-PY-SD")
                .Value.Add(Me.Param(1))
                .Value.Add(If(Me.K_LOGO.Checked, Me.T_LOGO.Text.Trim, ""))
                .Value.Add(Convert.ToInt16(Me.K_SYMBOL.Checked))
                ' Passes the selected profile line, the user and Param(0) joined with semicolons,
                ' e.g. "3;U1;X".
                .Value.Add(NullOK(Me.C_PRO_PRINT.SelectedValue) & ";" & UID & ";" & Me.Param(0))
                .BringToFront()
                .Show()
                Me.PrintMode = True
                ' The grid edits already in ame_sys_sign must stay until the report has read them,
                ' so the restore waits for the viewer's cursor to change.
                AddHandler .CRV.CursorChanged, AddressOf Delegate_MyResetSignature
            End With

        ElseIf sender Is Me.M_SAVE Then
            ' Save works only in template upkeep mode. In normal mode the button just closes the
            ' form.
            If Me.C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then
                If Me.C_PRO_PRINT.Text.Trim = "" Then
                    MsgBox("The template name cannot be blank. Please specify a name.", MsgBoxStyle.Exclamation, AppMsg)
                    Me.C_PRO_PRINT.Focus()
                    ' DialogResult None together with Exit Sub keeps the dialog open for
                    ' correction.
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If

                Select Case Me.Tag
                    Case "EDIT"
                        ' The duplicate name check skips the template's own line, so keeping its
                        ' current name is allowed.
                        If Exist("ame_sys_pro_pri_2", "var_modid", {"var_modid", "=", "AR-PY-SD", "AND", "int_line", "<>", Me.C_PRO_PRINT.Tag, "AND", "var_name", "=", Me.C_PRO_PRINT.Text.Trim}, {"template name", Me.C_PRO_PRINT.Text.Trim}, True) = True Then
                            DialogResult = Windows.Forms.DialogResult.None
                            Exit Sub
                        End If
                        Me.MAX_LINE = ToDouble(Me.C_PRO_PRINT.Tag, 0)

                        UpdateTable("ame_sys_pro_pri_2", {"var_modid", "=", "AR-PY-SD", "AND", "int_line", "=", Me.C_PRO_PRINT.Tag},
                                    "var_name", Me.C_PRO_PRINT.Text.Trim, "var_desc", MyCondition, "tin_per", If(Me.K_PRO_PRINT.Checked, 1, 0))

                    Case Else
                        If Exist("ame_sys_pro_pri_2", "var_modid", {"var_modid", "=", "AR-PY-SD", "AND", "var_name", "=", Me.C_PRO_PRINT.Text.Trim}, {"template name", Me.C_PRO_PRINT.Text.Trim}, True) = True Then
                            DialogResult = Windows.Forms.DialogResult.None
                            Exit Sub
                        End If
                        Me.MAX_LINE = CInt(GetTable("ame_sys_pro_pri_2", "COALESCE(MAX(int_line), 0) + 1", Nothing, {"var_modid", "=", "AR-PY-SD"}, Nothing, Nothing)(0)(0))

                        InsertTable("ame_sys_pro_pri_2", "int_line", Me.MAX_LINE, "var_modid", "AR-PY-SD", "var_name", Me.C_PRO_PRINT.Text.Trim, "var_desc", MyCondition, "tin_per", If(Me.K_PRO_PRINT.Checked, 1, 0))

                End Select

                ' All signature rows of the line are deleted first, so the rows added below can be
                ' inserted without clashing with old sort orders.
                DeleteTable("ame_sys_sign", "var_id", "=", "AR-PY-SD", "AND", "int_line", "=", Me.MAX_LINE) '<-- hapus dulu
                Me.DGV.EndEdit()
                ' Values are added by position (var_id, int_line, int_sortor, desc1, desc2,
                ' employee, display, per1, per2, per3), with int_sortor taken as grid row index
                ' plus one.
                Me.DGV.Rows.Cast(Of DataGridViewRow).ToList.ForEach(Sub(r) Ds.Tables(0).Rows.Add("AR-PY-SD", Me.MAX_LINE, r.Index + 1, NullOK(r.Cells(1).Value), NullOK(r.Cells(2).Value), NullOK(r.Cells(3).Value), ToBoolean(r.Cells(0).Value), ToBoolean(r.Cells(4).Value), ToBoolean(r.Cells(5).Value), ToBoolean(r.Cells(6).Value)))

                ' The command builder produces the insert commands that Update needs for the
                ' adapter's select.
                Dim cmdb = New MySql.Data.MySqlClient.MySqlCommandBuilder(Da(0))
                Da(0).Update(Ds.Tables(0))
                DialogResult = Windows.Forms.DialogResult.OK
            End If

        End If
        ' Reached after Print and after a successful Save. FormClosed then decides whether to
        ' restore the signature rows.
        Me.Close()
    End Sub

#Region "Button"
    Public Sub BTN_GRID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_GRID.Click
        Try
            Dim curRow As DataGridViewRow = Me.DGV.Rows(Me.DGV.CurrentCell.RowIndex)
            ' The attached grid button's Tag names the column it serves. Only the Employee ID
            ' column opens a lookup.
            Select Case Me.BTN_GRID.Tag
                Case "Employee ID"
                    With New DIALOG
                        .UserLinkEmployee = True
                        .Pro_ProcedureName = "AME_PRO_DIALOG_MT_EMP"
                        ' The employee dialog starts from the cell's current value, and the first
                        ' column of the picked row becomes the new value.
                        .Pro_Param.Add(curRow.Cells("Employee ID").Value)
                        .Pro_Param.Add("TRUE")
                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim SelectedRow As DataGridViewRow = .dgv.SelectedRows(0)
                            curRow.Cells("Employee ID").Value = SelectedRow.Cells(0).Value
                        End If
                    End With
            End Select
            ' Committing the edit raises CellValueChanged, which writes the new employee to
            ' ame_sys_sign.
            Me.DGV.EndEdit()
            Me.DGV.Select()

        Catch ex As Exception
            Loading_Message(MSG_TYPE.Group, MSG_KEY.Information, ex.Message)
        End Try
    End Sub
#End Region

    Public Sub C_HEADER_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C_HEADER.SelectedIndexChanged, C_PRO_PRINT.SelectedIndexChanged
        ' Only user-driven changes are handled. Values set from code while a profile is applied
        ' are ignored, so applying a profile does not start another refresh.
        If sender.Focused Then
            If sender Is Me.C_HEADER Then
                MyVisible()
            Else
                MyRefreshProfilePrinting(True)
            End If
        End If
    End Sub

    Public Sub K_LOGO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles K_LOGO.CheckedChanged
        If sender.Focused Then
            MyVisible()
        End If
    End Sub

    Public Sub B_LOGO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_LOGO.Click
        Dim OFD As New OpenFileDialog
        OFD.Title = "Print Chosen Logo"
        OFD.Filter = "(Image Files)|*.jpg;*.png;*.bmp;*.gif;*.ico|Jpg, | *.jpg|Png, | *.png|Bmp, | *.bmp|Gif, | *.gif|Ico | *.ico"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then Me.T_LOGO.Text = OFD.FileName
    End Sub

#Region "Variable"
    ''' <summary>
    ''' Set by the caller. Param(0), Param(1) and Param(2) are passed to the report, and Param(2)
    ''' also picks the standard layout.
    ''' </summary>
    Public Property Param As List(Of Object)
    Public Property UserID As String
    Public Property RoleID As String
    ''' <summary>
    ''' int_line of the template being saved, either taken from C_PRO_PRINT.Tag or newly allocated.
    ''' </summary>
    Public Property MAX_LINE As Integer
    Private WithEvents BTN_GRID As Button
#End Region


#Region "Grid"
    Public Sub DGV_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellValueChanged
        ' Header row or column events (index -1) are ignored.
        If Not e.RowIndex = -1 And Not e.ColumnIndex = -1 Then
            Dim CurRow As DataGridViewRow = Me.DGV.Rows(e.RowIndex)
            ' In template upkeep the shared rows of line 0, shown when the template has none, are
            ' not written: Save writes the grid under the template's own line.
            If Me.C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple And ToDouble(CurRow.Cells(7).Value, 0) = 0 Then Exit Sub
            ' Writes the whole row at once, keyed by the line in column 7 and sort order row index
            ' plus one, with the same cell-to-column mapping Save uses.
            UpdateTable("ame_sys_sign", {"var_id", "=", "AR-PY-SD", "AND", "int_line", "=", CurRow.Cells(7).Value, "AND", "int_sortor", "=", e.RowIndex + 1}, "var_desc1", NullOK(CurRow.Cells(1).Value), "var_desc2", NullOK(CurRow.Cells(2).Value), "var_empid", NullOK(CurRow.Cells(3).Value), "tin_per1", ToBoolean(CurRow.Cells(4).Value), "tin_per2", ToBoolean(CurRow.Cells(5).Value), "tin_per3", ToBoolean(CurRow.Cells(6).Value), "tin_display", ToBoolean(CurRow.Cells(0).Value))

            Me.EditMode = True
        End If
    End Sub

    ''' <summary>
    ''' Checkbox columns commit only when the cell is left, so EndEdit here makes a click raise
    ''' CellValueChanged at once.
    ''' </summary>
    Public Sub DGV_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellContentClick, DGV.CellContentDoubleClick
        If e.RowIndex <> -1 Then
            Select Case e.ColumnIndex
                Case 0, 4, 5, 6
                    Me.DGV.EndEdit()
            End Select
        End If
    End Sub

#Region "Delegate Printing"
    Public Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Without printing, the temporary grid edits are undone as soon as the form closes.
        If Me.EditMode And Not Me.PrintMode Then
            Me.MyResetSignature()
        End If
    End Sub

    Public Sub Delegate_MyResetSignature(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.EditMode And Me.PrintMode Then
            Dim CRV As CrystalDecisions.Windows.Forms.CrystalReportViewer = TryCast(sender, CrystalDecisions.Windows.Forms.CrystalReportViewer)
            ' The restore runs once the viewer is no longer showing the wait cursor, i.e. after
            ' the report has loaded. A sender that is not a viewer is not handled here.
            If CRV.Cursor <> Cursors.WaitCursor Then
                MyResetSignature()
            End If
        End If
    End Sub

    Public Sub MyResetSignature()
        ' Upkeep mode keeps its edits, because Save has made them the template's rows.
        If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then
            Exit Sub
        End If
        Me.DGV.EndEdit()
        Dim oCell As DataGridViewCell = Me.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(7)).FirstOrDefault
        If IsNothing(oCell) = False Then
            Dim Sortor As Integer = 0
            ' Rows are taken from DTS as loaded at form open, numbered 1, 2, 3 in their order to
            ' match the int_sortor values used for the grid.
            Me.DTS.Tables(1).Rows.Cast(Of DataRow).Where(Function(r1) ToDouble(r1(7), 0) = ToDouble(oCell.Value, 0)).ToList.ForEach(
                Sub(r1)
                    Sortor += 1
                    Me.Ds.Tables(0).Rows.Add("AR-PY-SD", ToDouble(oCell.Value, 0), Sortor, NullOK(r1(1)), NullOK(r1(2)), NullOK(r1(3)), ToBoolean(r1(0)), ToBoolean(r1(4)), ToBoolean(r1(5)), ToBoolean(r1(6)))
                End Sub)
            ' AcceptChanges followed by SetModified makes the adapter send updates against the
            ' existing keys rather than inserts.
            Ds.Tables(0).AcceptChanges()
            Me.Ds.Tables(0).Rows.Cast(Of DataRow).ToList.ForEach(Sub(r) r.SetModified())
            Dim cmdb = New MySql.Data.MySqlClient.MySqlCommandBuilder(Da(0))
            ' A row that fails to update does not stop the remaining rows from being written.
            Da(0).ContinueUpdateOnError = True
            Da(0).Update(Ds.Tables(0))
        End If
    End Sub
#End Region

#End Region
End Class
