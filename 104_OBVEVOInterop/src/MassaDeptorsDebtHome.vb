' Debtor-debt variant of ObjectsHome whose transaction factory returns a DeptorsDebtTransaction.
' On commit, that transaction numbers the first DeptorsDebt row when its number is missing or
' non-positive, then hands ds_massa_deptors_debt to DeptorDebtsBO.Create within the same
' transaction.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.BLL

Namespace OBVEVO.Interop
Public Class MassaDeptorsDebtHome
    Inherits ObjectsHome

    Public Sub New(connection As System.Data.IDbConnection, manproc_id As System.Guid)
        MyBase.New(connection, manproc_id)
    End Sub

    Protected Overrides Function CreateTransaction(connection As System.Data.IDbConnection) As OBVEVO.Common.CS.BLL.ITransaction
        Return New Global.App.CreditorImport.DeptorsDebtTransaction(Me, connection)
    End Function
End Class
End Namespace

Namespace App.CreditorImport
    Class DeptorsDebtTransaction
        Inherits HomeTransactionBase

        Public Sub New(massa_home As OBVEVO.Interop.ObjectsHome, connection As System.Data.IDbConnection)
            MyBase.New(massa_home, connection)
        End Sub

        Protected Overrides Sub DoCommit()
            EnsureDebtNumber()

            ' Writes the debt dataset, not ds_massa.
            OBVEVO.Data.BO.DeptorDebtsBO.Create(Home.ds_massa_deptors_debt, _transaction)
        End Sub

    End Class

End Namespace
