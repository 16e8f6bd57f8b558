Namespace AccountDSTableAdapters

    ''' <summary>Reads and writes the accounts of procedures (Account rows).</summary>
    Public Class AccountTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Account", "SELECT A.* FROM Account AS A", "account_id")
        End Sub

        Public Function FillByManProcId(ByVal table As AccountDS.AccountDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "A.manproc_id = @p0 ORDER BY A.account_name", manProcId)
        End Function

    End Class

    ''' <summary>Reads and writes the money operations of accounts (AccountTransaction rows).</summary>
    Public Class AccountTransactionTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("AccountTransaction", "SELECT T.* FROM AccountTransaction AS T", "transaction_id")
        End Sub

        Public Function FillByAccountId(ByVal table As AccountDS.AccountTransactionDataTable, ByVal accountId As Guid) As Integer
            Return FillWhere(table, "T.account_id = @p0 ORDER BY T.transaction_date", accountId)
        End Function

        ''' <summary>The operations of all accounts of a procedure.</summary>
        Public Function FillByManProcId(ByVal table As AccountDS.AccountTransactionDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "T.account_id IN (SELECT A.account_id FROM Account AS A WHERE A.manproc_id = @p0) ORDER BY T.transaction_date", manProcId)
        End Function

    End Class

    ''' <summary>Reads and writes the categories of money operations (AccountCategory rows).</summary>
    Public Class AccountCategoryTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("AccountCategory", "SELECT AC.* FROM AccountCategory AS AC", "category_id")
        End Sub

        Public Function Fill(ByVal table As AccountDS.AccountCategoryDataTable) As Integer
            Return FillWhere(table, "ORDER BY AC.category_name")
        End Function

    End Class

End Namespace
