Imports System.Windows.Forms
Imports OBVEVO.Data

''' <summary>
''' A creditor's entry in the register of current claims (140 CreditorRegistryForm2, as RegistryCreditorCurController
''' opens it with the entry's line number, empty while the entry has none), over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class CreditorRegistryEntryTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    ''' <summary>An included claim makes the line number required; an entry without one takes the number the user types.</summary>
    <Fact>
    Public Sub AnEntryWithoutLineNumberTakesOneAndCanBeSaved()
        Dim manProcId = Guid.NewGuid()
        Dim managerId = Guid.NewGuid()
        Dim deptorId = Guid.NewGuid()
        Dim contactId = Guid.NewGuid()
        Dim registryId = Guid.NewGuid()
        Dim claimId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО ""Ромашка""')", deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, New Date(2024, 1, 1))
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname, inn) VALUES (@p0, 'ПАО Банк', '7700000001')", contactId)
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, root_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p0, @p1, @p2, 'ПАО Банк', 11, 0, 1, @p3)",
                registryId, manProcId, contactId, New Date(2024, 3, 1))
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim_group_id, claim, claim_sum, date_in, claim_date, include) VALUES (@p0, @p1, @p2, @p3, @p0, @p0, 'Коммунальные услуги', 12000, @p4, @p4, true)",
                claimId, registryId, manProcId, contactId, New Date(2024, 3, 1))

        Using form As New CreditorClaims.CreditorRegistryForm2(registryId, 11, 0, String.Empty)
            Dim boxes = MessageBoxes.Closed(Sub() form.Show())
            Assert.Empty(boxes)
            Dim numberLine = CType(form.Controls.Find("txtNumberLine", True).Single(), TextBox)
            Assert.False(numberLine.ReadOnly)
            numberLine.Text = "4"
            Assert.True(form.Controls.Find("btnOK", True).Single().Enabled)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
