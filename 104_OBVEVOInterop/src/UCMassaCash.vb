' Wizard control for cash items whose bank picker opens the contact lookup filtered to banks. A
' chosen contact becomes a UIParameter with its full name as text and contact_id as Id, which
' MassaCash.Bank then stores.
Imports OBVEVO.Common
Namespace OBVEVO.Interop
Public Class UCMassaCash
    Inherits Economic.Objects.Massa.UCMassaCash


#Region "Properties"

    Public Property _manproc_id As Guid

#End Region

#Region "Constructors"

    Public Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function GetBank() As GALRIRIX.Economic.Import.UIParameter
        Dim frm = New UIBase.Lookup.StandartLookup.FormLookup(New UIBase.Lookup.LookupSettings("Выбор банка", {UIBase.Lookup.LFilters.ContactsBank}, UIBase.Lookup.TypeLookup.Lookup))

        Dim parameter As Economic.Import.UIParameter
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim row = CType(frm.MyState.SelectItem, Data.ContactDS.ContactRow)

            Dim displayName As String = row.ContactFullName

            parameter = New Economic.Import.UIParameter(displayName) With {.Id = row.contact_id}
        Else
            ' Any result other than OK falls back to the base control's GetBank.
            parameter = MyBase.GetBank
        End If

        Return parameter
    End Function

#End Region

End Class
End Namespace
