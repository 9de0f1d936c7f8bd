' Lets the user choose print options for one module's document, keep them as named templates, and
' edit the signature rows printed with it. Form_Load fills DTS through a stored procedure: table 0
' holds the templates with their pipe-joined settings, and table 1 holds the signature rows for
' each template line. MyRefreshProfilePrinting copies a template's settings into the controls and
' its rows into DGV, and MyCondition turns the controls back into the same string for Save. When
' C_PRO_PRINT is a drop-down list, each grid edit is written straight to ame_sys_sign so the
' report shows it, and MyResetSignature writes the loaded rows back after the report has loaded or
' when the form closes without printing. When C_PRO_PRINT is a simple box, the form edits one
' template instead, and Save rewrites that template's row and its signature rows.
Imports CustomClass
Public Class RPT_IN
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        ' BTN_GRID_Click handles this button's clicks and picks its action by the button's Tag.
        BTN_GRID = DGV.att_Button
        Param = New List(Of Object)
        ' Da(0) writes Ds.Tables(0) to ame_sys_sign, keyed by var_id, int_line and int_sortor, so
        ' Save and MyResetSignature must fill those three in each row they add.
        Da = MySqlDataAdapter({"ame_sys_sign"}, "FL_USER_PER_PRI", {"var_id = @var_id AND int_line = @int_line AND int_sortor = @int_sortor"}, Ds)
        ' Print, Save and Close share Menu_Click, which tells them apart by sender.
        AddHandler M_PRINT.Click, AddressOf Menu_Click
        AddHandler M_SAVE.Click, AddressOf Menu_Click
        AddHandler M_CLOSE.Click, AddressOf Menu_Click
    End Sub

    ''' <summary>
    ''' Filled in Form_Load. Table 0 lists the module's templates, and table 1 holds their signature
    ''' rows with the template line in column 7, kept as loaded for MyResetSignature to write back.
    ''' </summary>
    Private DTS As DataSet
    Private Da() As MySql.Data.MySqlClient.MySqlDataAdapter
    ''' <summary>
    ''' Rows that Save and MyResetSignature add here are sent through Da(0).
    ''' </summary>
    Private Ds As DataSet
    ''' <summary>
    ''' The logo check box shows only for header choices 0 and 2, and the path box and browse button
    ''' also need it checked. With header 1 all three are hidden and K_LOGO keeps its state.
    ''' </summary>
    Public Sub MyVisible()
        If {0, 2}.Contains(C_HEADER.SelectedIndex) Then
            K_LOGO.Visible = True
            If K_LOGO.Checked Then
                VisibleCtrl(True, {T_LOGO, B_LOGO})
            Else
                VisibleCtrl(False, {T_LOGO, B_LOGO})
            End If
        Else
            VisibleCtrl(False, {K_LOGO, T_LOGO, B_LOGO})
        End If
    End Sub
    ''' <summary>
    ''' Joins 19 settings with "|" in the order of the CTRL array in MyRefreshProfilePrinting, which
    ''' splits them back by position, so a new setting must take the same place in both. Check boxes
    ''' give 1 or 0; a string starting "0|1|2|" means first tab, paper 1, header 2.
    ''' </summary>
    Public Function MyCondition() As String
        Return TC.SelectedIndex & "|" & C_PAPER.SelectedIndex & "|" & C_HEADER.SelectedIndex & "|" & C_TYPE.SelectedIndex & "|" & C_NUM.SelectedIndex & "|" & C_DESC.SelectedIndex & "|" & C_DISC.SelectedIndex & "|" & If(K_PRE.Checked, 1, 0) & "|" & If(K_PAID.Checked, 1, 0) & "|" & If(K_VAT.Checked, 1, 0) & "|" & If(K_WHT.Checked, 1, 0) & "|" & If(K_ZERO.Checked, 1, 0) & "|" & If(K_FUN_CUR.Checked, 1, 0) & "|" & If(K_SYMBOL.Checked, 1, 0) & "|" & If(K_STATUS.Checked, 1, 0) & "|" & If(K_LOGO.Checked, 1, 0) & "|" & T_LOGO.Text.Trim & "|" & C_REP.SelectedIndex & "|" & If(K_KHR_AMT.Checked, 1, 0)
    End Function
    ''' <summary>
    ''' Settings load only when Tag is not "ADD". SelectedValueChanged is True only after the user
    ''' picks another template, and then the picked one is loaded instead of the default.
    ''' </summary>
    Public Sub MyRefreshProfilePrinting(SelectedValueChanged As Boolean)
        Try
            If Tag <> "ADD" Then
                C_PRO_PRINT.Text = ""
                ' Setting DataSource raises SelectedIndexChanged, which the Focused check in
                ' C_HEADER_SelectedIndexChanged ignores, so no second refresh starts.
                C_PRO_PRINT.ValueMember = "int_line" : C_PRO_PRINT.DisplayMember = "var_name" : C_PRO_PRINT.DataSource = DTS.Tables(0)
                ' Field i of var_desc goes to CTRL(i). If var_desc has more than 19 fields,
                ' CTRL(i) throws and the Catch shows the error; the signature grid is not reloaded.
                Dim CTRL() As Control = {TC, C_PAPER, C_HEADER, C_TYPE, C_NUM, C_DESC, C_DISC, K_PRE, K_PAID, K_VAT, K_WHT, K_ZERO, K_FUN_CUR, K_SYMBOL, K_STATUS, K_LOGO, T_LOGO, C_REP, K_KHR_AMT}
                ' A simple box means one template is being edited, and its line is kept in
                ' C_PRO_PRINT.Tag.
                If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then
                    C_PRO_PRINT.SelectedValue = C_PRO_PRINT.Tag
                    Dim DR As DataRow = (From r1 As DataRow In DTS.Tables(0).Rows Where NullOK(r1("int_line")) = NullOK(C_PRO_PRINT.SelectedValue) Select r1).FirstOrDefault
                    Dim Val() As String = NullOK(DR("var_desc")).Split("|")
                    ' The stored strings convert back by VB rules: "2" becomes index 2, and "1" or
                    ' "0" becomes True or False.
                    For i = 0 To Val.Length - 1
                        If TypeOf CTRL(i) Is TabControl Then
                            TryCast(CTRL(i), TabControl).SelectedIndex = Val(i)
                        ElseIf TypeOf CTRL(i) Is ComboBox Then
                            TryCast(CTRL(i), ComboBox).SelectedIndex = Val(i)
                        ElseIf TypeOf CTRL(i) Is CheckBox Then
                            TryCast(CTRL(i), CheckBox).Checked = Val(i)
                        ElseIf TypeOf CTRL(i) Is TextBox Then
                            TryCast(CTRL(i), TextBox).Text = Val(i)
                        End If
                    Next
                    K_PRO_PRINT.Checked = ToBoolean(DR("tin_per2"))
                    MyVisible()
                Else
                    ' The template list can be changed only when at least one template has
                    ' tin_per1 = 1.
                    C_PRO_PRINT.Enabled = Not IsNothing((From r1 As DataRow In DTS.Tables(0).Rows Where r1("tin_per1") = 1).FirstOrDefault)
                    ' The row with tin_focus = 1 is the template chosen by default.
                    Dim DR As DataRow = (From r1 As DataRow In DTS.Tables(0).Rows Where r1("tin_focus") = 1).FirstOrDefault
                    ' With no default template on first load, nothing is selected, the tabs are
                    ' locked, and the controls are left as they are.
                    If IsNothing(DR) And Not SelectedValueChanged Then
                        C_PRO_PRINT.SelectedValue = -1 : TC.Enabled = False
                    ElseIf Not SelectedValueChanged Then
                        C_PRO_PRINT.SelectedValue = DR("int_line")
                    Else
                        ' After a user pick, the row is found by the picked value; no match leaves
                        ' DR Nothing and the controls unchanged.
                        DR = (From r1 As DataRow In DTS.Tables(0).Rows Where NullOK(r1("int_line")) = NullOK(C_PRO_PRINT.SelectedValue)).FirstOrDefault
                    End If
                    If Not IsNothing(DR) Then
                        ' tin_per2 decides whether the user may change the loaded settings.
                        TC.Enabled = ToBoolean(DR("tin_per2"))
                        Dim Val() As String = NullOK(DR("var_desc")).Split("|")
                        For i = 0 To Val.Length - 1
                            If TypeOf CTRL(i) Is TabControl Then
                                TryCast(CTRL(i), TabControl).SelectedIndex = Val(i)
                            ElseIf TypeOf CTRL(i) Is ComboBox Then
                                TryCast(CTRL(i), ComboBox).SelectedIndex = Val(i)
                            ElseIf TypeOf CTRL(i) Is CheckBox Then
                                TryCast(CTRL(i), CheckBox).Checked = Val(i)
                            ElseIf TypeOf CTRL(i) Is TextBox Then
                                TryCast(CTRL(i), TextBox).Text = Val(i)
                            End If
                        Next
                        K_PRO_PRINT.Checked = ToBoolean(DR("tin_per2")) : MyVisible()
                    End If
                End If
            End If
            ' Grid rows take the ItemArray as is, so grid columns equal table 1's: 0 display flag,
            ' 1 and 2 texts, 3 employee, 4 to 6 flags, 7 line.
            DGV.Rows.Clear() : Call (From r1 As DataRow In DTS.Tables(1).Rows Where ToDouble(r1("int_line")) = ToDouble(C_PRO_PRINT.SelectedValue)).ToList.ForEach(Sub(ByVal r1 As DataRow) DGV.Rows.Add(r1.ItemArray))
            If DGV.RowCount = 0 Then Call (From r1 As DataRow In DTS.Tables(1).Rows Where ToDouble(r1("int_line")) = 0).ToList.ForEach(Sub(ByVal r1 As DataRow) DGV.Rows.Add(r1.ItemArray))
        Catch ex As Exception
            Loading_Message(MSG_TYPE.Group, MSG_KEY.Information, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Param(3), the module code, and Tag must be set before the form loads, since both go to the
    ''' procedure and to the refresh.
    ''' </summary>
    Public Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MyIcon(Me) : Top = 0
            GridProperty("SIGNATURE", "RPT", DGV) : DGV.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill : DGV.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' Sorting is off because the row index gives int_sortor when a cell is written and
            ' when Save rewrites the rows; a sorted grid would write values under other rows'
            ' keys.
            Call (From c As DataGridViewColumn In DGV.Columns).ToList.ForEach(Sub(ByVal c As DataGridViewColumn) c.SortMode = DataGridViewColumnSortMode.NotSortable)
            ' Every "AR-" module relabels K_WHT, while the setting keeps its place in MyCondition.
            If Param(3).ToString.Contains("AR-") Then
                K_WHT.Text = "Show ST"
            End If
            ' Other modules keep the designer items of C_TYPE.
            Select Case Param(3)
                Case "AP-PR"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Purchase Request")
                Case "AP-PO"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Purchase Order")
                Case "AP-IN"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Goods Received Note") : C_TYPE.Items.Add("Purchase Invoice")
                Case "AP-RET"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Goods Return Note")
                Case "AP-DN"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Debit Note")
                Case "AR-QUO"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Quotation")
                Case "AR-SO"
                    C_TYPE.Items.Clear() : C_TYPE.Items.Add("Sale Order")
            End Select
            ' Custom reports are listed only for a custom client; without one, the custom tab is
            ' removed after the refresh.
            If Custom_Client <> "" Then
                Dim DT As DataTable = CustomModule.GetTable("ame_sys_custom_rep T1", "T1.var_id, T1.var_name", "T1.int_line", {"T1.var_cusid", "=", Custom_Client, "AND", "T1.var_modid", "=", Param(3)})
                C_REP.ValueMember = "var_id" : C_REP.DisplayMember = "var_name" : C_REP.DataSource = DT
            End If
            ' DTS has to be loaded before MyRefreshProfilePrinting, which reads both its tables.
            DTS = GetProcedure("AME_PRO_LOAD_FL_USER_PRO_PRI_1", "P1", NullOK(Param(3)), "P2", RoleID, "P3", UID, "P4", Tag)
            MyRefreshProfilePrinting(False)
            If Custom_Client = "" Then TC.TabPages.RemoveAt(1)
        Catch ex As Exception
            Loading_Message(MSG_TYPE.Group, MSG_KEY.Information, ex.Message)
        End Try
    End Sub

    Public Sub Menu_Click(sender As Object, e As EventArgs)
        If sender Is M_PRINT Then
            ' Commits a pending cell edit so DGV_CellValueChanged writes it to ame_sys_sign before
            ' the report reads it.
            DGV.EndEdit()
            With New CrystalView
                .Name = Name
                If TC.SelectedIndex = 0 Then
                    ' For module "AP-PO" the path ends in "\File\RPT\AME_AP_PO.RPT".
                    .RepPath = Application.StartupPath & "\File\RPT\AME_" & NullOK(Param(3)).Replace("-", "_") & ".RPT"
                ElseIf C_REP.SelectedIndex <> -1 Then
                    .RepPath = Application.StartupPath & "\File\RPT\CUSTOM\" & C_REP.SelectedValue
                Else
                    ' Exit Sub skips Close, so with no custom report chosen the form stays open.
                    Exit Sub
                End If
                ' Values go to the report by position: those of RPT_PY_SD, then the other options in
                ' MyCondition's order.
                .Value.AddRange({Param(0), C_HEADER.SelectedIndex, Param(2), C_TYPE.SelectedIndex, Param(3), Param(1), If(K_LOGO.Checked, T_LOGO.Text.Trim, ""), Convert.ToInt16(K_SYMBOL.Checked), NullOK(C_PRO_PRINT.SelectedValue) & ";" & UID & ";" & Param(0)})
                .Value.AddRange({C_PAPER.SelectedIndex, C_NUM.SelectedIndex, C_DESC.SelectedIndex, C_DISC.SelectedIndex, Convert.ToInt16(K_PRE.Checked), Convert.ToInt16(K_PAID.Checked), Convert.ToInt16(K_VAT.Checked), Convert.ToInt16(K_WHT.Checked), Convert.ToInt16(K_ZERO.Checked), Convert.ToInt16(K_FUN_CUR.Checked), Convert.ToInt16(K_STATUS.Checked), Convert.ToInt16(K_KHR_AMT.Checked)})
                ' PrintMode keeps Form_FormClosed from resetting the signatures while the report
                ' may still be reading them.
                .BringToFront() : .Show() : PrintMode = True
                ' The signature rows are put back once the viewer's cursor leaves the wait cursor.
                AddHandler .CRV.CursorChanged, AddressOf Delegate_MyResetSignature
            End With
        ElseIf sender Is M_SAVE Then
            ' Save works only while a template is being edited; from the drop-down list it just
            ' closes the form.
            If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then
                If C_PRO_PRINT.Text.Trim = "" Then
                    MsgBox("The template name cannot be blank. Please specify a name.", MsgBoxStyle.Exclamation, AppMsg)
                    ' DialogResult None and Exit Sub keep the form open so the name can be
                    ' entered.
                    C_PRO_PRINT.Focus() : DialogResult = Windows.Forms.DialogResult.None : Exit Sub
                End If
                Select Case Tag
                    Case "EDIT"
                        ' The template's own line is left out, so keeping its name is no duplicate.
                        If Exist("ame_sys_pro_pri_2", "var_modid", {"var_modid", "=", Param(3), "AND", "int_line", "<>", C_PRO_PRINT.Tag, "AND", "var_name", "=", C_PRO_PRINT.Text.Trim}, {"template name", C_PRO_PRINT.Text.Trim}, True) Then
                            DialogResult = Windows.Forms.DialogResult.None : Exit Sub
                        End If
                        ' MAX_LINE carries the template's line into the signature writing below.
                        MAX_LINE = ToDouble(C_PRO_PRINT.Tag)
                        UpdateTable("ame_sys_pro_pri_2", {"var_modid", "=", Param(3), "AND", "int_line", "=", C_PRO_PRINT.Tag}, "var_name", C_PRO_PRINT.Text.Trim, "var_desc", MyCondition, "tin_per", If(K_PRO_PRINT.Checked, 1, 0))
                    Case Else
                        If Exist("ame_sys_pro_pri_2", "var_modid", {"var_modid", "=", Param(3), "AND", "var_name", "=", C_PRO_PRINT.Text.Trim}, {"template name", C_PRO_PRINT.Text.Trim}, True) Then
                            DialogResult = Windows.Forms.DialogResult.None : Exit Sub
                        End If
                        MAX_LINE = CInt(GetTable("ame_sys_pro_pri_2", "COALESCE(MAX(int_line), 0) + 1", , {"var_modid", "=", Param(3)})(0)(0))
                        InsertTable("ame_sys_pro_pri_2", "int_line", MAX_LINE, "var_modid", Param(3), "var_name", C_PRO_PRINT.Text.Trim, "var_desc", MyCondition, "tin_per", If(K_PRO_PRINT.Checked, 1, 0))
                End Select
                ' The template's signature rows are written again from the grid, int_sortor = row index + 1.
                DeleteTable("ame_sys_sign", "var_id", "=", Param(3), "AND", "int_line", "=", MAX_LINE) : DGV.EndEdit()
                ' The rows are added, so Da(0) sends them as inserts after the delete above. Cells
                ' map as in DGV_CellValueChanged, with column 0 going to the display flag.
                DGV.Rows.Cast(Of DataGridViewRow).ToList.ForEach(Sub(r) Ds.Tables(0).Rows.Add(NullOK(Param(3)), MAX_LINE, r.Index + 1, NullOK(r.Cells(1).Value), NullOK(r.Cells(2).Value), NullOK(r.Cells(3).Value), ToBoolean(r.Cells(0).Value), ToBoolean(r.Cells(4).Value), ToBoolean(r.Cells(5).Value), ToBoolean(r.Cells(6).Value)))
                ' The builder gives Da(0) its insert, update and delete commands from its select.
                Dim cmdB As New MySql.Data.MySqlClient.MySqlCommandBuilder(Da(0))
                Da(0).Update(Ds.Tables(0)) : DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
        ' Reached by Close, by Print once the viewer is shown, and by Save after writing.
        Close()
    End Sub

    ''' <summary>
    ''' Starts Word through late-bound COM, opens the document at the fixed path and makes Word
    ''' visible.
    ''' </summary>
    Private Sub OpenWordDocument()
        Dim appWord As Microsoft.Office.Interop.Word.Application = CreateObject("Word.Application")
        Dim docWord As Microsoft.Office.Interop.Word.Document = appWord.Documents.Open("D:\Test.docx")
        appWord.Visible = True
    End Sub

#Region "Button GRID"
    Public Sub BTN_GRID_Click(sender As Object, e As EventArgs) Handles BTN_GRID.Click
        Try
            ' Every branch acts on the row of the current cell.
            Dim ROW As DataGridViewRow = DGV.Rows(DGV.CurrentCell.RowIndex)
            Select Case BTN_GRID.Tag
                Case "Employee ID"
                    ' Each lookup opens DIALOG with the cell's current value and "TRUE"; on OK,
                    ' the first cell of the selected row is written back.
                    With New DIALOG
                        .UserLinkEmployee = True
                        .Pro_ProcedureName = "AME_PRO_DIALOG_MT_EMP"
                        .Pro_Param.Add(ROW.Cells("Employee ID").Value)
                        .Pro_Param.Add("TRUE")
                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim SR As DataGridViewRow = .dgv.SelectedRows(0)
                            ROW.Cells("Employee ID").Value = SR.Cells(0).Value
                        End If
                    End With
                Case "Position ID"
                    With New DIALOG
                        .Pro_ProcedureName = "AME_PRO_DIALOG_MT_POS"
                        .Pro_Param.Add(ROW.Cells("Position Id").Value)
                        .Pro_Param.Add("TRUE")
                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim SR As DataGridViewRow = .dgv.SelectedRows(0)
                            ROW.Cells("Position Id").Value = SR.Cells(0).Value
                        End If
                    End With
                Case "Attach"
                    ' The image root comes from the IMG_PATH entry in ame_sys_config, and
                    ' signatures go under its Signature folder, one folder per module.
                    Dim DefPic As String = GetTable("ame_sys_config", "COALESCE(var_name,'')", , {"var_id", "=", "IMG_PATH"})(0)(0)
                    If DirectoryExists(DefPic) Then
                        Dim openFD As New OpenFileDialog With {.Filter = "(Image Files)|*.jpg;*.jpeg;*.jpe;*.png;*.bmp|JPEG |*.jpg;*.jpeg;*.jpe|PNG |*.png|BMP |*.bmp"}
                        If openFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim DirPicPath As String = DefPic & "\Signature\" & Param(3) : If Not DirectoryExists(DirPicPath) Then My.Computer.FileSystem.CreateDirectory(DirPicPath)
                            If IO.Path.GetDirectoryName(openFD.FileName) <> DirPicPath Then
                                ' A file from elsewhere is copied in, overwriting any file of that
                                ' name, and is named by cell 5's value plus the chosen file's
                                ' extension. That name is stored in cell 6.
                                ROW.Cells(6).Value = NullOK(ROW.Cells(5).Value) & IO.Path.GetExtension(openFD.FileName) : DirPicPath &= "\" & NullOK(ROW.Cells(5).Value) & IO.Path.GetExtension(openFD.FileName)
                                My.Computer.FileSystem.CopyFile(openFD.FileName, DirPicPath, True)
                            Else
                                ' A file already in the signature folder is not copied. Only its
                                ' own name is stored.
                                ROW.Cells(6).Value = IO.Path.GetFileName(openFD.FileName)
                            End If
                        End If
                    Else
                        MsgBox("Directory not found.", MsgBoxStyle.Exclamation, AppMsg)
                    End If
            End Select
            ' Runs after every branch, so the grid takes focus back even after a cancelled dialog.
            DGV.EndEdit() : DGV.Select()
        Catch ex As Exception
            Loading_Message(MSG_TYPE.Group, MSG_KEY.Information, ex.Message)
        End Try
    End Sub
    Public Sub C_HEADER_SelectedIndexChanged(sender As Object, e As EventArgs) Handles C_HEADER.SelectedIndexChanged, C_PRO_PRINT.SelectedIndexChanged
        ' Focused filters out changes made by code, such as the DataSource and SelectedIndex sets
        ' in MyRefreshProfilePrinting, which would otherwise rerun the refresh inside itself.
        If sender.Focused Then
            If sender Is C_HEADER Then
                MyVisible()
            Else
                MyRefreshProfilePrinting(True)
            End If
        End If
    End Sub
#End Region

    Public Sub K_LOGO_CheckedChanged(sender As Object, e As EventArgs) Handles K_LOGO.CheckedChanged
        ' Only a user click changes visibility, not the Checked value set while a template loads.
        If sender.Focused Then MyVisible()
    End Sub

    Public Sub B_LOGO_Click(sender As Object, e As EventArgs) Handles B_LOGO.Click
        Dim openFD As New OpenFileDialog With {.Title = "Print Chosen Logo", .Filter = "(Image Files)|*.jpg;*.png;*.bmp;*.gif;*.ico|Jpg, | *.jpg|Png, | *.png|Bmp, | *.bmp|Gif, | *.gif|Ico | *.ico"}
        If openFD.ShowDialog = Windows.Forms.DialogResult.OK Then T_LOGO.Text = openFD.FileName
    End Sub
    'Get Sub My Property
    Public Property Param() As List(Of Object)
    Public Property UserID() As String
    Public Property RoleID As String
    ''' <summary>
    ''' Set by Save to the template's line and read only within that same Save.
    ''' </summary>
    Public Property MAX_LINE() As Integer
    ''' <summary>
    ''' WithEvents lets BTN_GRID_Click handle the button assigned in the constructor.
    ''' </summary>
    Private WithEvents BTN_GRID As Button

#Region "DGV METHOD"
    Public Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValueChanged
        ' Header row and header column have index -1 and are skipped.
        If e.RowIndex <> -1 And e.ColumnIndex <> -1 Then
            Dim ROW As DataGridViewRow = DGV.Rows(e.RowIndex)
            ' In template upkeep the shared rows of line 0, shown when the template has none, are
            ' not written: Save writes the grid under the template's own line.
            If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple And ToDouble(ROW.Cells(7).Value) = 0 Then Exit Sub
            ' Each edit is written at once to the row keyed by module, the row's line in cell 7
            ' and its position + 1, so the report prints it. EditMode then asks for a reset on
            ' close or after printing.
            UpdateTable("ame_sys_sign", {"var_id", "=", Param(3), "AND", "int_line", "=", ROW.Cells(7).Value, "AND", "int_sortor", "=", e.RowIndex + 1}, {"var_desc1", NullOK(ROW.Cells(1).Value), "var_desc2", NullOK(ROW.Cells(2).Value), "var_empid", NullOK(ROW.Cells(3).Value), "tin_per1", ToBoolean(ROW.Cells(4).Value), "tin_per2", ToBoolean(ROW.Cells(5).Value), "tin_per3", ToBoolean(ROW.Cells(6).Value), "tin_display", ToBoolean(ROW.Cells(0).Value)})
            EditMode = True
        End If
    End Sub
    Public Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick, DGV.CellContentDoubleClick
        If e.RowIndex <> -1 Then
            Select Case e.ColumnIndex
                ' These columns are read as booleans. Ending the edit on the click commits the new
                ' state at once, so DGV_CellValueChanged runs without the user leaving the cell.
                Case 0, 4, 5, 6
                    DGV.EndEdit()
            End Select
        End If
    End Sub
#End Region

    ''' <summary>
    ''' EditMode means a cell was written to ame_sys_sign, and PrintMode means a report viewer was
    ''' opened.
    ''' </summary>
    Private EditMode As Boolean, PrintMode As Boolean
    Public Sub Form_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Without printing, the loaded values are written back on close; after printing, the
        ' viewer's handler does it.
        If EditMode And Not PrintMode Then MyResetSignature()
    End Sub
    ''' <summary>
    ''' Runs on each cursor change of the viewer. The reset waits until the cursor is no longer the
    ''' wait cursor, taken as the report having loaded.
    ''' </summary>
    Public Sub Delegate_MyResetSignature(sender As Object, e As EventArgs)
        If EditMode And PrintMode Then
            Dim CRV As CrystalDecisions.Windows.Forms.CrystalReportViewer = TryCast(sender, CrystalDecisions.Windows.Forms.CrystalReportViewer)
            If CRV.Cursor <> Cursors.WaitCursor Then MyResetSignature()
        End If
    End Sub
    Public Sub MyResetSignature()
        ' While a template is being edited, the grid is the template's content and Save writes it,
        ' so there is nothing to restore.
        If C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple Then Exit Sub
        DGV.EndEdit() : Dim Sortor As Integer : Dim LineCell As DataGridViewCell = (From R As DataGridViewRow In DGV.Rows Select R.Cells(7)).FirstOrDefault
        If Not IsNothing(LineCell) Then
            ' Rows come from DTS, which holds the values as loaded before any edit, and their
            ' order gives int_sortor 1, 2, 3 as the grid did.
            Call (From r1 As DataRow In DTS.Tables(1).Rows Where ToDouble(r1(7)) = ToDouble(LineCell.Value)).ToList.ForEach(Sub(ByVal r1 As DataRow)
                                                                                                                   Sortor += 1
                                                                                                                   Ds.Tables(0).Rows.Add(NullOK(Param(3)), ToDouble(LineCell.Value), Sortor, NullOK(r1(1)), NullOK(r1(2)), NullOK(r1(3)), ToBoolean(r1(0)), ToBoolean(r1(4)), ToBoolean(r1(5)), ToBoolean(r1(6)))
                                                                                                               End Sub)

            ' AcceptChanges followed by SetModified turns the added rows into modified ones, so
            ' Da(0) sends updates to the existing keys instead of inserts.
            Ds.Tables(0).AcceptChanges() : Call (From r As DataRow In Ds.Tables(0).Rows).ToList.ForEach(Sub(ByVal r As DataRow) r.SetModified())

            Dim cmdA As New MySql.Data.MySqlClient.MySqlCommandBuilder(Da(0))
            ' ContinueUpdateOnError lets the remaining rows be written when one update fails.
            Da(0).ContinueUpdateOnError = True : Da(0).Update(Ds.Tables(0))
        End If
    End Sub
End Class
