Imports System.Xml.Linq
Imports GALRIRIX.Economic.Subjects
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The contacts export to XML ("ServiceExportContact"): every contact of the database wrapped as a
''' person or an organization in ContactExport.Home and written by the subjects' XML exporter.
''' </summary>
<Collection("database")>
Public Class ContactExportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "contacts-" & Guid.NewGuid().ToString("N") & ".xml")

    Private Shared Sub AddContact(type As DBCommon.ContactType, lastname As String, firstname As String, middlename As String, city As String)
        Dim ds As New ContactDS()
        Dim row = BO.ContactBO.NewContactRow(ds)
        row.type_id = DBCommon.GetGuid(type)
        row.lastname = lastname
        row.firstname = firstname
        row.middlename = middlename
        row.post_index = "101000"
        row.city = city
        row.region1 = "Москва"
        row.a_address = "ул. Тверская, 1"
        ds.Contact.AddContactRow(row)
        BO.ContactBO.Create(ds)
    End Sub

    <Fact>
    Public Sub PersonsAndOrganizationsOfTheDatabaseAreWrittenToTheFile()
        AddContact(DBCommon.ContactType.Person, "Иванов", "Иван", "Петрович", "Москва")
        AddContact(DBCommon.ContactType.Company, "ООО Ромашка", "", "", "Тверь")

        ' As the main window's export command builds the home.
        Dim home As New ContactExport.Home()
        For Each contact As ContactDS.ContactRow In BO.ContactBO.GetAll("", Nothing).Contact
            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                home.Contragents.Add(New ContactExport.Person(contact))
            Else
                home.Contragents.Add(New ContactExport.Organization(contact))
            End If
        Next
        Call New ExporterToXMLFile(home, _file).[Do]()

        Dim xml = XDocument.Load(_file)
        Dim text = xml.ToString()
        Assert.Equal("EconomicMembers", xml.Root.Name.LocalName)
        Assert.Equal(2, xml.Root.Elements().Count())
        Assert.Contains("Иванов", text)
        Assert.Contains("Петрович", text)
        Assert.Contains("ООО Ромашка", text)
        Assert.Contains("Тверь", text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
        _database.Dispose()
    End Sub
End Class
