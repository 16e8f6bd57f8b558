' Base for import transactions that save one ObjectsHome's datasets: each derived DoCommit first
' calls an Ensure method to number the first pending row and then writes it through the same
' transaction.
Namespace App.CreditorImport
    Class HomeTransactionBase
        Inherits TransactionBase

        Protected Home As OBVEVO.Interop.ObjectsHome

        Public Sub New(massa_home As OBVEVO.Interop.ObjectsHome, connection As System.Data.IDbConnection)
            MyBase.New(connection)

            Home = massa_home
        End Sub

        Protected Overrides Sub DoCommit()
        End Sub

        ''' <summary>
        ''' Only row 0 is checked. A null or non-positive item_number becomes the stored maximum for
        ''' this manproc plus one, read inside the open transaction; for example, a last number of
        ''' 12 gives 13.
        ''' </summary>
        Protected Sub EnsureItemNumber()
            If Home.ds_massa.ItemList.Count > 0 Then
                Dim row = Home.ds_massa.ItemList(0)

                If row.Isitem_numberNull OrElse row.item_number <= 0 Then
                    row.item_number = OBVEVO.Data.BO.ItemListBO.GetLastNumber(Home._manproc_id, _transaction) + 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' DebtNumber in the debt dataset follows the same rule as item_number.
        ''' </summary>
        Protected Sub EnsureDebtNumber()
            If Home.ds_massa_deptors_debt.DeptorsDebt.Count > 0 Then
                Dim row = Home.ds_massa_deptors_debt.DeptorsDebt(0)

                If row.IsDebtNumberNull OrElse row.DebtNumber <= 0 Then
                    row.DebtNumber = OBVEVO.Data.BO.DeptorDebtsBO.GetLastNumber(Home._manproc_id, _transaction) + 1
                End If
            End If
        End Sub

    End Class

End Namespace
