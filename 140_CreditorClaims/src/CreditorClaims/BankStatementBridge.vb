' Implements IBankStatementBridge for the bank statement import by opening contact forms. It
' offers a modal read-only contact editor and a contact lookup whose selection is returned as a
' Guid, and it gives a fixed answer to the enterprise question.
Imports GARTARO.Data.CS.ImportBankStatement.Model
Imports OBVEVO.UIBase.Lookup.StandartLookup

Namespace CreditorClaims
    Public Class BankStatementBridge
        Implements IBankStatementBridge

        Public Sub OpenContactFormReadOnly(contactId As Guid, Optional owner As System.Windows.Forms.Form = Nothing) Implements IBankStatementBridge.OpenContactFormReadOnly
            Dim isReadOnly = True
            Dim contactForm As New ContactEditForm(contactId, isReadOnly)
            contactForm.ShowDialog(owner)
            contactForm.Dispose()

        End Sub

        Public Function OpenContactForm() As System.Guid Implements IBankStatementBridge.OpenContactForm
            Using frm As New FormLookup(New OBVEVO.UIBase.Lookup.LookupSettings("Выбор контрагента", {OBVEVO.UIBase.Lookup.LSuiteFilters.ContactsAndChildren}))
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso (Not frm.MyState.SelectItem Is Nothing) Then
                    ' The selected row's contact_id value is returned as the Guid. If the lookup
                    ' is cancelled or has no selected item, the code falls through to Guid.Empty.
                    Return frm.MyState.SelectItem("contact_id")
                End If
            End Using
            Return Guid.Empty
        End Function

        Public Function IsEnterprise() As Boolean Implements IBankStatementBridge.IsEnterprise
            ' Returns False unconditionally, whatever the global g_IsEnterprise flag holds.
            Return False
        End Function

    End Class
End Namespace
