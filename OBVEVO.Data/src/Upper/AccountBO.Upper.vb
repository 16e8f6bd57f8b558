Namespace BO

    ''' <summary>The debtors' bank accounts (DeptorAccount rows).</summary>
    Partial Public NotInheritable Class DeptorAccountBO

        ''' <summary>A new debtor account row of the data set (not yet added) with a new id, open and active.</summary>
        Public Shared Function NewDeptorAccountRow(ByVal ds As DeptorAccountDS) As DeptorAccountDS.DeptorAccountRow
            Dim row As DeptorAccountDS.DeptorAccountRow = ds.DeptorAccount.NewDeptorAccountRow()
            row.deptor_account_id = Guid.NewGuid()
            row.is_close = False
            row.is_active = True
            Return row
        End Function

    End Class

End Namespace
