Namespace BO

    ''' <summary>The accounts of the procedures (Account rows).</summary>
    Partial Public NotInheritable Class AccountBO

        ''' <summary>A new account row of the data set (not yet added) with a new id, shown in reports.</summary>
        Public Shared Function NewAccountRow(ByVal ds As AccountDS) As AccountDS.AccountRow
            Dim row As AccountDS.AccountRow = ds.Account.NewAccountRow()
            row.account_id = Guid.NewGuid()
            row.inreport = True
            row.is_main = False
            Return row
        End Function

        ''' <summary>All accounts of all procedures, by procedure and name.</summary>
        Public Shared Function GetAllForSearch() As AccountDS
            Dim result As New AccountDS()
            Dim adapter As New UpperTableAdapter("Account", "SELECT A.* FROM Account AS A", "account_id")
            adapter.Fill(result.Account, "ORDER BY A.manproc_id, A.account_name")
            Return result
        End Function

    End Class

    ''' <summary>The money operations of the accounts (AccountTransaction rows).</summary>
    Partial Public NotInheritable Class AccountTransactionBO

        ''' <summary>A new operation row of the data set (not yet added) with a new id, dated now.</summary>
        Public Shared Function NewAccountTransactionRow(ByVal ds As AccountDS) As AccountDS.AccountTransactionRow
            Dim row As AccountDS.AccountTransactionRow = ds.AccountTransaction.NewAccountTransactionRow()
            row.transaction_id = Guid.NewGuid()
            row.transaction_date = Date.Today
            row.date_created = Date.Now
            Return row
        End Function

    End Class

    ''' <summary>The categories and groups of the money operations and property (AccountCategory rows).</summary>
    Partial Public NotInheritable Class AccountCategoryBO

        Private Shared Function Adapter() As UpperTableAdapter
            Return New UpperTableAdapter("AccountCategory", "SELECT AC.* FROM AccountCategory AS AC", "category_id")
        End Function

        ''' <summary>The categories of one type (for example "G", the groups of a citizen's property), by name.</summary>
        Public Shared Function GetByType(ByVal type As String) As AccountDS
            Dim result As New AccountDS()
            Adapter().Fill(result.AccountCategory, "AC.category_type = @p0 ORDER BY AC.category_name", type)
            Return result
        End Function

        ''' <summary>Adds a category of the type with the name and returns its id.</summary>
        Public Shared Function Create(ByVal name As String, ByVal type As String) As Guid
            Dim id As Guid = Guid.NewGuid()
            Adapter().Run("INSERT INTO AccountCategory (category_id, category_name, category_type) VALUES (@p0, @p1, @p2)", id, name, type)
            Return id
        End Function

    End Class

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
