Imports OBVEVO.Data
Imports OBVEVO.Data.BO

' The data layer works on the one global DB.g_Connection, so no two tests of this assembly may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main BOs through their TableAdapters on DB.g_Connection, against a database made from the
''' schema.
''' </summary>
Public Class BusinessObjectTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private Shared Function NewDebtor(name As String, category As String) As Guid
        Dim ds As New DeptorDS()
        Dim row = DeptorBO.NewDeptorRow(ds)
        row.name = name
        row.category = category
        row.inn = "7707083893"
        ds.Deptor.AddDeptorRow(row)
        Return DeptorBO.Create(ds)
    End Function

    <Fact>
    Public Sub ProcedureIsCreatedReadWithItsNamesAndUpdated()
        Dim managerId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Петров', 'Пётр', 'Петрович')", managerId)
        Dim deptorId = NewDebtor("ООО ""Ромашка""", "Юридическое лицо")
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        row.manager_id = managerId
        row.deptor_id = deptorId
        row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        row.procedure_start = New Date(2024, 3, 1)
        ds.ManagerProcedure.AddManagerProcedureRow(row)

        Dim manProcId = ManagerProcedureBO.Create(ds, Nothing, Nothing)

        Dim read = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.Single()
        Assert.Equal("КП", read.p_shortname)
        Assert.Equal("ООО ""Ромашка""", read.d_name)
        Assert.Equal("Петров", read.m_lastname)
        Assert.False(read.closed)
        Assert.Equal(manProcId, ManagerProcedureBO.GetById(managerId, row.procedure_id, deptorId).ManagerProcedure.Single().manproc_id)

        read.closed = True
        read.procedure_finish = New Date(2024, 9, 1)
        ManagerProcedureBO.Update(read.Table.DataSet, Nothing)

        Assert.Equal(New Date(2024, 9, 1), ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).procedure_finish)
        Assert.Empty(ManagerProcedureBO.GetByManagerId(managerId, False).ManagerProcedure)
        Assert.Single(ManagerProcedureBO.GetByManagerId(managerId, True).ManagerProcedure)
    End Sub

    <Fact>
    Public Sub DebtorIsCreatedReadUpdatedAndDeleted()
        Dim deptorId = NewDebtor("Иванов Иван Иванович", DeptorBO.PhysicalCategory)

        Dim row = DeptorBO.GetById(deptorId).Deptor.Single()
        Assert.True(DeptorBO.IsPhysical(row))
        row.last_name = "Иванов"
        row.first_name = "Иван"
        DeptorBO.Update(row.Table.DataSet, False)

        Assert.Equal("Иванов Иван", DeptorBO.GetDeptorName(deptorId))
        DeptorBO.Delete(deptorId)
        Assert.Empty(DeptorBO.GetById(deptorId).Deptor)
    End Sub

    <Fact>
    Public Sub ContactIsCreatedFoundByInnNamedByItsTypeAndUpdated()
        Dim ds As New ContactDS()
        Dim person = ContactBO.NewContactRow(ds)
        person.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        person.lastname = "Сидоров"
        person.firstname = "Семён"
        person.inn = "500100732259"
        ds.Contact.AddContactRow(person)
        Dim contactId = ContactBO.Create(ds, Nothing)

        Dim read = ContactBO.GetById(contactId).Contact.Single()
        Assert.Equal("Сидоров Семён", read.ContactFullName)
        Assert.Equal("Физическое лицо", read.ContactTypeName)
        Assert.Single(ContactBO.ExistsByINN("500100732259", Guid.Empty).Contact)
        Assert.Empty(ContactBO.ExistsByINN("500100732259", contactId).Contact)

        read.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
        read.shortname = "ИП Сидоров"
        ContactBO.Update(read.Table.DataSet, read, Guid.Empty, Nothing)
        Dim company = ContactBO.GetById(contactId).Contact.Single()
        Assert.Equal("ИП Сидоров", company.ContactFullName)
        Assert.Equal("Организация", company.ContactTypeName)
    End Sub

    <Fact>
    Public Sub ClaimsAreNumberedInTheirPartAndAnEditCanKeepTheOldVersion()
        Dim manProcId = Guid.NewGuid()
        Dim ds As New CreditorRegistryDS()
        For Each amount In {1000D, 2500.5D}
            Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
            claim.manproc_id = manProcId
            claim.part = 1
            claim.claim_sum = amount
            ds.CreditorClaim.AddCreditorClaimRow(claim)
        Next
        CreditorClaimBO.Create(ds, "")
        Assert.Equal({1, 2}, CreditorClaimBO.GetAllByManProcId(manProcId).CreditorClaim.Select(Function(c) c.number_line))

        Dim edited As New CreditorRegistryDS()
        Dim row = CreditorClaimBO.GetById(ds.CreditorClaim(0).claim_id, edited)
        row.claim_sum = 1200D
        CreditorClaimBO.Update(row, row, True, edited, Nothing, True)

        Dim current = CreditorClaimBO.GetAllByManProcId(manProcId).CreditorClaim
        Assert.Equal({1200D, 2500.5D}, current.Select(Function(c) c.claim_sum))
        Dim versions = CreditorClaimBO.GetByClaimGroupId(row.claim_group_id).CreditorClaim
        Assert.Equal(2, versions.Count)
        Dim archived = versions.Single(Function(c) c.is_archive)
        Assert.Equal(1000D, archived.claim_sum)
        Assert.Equal(row.claim_id, archived.next_id)
        Assert.Equal(archived.claim_id, CreditorClaimBO.GetById(row.claim_id).prev_id)
        Assert.Null(CreditorClaimBO.GetById(Guid.NewGuid()))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
