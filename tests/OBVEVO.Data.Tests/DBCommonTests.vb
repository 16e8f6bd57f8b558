Imports OBVEVO.Data

''' <summary>The rules the BOs and forms rest on: reference ids and row values.</summary>
Public Class DBCommonTests

    <Fact>
    Public Sub GetGuidIsTheFixedIdOfTheReferenceRow()
        Assert.Equal(New Guid("00000001-0000-0000-0000-000000000000"), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation))
        Assert.Equal(New Guid("0000000B-0000-0000-0000-000000000000"), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
        Assert.Equal(DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.GetProcedureType(New Guid("00000009-0000-0000-0000-000000000000")))
        ' A member whose row id differs from its value carries it in EnumGuid.
        Dim immovable = New Guid("00000016-0000-0000-0000-000000000000")
        Assert.Equal(immovable, DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty))
        Assert.Equal(DBCommon.SystemPersonalItemGroups.ImmovableProperty, DBCommon.GetPersonalItemGroup(immovable))
        Assert.Equal(DBCommon.SystemItemGroups.DeptorsDebt, DBCommon.GetItemGroup(New Guid("0000000F-0000-0000-0000-000000000000")))
        Assert.Equal(DBCommon.SystemItemGroups.None, DBCommon.GetItemGroup(Guid.NewGuid()))
    End Sub

    <Fact>
    Public Sub SetDbValueStoresNullForEmptyInputAndReadsTextAsTheColumnKind()
        Dim table As New DataTable()
        table.Columns.Add("note", GetType(String))
        table.Columns.Add("sum", GetType(Decimal))
        table.Columns.Add("flag", GetType(Boolean))
        table.Columns.Add("id", GetType(Guid))
        Dim row = table.NewRow()

        DBCommon.SetDbValue(row, "note", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "id", Guid.Empty.ToString(), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(row, "sum", (1234.5D).ToString("N2"), DBCommon.DBTypeEnum.Currency)
        DBCommon.SetDbValue(row, "flag", "True", DBCommon.DBTypeEnum.Boolean)

        Assert.True(row.IsNull("note"))
        Assert.True(row.IsNull("id"))
        Assert.Equal(1234.5D, CDec(row("sum")))
        Assert.True(CBool(row("flag")))
        Assert.Equal(String.Empty, DBCommon.StringDBValue(row, "note"))
        Assert.Equal(7, DBCommon.IntDBValue(row, "note", 7))
    End Sub
End Class
