''' <summary>
''' The start: does the host program's part. Opens RPT_IN for a document type, or RPT_PY_SD, with
''' ShowDialog after setting Param and RoleID, as the host does; "ADD" or "EDIT n" opens it for
''' template upkeep. Connection, user, role and client come from Example.exe.config.
''' Usage: Example.exe RPT_IN AR-IN [ADD | EDIT n] | Example.exe RPT_PY_SD [ADD | EDIT n]
''' </summary>
Module Program
    Sub Main(Args As String())
        CustomClass.ConnectionString = ConfigurationManager.AppSettings("ConnectionString")
        CustomClass.UID = ConfigurationManager.AppSettings("UserID")
        CustomClass.Custom_Client = ConfigurationManager.AppSettings("CustomClient")
        CustomClass.AppMsg = ConfigurationManager.AppSettings("AppMsg")
        Dim Form As Object, Mode As List(Of String)
        If Args.Length > 1 AndAlso Args(0) = "RPT_IN" Then
            Form = New Rep1.RPT_IN : Mode = Args.Skip(2).ToList
            Form.Param.AddRange({"1", "1", 0, Args(1)})
        ElseIf Args.Length > 0 AndAlso Args(0) = "RPT_PY_SD" Then
            Form = New Rep1.RPT_PY_SD : Mode = Args.Skip(1).ToList
            Form.Param.AddRange({"1", "1", 0})
        Else
            Console.Error.WriteLine("Usage: Example.exe RPT_IN <document type> [ADD | EDIT n] | Example.exe RPT_PY_SD [ADD | EDIT n]")
            Environment.Exit(2) : Return
        End If
        Form.RoleID = ConfigurationManager.AppSettings("RoleID")
        If Mode.Count > 0 Then
            ' Template upkeep, as the host sets it up.
            Form.Tag = Mode(0) : Form.C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple : Form.M_SAVE.Visible = True
            If Mode.Count > 1 Then Form.C_PRO_PRINT.Tag = CInt(Mode(1))
        End If
        Form.ShowDialog()
        ' A viewer opened by Preview stays until it is closed.
        Do While Application.OpenForms.Count > 0
            Application.Run(Application.OpenForms(0))
        Loop
    End Sub
End Module
