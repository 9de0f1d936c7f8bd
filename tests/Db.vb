''' <summary>
''' Base of the tests: db/data.sql is loaded again before each test, the session is that of the
''' example's config (user admin, role ADMIN, no client), and every form left open is closed after.
''' </summary>
Public MustInherit Class Db
    Implements IDisposable

    Protected Sub New()
        ConnectionString = "Server=localhost;Port=3306;Database=rep1;Uid=rep1;Pwd=rep1;SslMode=None;CharSet=utf8mb4"
        UID = "admin" : Custom_Client = "" : AppMsg = "Rep1"
        Using CN As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            CN.Open()
            Call New MySql.Data.MySqlClient.MySqlCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.sql")), CN).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(f) f.Close())
    End Sub

    ' Opens a dialog as the host does: Param, RoleID, then for template upkeep Tag, a Simple
    ' C_PRO_PRINT whose Tag is the template's line, and Save shown. With Dialog, it is shown
    ' modally, as the host shows it, and Dialog runs once it has loaded.
    Protected Shared Function Host(Of T As Form)(F As T, Param As Object(), Mode As String, Line As Integer, Dialog As Action(Of T)) As T
        Dim O As Object = F
        O.Param.AddRange(Param) : O.RoleID = "ADMIN"
        If Mode <> "" Then F.Tag = Mode : O.C_PRO_PRINT.DropDownStyle = ComboBoxStyle.Simple : O.C_PRO_PRINT.Tag = Line : O.M_SAVE.Visible = True
        If IsNothing(Dialog) Then F.Show() : Application.DoEvents() Else Modal(Sub() F.ShowDialog(), Sub(M) Dialog(F))
        Return F
    End Function

    Protected Shared Function PySd(Optional Mode As String = Nothing, Optional Line As Integer = 0, Optional Dialog As Action(Of Rep1.RPT_PY_SD) = Nothing) As Rep1.RPT_PY_SD
        Return Host(New Rep1.RPT_PY_SD, {"1", "1", 0}, Mode, Line, Dialog)
    End Function

    Protected Shared Function Inv(Optional Type As String = "AR-IN", Optional Mode As String = Nothing, Optional Line As Integer = 0, Optional Dialog As Action(Of Rep1.RPT_IN) = Nothing) As Rep1.RPT_IN
        Return Host(New Rep1.RPT_IN, {"1", "1", 0, Type}, Mode, Line, Dialog)
    End Function

    ' Runs Act while a timer hands the first modal form that opens (a message box, DIALOG) to Reply.
    Protected Shared Sub Modal(Act As Action, Reply As Action(Of Form))
        Using T As New Timer With {.Interval = 50}
            AddHandler T.Tick, Sub()
                                   Dim M As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                   If M IsNot Nothing Then T.Stop() : Reply(M)
                               End Sub
            T.Start() : Act()
        End Using
    End Sub

    ' The text of the message box that Act shows, which is then closed; "" when none shows.
    Protected Shared Function Message(Act As Action) As String
        Dim Text As String = ""
        Modal(Act, Sub(M)
                       Text = M.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(M)
                       M.Close()
                   End Sub)
        Return Text
    End Function

    Protected Shared Sub Pump(Done As Func(Of Boolean))
        Dim Until As Date = Now.AddSeconds(10)
        Do Until Done() OrElse Now > Until
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Loop
    End Sub

    Protected Shared Function Sign(Modid As String, Line As Integer, Sortor As Integer, Optional Field As String = "var_desc1") As Object
        Return GetTable("ame_sys_sign", Field, , {"var_id", "=", Modid, "AND", "int_line", "=", Line, "AND", "int_sortor", "=", Sortor})(0)(0)
    End Function

    Protected Shared Function Rows(Table As String, Fields As String, Order As String, ParamArray Where() As Object) As DataRow()
        Return GetTable(Table, Fields, Order, Where).Select
    End Function

    Protected Shared Function Viewer() As Rep1.CrystalView
        Return Application.OpenForms.OfType(Of Rep1.CrystalView).FirstOrDefault
    End Function
End Class
