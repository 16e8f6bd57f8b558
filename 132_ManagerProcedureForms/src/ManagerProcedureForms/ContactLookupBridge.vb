' Gives bank-statement code access to contact screens. One call shows a contact in a modal
' read-only edit dialog. Another opens a modal contact lookup and returns the chosen contact's id.
' The enterprise flag is fixed at False.
Imports GARTARO.Data.CS.ImportBankStatement.Model
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup

Namespace ManagerProcedureForms

    Public Class ContactLookupBridge
        Implements IBankStatementBridge

        Public Sub OpenContactFormReadOnly(contactId As Guid, Optional owner As Form = Nothing) Implements IBankStatementBridge.OpenContactFormReadOnly
            Dim isReadOnly As Boolean = True
            Dim form As New ContactEditForm(contactId, isReadOnly)
            form.ShowDialog(owner)
            form.Dispose()
        End Sub

        Public Function OpenContactForm() As Guid Implements IBankStatementBridge.OpenContactForm
            Dim lookup As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup))
            ' The result is Guid.Empty when the lookup is cancelled or nothing is selected.
            ' Otherwise the selected row's contact_id column is cast to a Guid.
            If DirectCast(lookup, Form).ShowDialog() = DialogResult.OK AndAlso lookup.MyState.SelectItem IsNot Nothing Then
                Return CType(lookup.MyState.SelectItem("contact_id"), Guid)
            Else
                Return Guid.Empty
            End If
        End Function

        Public Function IsEnterprise() As Boolean Implements IBankStatementBridge.IsEnterprise
            Return False
        End Function

    End Class
End Namespace
