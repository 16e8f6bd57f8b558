' Wizard control for debtor debts whose debtor picker opens the contact lookup covering contacts
' and their children. An accepted choice yields a UIParameterDebitor carrying the full contact
' name and a full-form address; otherwise the base control's result is used.
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace OBVEVO.Interop
Public Class UCMassaDeptorsDebt
    Inherits Economic.Objects.Massa.UCMassaDeptorsDebt


#Region "Properties"

    Public Property _manproc_id As Guid

#End Region

#Region "Constructors"

    Public Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function GetDebitor() As GALRIRIX.Economic.Objects.Massa.UIParameterDebitor
        Dim frm As UIBase.Lookup.StandartLookup.FormLookup = New UIBase.Lookup.StandartLookup.FormLookup(New UIBase.Lookup.LookupSettings("Выбор дебитора", {UIBase.Lookup.LSuiteFilters.ContactsAndChildren}, UIBase.Lookup.TypeLookup.Lookup))

        Dim parameter As Economic.Objects.Massa.UIParameterDebitor
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim row As ContactDS.ContactRow = CType(frm.MyState.SelectItem, ContactDS.ContactRow)

            Dim displayName As String = row.ContactFullName
            ' The address is built from post_index, region1, city and a_address in StringUtils'
            ' full form. Unlike GetBank, no contact id is attached to the parameter.
            Dim address As String = StringUtils.Address(row.post_index, row.region1, row.city, row.a_address, StringUtils.AddressForm.Full)


            parameter = New Economic.Objects.Massa.UIParameterDebitor(displayName) With {.Address = address}
        Else
            parameter = MyBase.GetDebitor
        End If

        Return parameter
    End Function

#End Region

End Class
End Namespace
