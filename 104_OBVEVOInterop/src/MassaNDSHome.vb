' NDS variant of ObjectsHome. CreateTransaction returns an NdsTransaction, whose DoCommit fills a
' missing or non-positive item_number on the first ItemList row and then passes the home's
' ds_massa to ItemListBO.Create inside that transaction.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.BLL

Namespace OBVEVO.Interop
Public Class MassaNDSHome
    Inherits ObjectsHome

    Public Sub New(connection As System.Data.IDbConnection, manproc_id As Guid)
        MyBase.New(connection, manproc_id)
    End Sub
    Protected Overrides Function CreateTransaction(connection As System.Data.IDbConnection) As OBVEVO.Common.CS.BLL.ITransaction
        Return New Global.App.CreditorImport.NdsTransaction(Me, connection)
    End Function
End Class
End Namespace

Namespace App.CreditorImport
    Class NdsTransaction
        Inherits HomeTransactionBase

        Public Sub New(massa_home As OBVEVO.Interop.ObjectsHome, connection As System.Data.IDbConnection)
            MyBase.New(massa_home, connection)
        End Sub

        Protected Overrides Sub DoCommit()
            ' Same sequence as CashTransaction; the NDS group is set on the row by MassaNDS, not
            ' here.
            EnsureItemNumber()

            OBVEVO.Data.BO.ItemListBO.Create(Home.ds_massa, _transaction)

        End Sub

    End Class

End Namespace
