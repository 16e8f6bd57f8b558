Imports OBVEVO.Data
Imports CreditorClaims

''' <summary>
''' A person creditor's contact as the claim form shows it (ContactMapper.CreateCreditor) and saves it back
''' (ContactMapper.UpdateContactFromCreditor), over a database made from the schema (the passport categories).
''' </summary>
<Collection("database")>
Public Class CreditorContactTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub SavingAPersonUnchangedKeepsThePassportIssuer()
        Dim contacts As New ContactDS()
        Dim contact = contacts.Contact.NewContactRow()
        contact.contact_id = Guid.NewGuid()
        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        contact.lastname = "Петров"
        contact.firstname = "Пётр"
        contact.middlename = "Петрович"
        contact.phone = ""
        contact.email = ""
        contact.inn = "770000000001"
        contact.ogrn = ""
        contact.passport_series = "4500"
        contact.passport_number = "123456"
        contact.passport_given = "ОВД района Арбат г. Москвы"
        contact.bank_is_structured = False
        contact.bank_requisites = ""
        contacts.Contact.AddContactRow(contact)

        ContactMapper.UpdateContactFromCreditor(contact, Nothing, ContactMapper.CreateCreditor(contact), False)

        Assert.Equal("ОВД района Арбат г. Москвы", contact.passport_given)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
