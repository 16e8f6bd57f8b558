Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Reports

''' <summary>
''' The registry of queue 50 (PriorLiquidationQuotaRegistryGenerator) of a procedure in a database
''' made from the schema.
''' </summary>
Public Class PriorLiquidationQuotaRegistryGeneratorTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО ""Ромашка""')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, _managerId, _procedureId, _deptorId, New Date(2024, 1, 1))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    <Fact>
    Public Sub ClaimWithoutALineNumberIsListedBesideTheNumberedOne()
        Dim lines = New Object() {1, DBNull.Value}
        For i As Integer = 0 To 1
            Dim contactId = Guid.NewGuid()
            Dim registryId = Guid.NewGuid()
            Dim claimId = Guid.NewGuid()
            SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname) VALUES (@p0, 'ООО Кредитор')", contactId)
            SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p1, @p2, 'ООО Кредитор', 50, 1, @p3, @p4)",
                    registryId, _manProcId, contactId, i + 1, New Date(2024, 3, 1))
            SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, claim_sum, date_in, claim_date, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, @p4, 1000, @p5, @p5, true, @p6)",
                    claimId, registryId, _manProcId, contactId, "Договор " & i, New Date(2024, 3, 1), lines(i))
        Next
        Dim documentId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, 'Реестр', 'registry.xslt', 'html', 1, false, false)", documentId)
        ' The generator's template must exist, else it shows a warning box and waits for an answer.
        Directory.CreateDirectory(Path.Combine(AppContext.BaseDirectory, "xslt"))
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "xslt", "registry.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/parameters""/></xsl:stylesheet>")
        Dim gen As New PriorLiquidationQuotaRegistryGenerator(LongMgrProcID.Create(_manProcId, _managerId, _procedureId, _deptorId), {New Date(2024, 6, 1)}, "", 0, "", documentId)

        Dim xml = gen.PrepareRegistryNewQueueClaim("REGISTRYNEW.THIRDQUEUECLAIMP1", _managerId, _procedureId, _deptorId, New Date(2024, 6, 1))

        Assert.Contains("Договор 0", xml)
        Assert.Contains("Договор 1", xml)
    End Sub

End Class
