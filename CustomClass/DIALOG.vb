''' <summary>
''' A lookup: runs Pro_ProcedureName with Pro_Param as P1, P2, … and UserLinkEmployee after them and
''' lists result 1 in dgv. Picking a row (double-click or OK) closes it with DialogResult.OK and
''' that row selected.
''' </summary>
Public Class DIALOG
    Inherits Form

    Public Property Pro_ProcedureName As String
    Public Property Pro_Param As New List(Of Object)
    Public Property UserLinkEmployee As Boolean
    Public WithEvents dgv As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents B_OK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}

    Public Sub New()
        Controls.Add(dgv) : Controls.Add(B_OK)
        Size = New Size(480, 360) : StartPosition = FormStartPosition.CenterParent : MinimizeBox = False : ShowInTaskbar = False
        MyIcon(Me)
    End Sub

    Public Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Param As New List(Of Object)
        For Each Value In Pro_Param.Concat({UserLinkEmployee})
            Param.Add("P" & (Param.Count \ 2 + 1)) : Param.Add(Value)
        Next
        dgv.DataSource = GetProcedure(Pro_ProcedureName, Param.ToArray).Tables(0)
    End Sub

    Public Sub dgv_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        If e.RowIndex <> -1 Then dgv.Rows(e.RowIndex).Selected = True : B_OK_Click(sender, e)
    End Sub

    Public Sub B_OK_Click(sender As Object, e As EventArgs) Handles B_OK.Click
        If dgv.SelectedRows.Count > 0 Then DialogResult = DialogResult.OK
    End Sub
End Class
