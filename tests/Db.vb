''' <summary>Test helpers: a fresh copy of db/data.sql before each test, and a UI pump.</summary>
Public MustInherit Class Db
    Protected Sub New()
        ConnectionString = "Server=localhost;Port=3306;Database=rep1;Uid=rep1;Pwd=rep1;SslMode=None;CharSet=utf8mb4"
        UID = "admin" : Custom_Client = "" : AppMsg = "Rep1"
        Using CN As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            CN.Open()
            Call New MySql.Data.MySqlClient.MySqlCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.sql")), CN).ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Function Value(SQL As String) As Object
        Return GetTable("(" & SQL & ") Q", "*")(0)(0)
    End Function
End Class
