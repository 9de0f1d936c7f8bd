''' <summary>
''' The ERP's shared helpers: the session values the host sets, the MySQL calls and the form helpers.
''' A where array is field, operator, value, then "AND"/"OR" and the next three; every value goes in
''' as a parameter.
''' </summary>
Public Module CustomModule
    Public ConnectionString As String
    Public UID As String
    Public Custom_Client As String = ""
    Public AppMsg As String

    Public Enum MSG_TYPE
        Group = 0
    End Enum
    Public Enum MSG_KEY
        Information = 9
    End Enum

#Region "Database"
    ' Appends " WHERE f1 op @W2 AND f2 op @W6 …" for the where array and adds its values.
    Private Function MyWhere(CMD As MySqlCommand, Where() As Object) As String
        If IsNothing(Where) OrElse Where.Length = 0 Then Return ""
        Dim SQL As String = " WHERE "
        For i = 0 To Where.Length - 1 Step 4
            If i > 0 Then SQL &= " " & Where(i - 1) & " "
            SQL &= Where(i) & " " & Where(i + 1) & " @W" & i + 2
            CMD.Parameters.AddWithValue("@W" & i + 2, If(Where(i + 2), DBNull.Value))
        Next
        Return SQL
    End Function

    ' Adds the values of a field, value, … list as @S1, @S2, … and returns the field names.
    Private Function MyFields(CMD As MySqlCommand, Field() As Object) As List(Of String)
        MyFields = New List(Of String)
        For i = 0 To Field.Length - 1 Step 2
            MyFields.Add(Field(i)) : CMD.Parameters.AddWithValue("@S" & MyFields.Count, If(Field(i + 1), DBNull.Value))
        Next
    End Function

    Private Function Fill(CMD As MySqlCommand) As DataSet
        Fill = New DataSet
        Using CN As New MySqlConnection(ConnectionString)
            CMD.Connection = CN
            Call New MySql.Data.MySqlClient.MySqlDataAdapter(CMD).Fill(Fill)
        End Using
    End Function

    Private Sub Execute(CMD As MySqlCommand, SQL As String)
        Using CN As New MySqlConnection(ConnectionString)
            CN.Open() : CMD.Connection = CN : CMD.CommandText = SQL
            CMD.ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetTable(Table As String, Fields As String, Optional Order As String = Nothing, Optional Where() As Object = Nothing, Optional GroupBy As String = Nothing, Optional Limit As Object = Nothing) As DataTable
        Dim CMD As New MySqlCommand
        CMD.CommandText = "SELECT " & Fields & " FROM " & Table & MyWhere(CMD, Where) & If(GroupBy <> "", " GROUP BY " & GroupBy, "") & If(Order <> "", " ORDER BY " & Order, "") & If(IsNothing(Limit), "", " LIMIT " & CInt(Limit))
        Return Fill(CMD).Tables(0)
    End Function

    ' Calls a procedure with its arguments given as name, value, …; each result set is one table.
    Public Function GetProcedure(Name As String, ParamArray Param() As Object) As DataSet
        Dim CMD As New MySqlCommand, Names As New List(Of String)
        For i = 0 To Param.Length - 1 Step 2
            Names.Add("@" & Param(i)) : CMD.Parameters.AddWithValue("@" & Param(i), If(Param(i + 1), DBNull.Value))
        Next
        CMD.CommandText = "CALL " & Name & "(" & String.Join(", ", Names) & ")"
        Return Fill(CMD)
    End Function

    ''' <summary>
    ''' One adapter a table. DS gets each table's columns and no rows; the UpdateCommand sets every
    ''' column and finds its row by Where(i), whose @names take the row's own values. Inserts come
    ''' from a MySqlCommandBuilder on the adapter.
    ''' </summary>
    Public Function MySqlDataAdapter(Table() As String, DataSetName As String, Where() As String, ByRef DS As DataSet) As MySql.Data.MySqlClient.MySqlDataAdapter()
        DS = New DataSet(DataSetName)
        Dim DA(Table.Length - 1) As MySql.Data.MySqlClient.MySqlDataAdapter
        For i = 0 To Table.Length - 1
            Dim CN As New MySqlConnection(ConnectionString)
            DA(i) = New MySql.Data.MySqlClient.MySqlDataAdapter("SELECT * FROM " & Table(i) & " WHERE FALSE", CN)
            DA(i).Fill(DS, Table(i))
            Dim Columns As List(Of String) = (From c As DataColumn In DS.Tables(Table(i)).Columns Select c.ColumnName).ToList
            Dim CMD As New MySqlCommand("UPDATE " & Table(i) & " SET " & String.Join(", ", Columns.Select(Function(c) c & " = @" & c)) & " WHERE " & Where(i), CN)
            Columns.ForEach(Sub(c) CMD.Parameters.Add(New MySqlParameter With {.ParameterName = "@" & c, .SourceColumn = c}))
            DA(i).UpdateCommand = CMD
        Next
        Return DA
    End Function

    Public Sub UpdateTable(Table As String, Where() As Object, ParamArray Field() As Object)
        Dim CMD As New MySqlCommand
        Dim Pairs As String = String.Join(", ", MyFields(CMD, Field).Select(Function(f, n) f & " = @S" & n + 1))
        Execute(CMD, "UPDATE " & Table & " SET " & Pairs & MyWhere(CMD, Where))
    End Sub

    Public Sub InsertTable(Table As String, ParamArray Field() As Object)
        Dim CMD As New MySqlCommand, Names As List(Of String) = MyFields(CMD, Field)
        Execute(CMD, "INSERT INTO " & Table & " (" & String.Join(", ", Names) & ") VALUES (" & String.Join(", ", Names.Select(Function(f, n) "@S" & n + 1)) & ")")
    End Sub

    Public Sub DeleteTable(Table As String, ParamArray Where() As Object)
        Dim CMD As New MySqlCommand
        Execute(CMD, "DELETE FROM " & Table & MyWhere(CMD, Where))
    End Sub

    ''' <summary>True when a row matches; with Show, a message names Msg(0), what it is, and Msg(1).</summary>
    Public Function Exist(Table As String, Field As String, Where() As Object, Msg() As String, Optional Show As Boolean = False) As Boolean
        Exist = GetTable(Table, Field, , Where, , 1).Rows.Count > 0
        If Exist And Show Then MsgBox("The " & Msg(0) & " """ & Msg(1) & """ already exists.", MsgBoxStyle.Exclamation, AppMsg)
    End Function
#End Region

#Region "Values"
    Public Function NullOK(Value As Object) As String
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return ""
        Return Value.ToString
    End Function

    Public Function ToBoolean(Value As Object) As Boolean
        If NullOK(Value) = "" Then Return False
        Try
            Return CBool(Value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ToDouble(Value As Object, Optional DefaultValue As Double = 0) As Double
        If IsNumeric(NullOK(Value)) Then Return CDbl(Value)
        Return DefaultValue
    End Function

    Public Function DirectoryExists(Path As String) As Boolean
        Return IO.Directory.Exists(Path)
    End Function
#End Region

#Region "Forms"
    Public Sub VisibleCtrl(Visible As Boolean, ParamArray Ctrl() As Control)
        For Each C In Ctrl
            C.Visible = Visible
        Next
    End Sub

    ' The program's own icon on each of its forms.
    Public Sub MyIcon(Form As Form)
        Try
            Form.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Loading_Message(Type As MSG_TYPE, Key As MSG_KEY, Text As String)
        MsgBox(Text, MsgBoxStyle.Information, AppMsg)
    End Sub

    ''' <summary>
    ''' Builds the grid's columns from ame_sys_grid in int_col order: a check box column for type
    ''' CHECK, else a text column; tin_button columns get the grid's attached button.
    ''' </summary>
    Public Sub GridProperty(GridID As String, ModID As String, Grid As CustomDataGridView)
        Grid.Columns.Clear()
        Dim Button As New List(Of Integer)
        For Each R As DataRow In GetTable("ame_sys_grid", "*", "int_col", {"var_gridid", "=", GridID, "AND", "var_modid", "=", ModID}).Rows
            Dim C As DataGridViewColumn = If(NullOK(R("var_type")) = "CHECK", New DataGridViewCheckBoxColumn, CType(New DataGridViewTextBoxColumn, DataGridViewColumn))
            C.Name = R("var_name") : C.HeaderText = R("var_name") : C.Width = R("int_width")
            C.Visible = ToBoolean(R("tin_visible")) : C.ReadOnly = ToBoolean(R("tin_readonly"))
            If ToBoolean(R("tin_button")) Then Button.Add(Grid.Columns.Count)
            Grid.Columns.Add(C)
        Next
        Grid.ShowButtonIndex = Button.ToArray
    End Sub
#End Region
End Module
