Imports System.Reflection
Imports System.Runtime.Serialization
Imports OBVEVO.Data
Imports CreditorClaims

''' <summary>
''' The names of a contact's linked debtors as the contacts grid joins them (140 ContactGrid.FillDeptorProps), over
''' a database made from the schema.
''' </summary>
<Collection("database")>
Public Class ContactGridTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub ALastDebtorWithoutANameAddsNoSeparator()
        Dim contactId = Guid.NewGuid()
        Dim namedId = Guid.NewGuid()
        Dim unnamedId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", namedId)
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id) VALUES (@p0)", unnamedId)
        SchemaDatabase.Execute("INSERT INTO DeptorContacts (contact_id, deptor_id) VALUES (@p0, @p1)", contactId, namedId)
        SchemaDatabase.Execute("INSERT INTO DeptorContacts (contact_id, deptor_id) VALUES (@p0, @p1)", contactId, unnamedId)
        Dim contacts As New ContactDS()
        Dim contact = contacts.Contact.NewContactRow()
        contact.contact_id = contactId
        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        contacts.Contact.AddContactRow(contact)

        Dim grid = FormatterServices.GetUninitializedObject(GetType(ContactGrid))
        GetType(ContactGrid).GetMethod("FillDeptorProps", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {contacts})

        Assert.Equal("ООО Ромашка", contact.deptorname)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
