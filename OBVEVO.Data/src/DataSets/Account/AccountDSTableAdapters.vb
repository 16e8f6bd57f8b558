Namespace AccountDSTableAdapters

    ''' <summary>Reads and writes the accounts of procedures (Account rows).</summary>
    Public Class AccountTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Account", "SELECT A.* FROM Account AS A", "account_id")
        End Sub

        Public Function Fill(ByVal table As AccountDS.AccountDataTable) As Integer
            Return FillWhere(table, "ORDER BY A.account_name")
        End Function

        Public Function FillById(ByVal table As AccountDS.AccountDataTable, ByVal accountId As Guid) As Integer
            Return FillWhere(table, "A.account_id = @p0", accountId)
        End Function

        Public Function FillByManProcId(ByVal table As AccountDS.AccountDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "A.manproc_id = @p0 ORDER BY A.account_name", manProcId)
        End Function

        Public Function FillByGroup(ByVal table As AccountDS.AccountDataTable, ByVal manProcId As Guid, ByVal accountGroup As Integer) As Integer
            Return FillWhere(table, "A.manproc_id = @p0 AND A.account_group = @p1 ORDER BY A.account_name", manProcId, accountGroup)
        End Function

        ''' <summary>The accounts shown (or not) in the accounting summary; unset counts as shown.</summary>
        Public Function FillByShowInSummary(ByVal table As AccountDS.AccountDataTable, ByVal manProcId As Guid, ByVal show As Boolean) As Integer
            Return FillWhere(table, "A.manproc_id = @p0 AND COALESCE(A.is_show_in_accounting_summary, TRUE) = @p1 ORDER BY A.account_name", manProcId, show)
        End Function

        Public Function UpdateColumn(ByVal accountId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE Account SET " & column & " = @p0 WHERE account_id = @p1", value, accountId)
        End Function

    End Class

    ''' <summary>Reads and writes the money operations of accounts (AccountTransaction rows).</summary>
    Public Class AccountTransactionTableAdapter
        Inherits TableAdapterBase

        ''' <summary>The operations of a procedure: those of its accounts.</summary>
        Private Const OfProcedure As String = "T.account_id IN (SELECT A.account_id FROM Account AS A WHERE A.manproc_id = @p0)"

        Public Sub New()
            MyBase.New("AccountTransaction", "SELECT T.* FROM AccountTransaction AS T", "transaction_id")
        End Sub

        ''' <summary>An operation, and the other leg of a transfer first made with it (same merge_id).</summary>
        Public Function FillById(ByVal table As AccountDS.AccountTransactionDataTable, ByVal transactionId As Guid) As Integer
            Return FillWhere(table, "T.transaction_id = @p0 OR T.merge_id = (SELECT M.merge_id FROM AccountTransaction AS M WHERE M.transaction_id = @p0)" &
                             " ORDER BY CASE WHEN T.transaction_id = @p0 THEN 0 ELSE 1 END", transactionId)
        End Function

        Public Function FillByAccountId(ByVal table As AccountDS.AccountTransactionDataTable, ByVal accountId As Guid) As Integer
            Return FillWhere(table, "T.account_id = @p0 ORDER BY T.transaction_date", accountId)
        End Function

        ''' <summary>The operations of all accounts of a procedure.</summary>
        Public Function FillByManProcId(ByVal table As AccountDS.AccountTransactionDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, OfProcedure & " ORDER BY T.transaction_date", manProcId)
        End Function

        ''' <summary>The operations of a procedure that meet a condition on T (values from @p1 on).</summary>
        Public Function FillByManProcIdWhere(ByVal table As AccountDS.AccountTransactionDataTable, ByVal manProcId As Guid, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, OfProcedure & " AND " & condition & " ORDER BY T.transaction_date", {CObj(manProcId)}.Concat(values).ToArray())
        End Function

        ''' <summary>The operations tied to an object by one of their link columns (sale_item_id, cur_claim_id …).</summary>
        Public Function FillByLink(ByVal table As AccountDS.AccountTransactionDataTable, ByVal column As String, ByVal id As Guid) As Integer
            Return FillWhere(table, "T." & column & " = @p0 ORDER BY T.transaction_date", id)
        End Function

        Public Function CountByAccountId(ByVal accountId As Guid, ByVal exceptType As Integer) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM AccountTransaction WHERE account_id = @p0 AND COALESCE(transaction_type, 0) <> @p1", accountId, exceptType))
        End Function

        Public Function UpdateColumn(ByVal keyColumn As String, ByVal key As Object, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE AccountTransaction SET " & column & " = @p0 WHERE " & keyColumn & " = @p1", value, key)
        End Function

        Public Function DeleteById(ByVal transactionId As Guid) As Integer
            Return Execute("DELETE FROM AccountTransaction WHERE transaction_id = @p0", transactionId)
        End Function

    End Class

    ''' <summary>
    ''' Reads and writes the categories of money operations and documents (AccountCategory rows);
    ''' category_type is the kind: I incomes, E expenses, D debits, P identity documents, G groups
    ''' of a citizen's property.
    ''' </summary>
    Public Class AccountCategoryTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("AccountCategory", "SELECT AC.* FROM AccountCategory AS AC", "category_id")
        End Sub

        Public Function Fill(ByVal table As AccountDS.AccountCategoryDataTable) As Integer
            Return FillWhere(table, "ORDER BY AC.category_name")
        End Function

        Public Function FillById(ByVal table As AccountDS.AccountCategoryDataTable, ByVal categoryId As Guid) As Integer
            Return FillWhere(table, "AC.category_id = @p0", categoryId)
        End Function

        Public Function FillByType(ByVal table As AccountDS.AccountCategoryDataTable, ByVal categoryType As String) As Integer
            Return FillWhere(table, "AC.category_type = @p0 ORDER BY AC.category_name", categoryType)
        End Function

        Public Function Insert(ByVal categoryId As Guid, ByVal name As String, ByVal categoryType As String) As Integer
            Return Execute("INSERT INTO AccountCategory (category_id, category_name, category_type) VALUES (@p0, @p1, @p2)", categoryId, name, categoryType)
        End Function

        Public Function UpdateName(ByVal categoryId As Guid, ByVal name As String) As Integer
            Return Execute("UPDATE AccountCategory SET category_name = @p0 WHERE category_id = @p1", name, categoryId)
        End Function

        Public Function DeleteById(ByVal categoryId As Guid) As Integer
            Return Execute("DELETE FROM AccountCategory WHERE category_id = @p0", categoryId)
        End Function

    End Class

End Namespace
