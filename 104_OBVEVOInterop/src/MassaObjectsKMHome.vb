' Supplies a home whose transactions commit in two ordered steps: EnsureItemNumber, then
' ItemListBO.Create on the home's ds_massa under the inherited transaction; apart from this choice
' of transaction it behaves as ObjectsHome.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.BLL

Namespace OBVEVO.Interop
Public Class ObjectsKMHome
    Inherits ObjectsHome

    Public Sub New(connection As System.Data.IDbConnection, manproc_id As Guid)
        MyBase.New(connection, manproc_id)
    End Sub

    ''' <summary>
    ''' Home for estate property imports. ObjectsTransaction numbers the first pending item row and
    ''' then creates the ds_massa rows.
    ''' </summary>
    Protected Overrides Function CreateTransaction(connection As System.Data.IDbConnection) As OBVEVO.Common.CS.BLL.ITransaction
        Return New Global.App.CreditorImport.ObjectsTransaction(Me, connection)
    End Function


End Class
End Namespace

Namespace App.CreditorImport
    Class ObjectsTransaction
        Inherits HomeTransactionBase

        ''' <summary>
        ''' Typed as ObjectsHome, so any ObjectsHome subclass can build this transaction.
        ''' </summary>
        Public Sub New(massa_home As OBVEVO.Interop.ObjectsHome, connection As System.Data.IDbConnection)
            MyBase.New(massa_home, connection)
        End Sub

        Protected Overrides Sub DoCommit()
            ' Must run before the create call so the rows are saved after this step.
            EnsureItemNumber()

            ' Passes the inherited _transaction so the insert runs under that transaction object.
            OBVEVO.Data.BO.ItemListBO.Create(Home.ds_massa, _transaction)
        End Sub

    End Class

End Namespace
