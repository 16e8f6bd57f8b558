' Commits imported contacts: the base class opens the transaction on construction, and DoCommit
' writes the ContactDS that ContactsHome filled during the import through ContactBO.Create.
Imports OBVEVO.Data.BO
Imports GALRIRIX.Economic
Imports OBVEVO.Common.CS.BLL
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports System.Data
Imports GALRIRIX.Objects

Namespace App.CreditorImport
Class ContactTransaction
    Inherits TransactionBase

    Protected _home As OBVEVO.Interop.ContactsHome
    Sub New(home As OBVEVO.Interop.ContactsHome, connection As IDbConnection)
        MyBase.New(connection)
        Me._home = home
    End Sub

    Protected Overrides Sub DoCommit()
        ContactBO.Create(Me._home.ContactData, _transaction) 'Process and insert tr
    End Sub


End Class
End Namespace
