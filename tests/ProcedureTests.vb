''' <summary>The procedures the dialogs read, and CustomModule's where arrays.</summary>
Public Class ProcedureTests
    Inherits Db

    ''' <summary>
    ''' Runs the dialog's employee procedure with P1 as the current id, P2 as the active filter text
    ''' and P3 as the linked flag, and returns column 0 of each row of the first table, in row
    ''' order.
    ''' </summary>
    Private Shared Function Employees(Current As Object, Active As String, Linked As Boolean) As Object()
        Return GetProcedure("AME_PRO_DIALOG_MT_EMP", "P1", Current, "P2", Active, "P3", Linked).Tables(0).Select.Select(Function(r) r(0)).ToArray
    End Function

    <Fact>
    Public Sub EmployeeLookup_ListsTheCurrentIdFirst_AndFiltersActiveAndLinked()
        Assert.Equal({"E002", "E001"}, Employees("E002", "TRUE", True))
        Assert.Equal({"E001", "E002", "E004"}, Employees(DBNull.Value, "TRUE", False))
        ' Even with the "FALSE" filter, the current id E003 still leads the list, ahead of the
        ' other matches.
        Assert.Equal({"E003", "E001", "E002"}, Employees("E003", "FALSE", True))
    End Sub

    <Fact>
    Public Sub TemplateLoad_TakesTheUsersFlagsElseTheRoles_AsNumbers_AndAllTemplatesInUpkeep()
        Dim T = GetProcedure("AME_PRO_LOAD_FL_USER_PRO_PRI_1", "P1", "AR-PY-SD", "P2", "ADMIN", "P3", "admin", "P4", Nothing).Tables(0).Select
        ' Each value goes through CLng, so the check holds whatever integer type the columns come
        ' back as; row 1 has int_line 2 and all three flags 0.
        Assert.Equal({1L, 1L, 1L, 2L, 0L, 0L, 0L}, {T(0)("tin_per1"), T(0)("tin_per2"), T(0)("tin_focus"), T(1)("int_line"), T(1)("tin_per1"), T(1)("tin_per2"), T(1)("tin_focus")}.Select(Function(v) CLng(v)))
        ' The flag must come back as a number, not a Boolean.
        Assert.IsNotType(Of Boolean)(T(0)("tin_focus"))
        ' For CLERK, the P4 value decides the outcome: "RPT_PY_SD" gives no rows while "ADD" gives
        ' two.
        Assert.Empty(GetProcedure("AME_PRO_LOAD_FL_USER_PRO_PRI_1", "P1", "AR-PY-SD", "P2", "CLERK", "P3", "vanna", "P4", "RPT_PY_SD").Tables(0).Rows)
        Assert.Equal(2, GetProcedure("AME_PRO_LOAD_FL_USER_PRO_PRI_1", "P1", "AR-PY-SD", "P2", "CLERK", "P3", "vanna", "P4", "ADD").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub WhereArrays_JoinWithAndOr_AndExistFindsMatches()
        ' Triples of column, operator and value are joined by "OR", so E001 and E003 each meet at
        ' least one condition.
        Assert.Equal({"E001", "E003"}, GetTable("ame_mt_emp", "var_empid", "var_empid", {"tin_active", "=", 0, "OR", "var_userid", "=", "admin"}).Select.Select(Function(r) r(0)))
        ' With "AND", no row meets both conditions, so Exist returns False.
        Assert.False(Exist("ame_mt_emp", "var_empid", {"tin_active", "=", 0, "AND", "var_userid", "=", "admin"}, {"employee", "E001"}))
        DeleteTable("ame_mt_emp", "var_userid", "=", "sophal", "OR", "var_empid", "=", "E004")
        ' The OR delete removes every row matching either condition, leaving two.
        Assert.Equal(2, GetTable("ame_mt_emp", "var_empid").Rows.Count)
    End Sub
End Class
