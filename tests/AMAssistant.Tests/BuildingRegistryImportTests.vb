Imports OBVEVO.Data
Imports OBVEVO.Domain.RegistryBuilding

''' <summary>
''' The construction-participants register pasted from the clipboard, as 140 BuildingClipboardImporter hands its rows
''' to RegistryImporter.ImportRegistry, over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class BuildingRegistryImportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New()
        Dim managerId = Guid.NewGuid()
        Dim deptorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Застройщик')", deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, New Date(2024, 1, 1))
        CreditorClaims.WorkspaceState.CurrentUser = New GARTARO.Domain.User() With {.Id = Guid.NewGuid(), .ManagerId = managerId}
    End Sub

    ''' <summary>A monetary claim of one participant (one passport) for a flat in the named building.</summary>
    Private Shared Function MonetaryClaim(building As String) As RegistryBuildingImportInfo
        Return New RegistryBuildingImportInfo() With {.Number = "1", .BuildingName = building, .CreditorPassportId = "1", .CreditorName = "Петров Пётр Петрович",
            .Address = "630000, Новосибирская обл., г. Новосибирск, ул. Ленина, д. 1", .ClaimType = "Денежное", .ClaimSum = 100000D,
            .ClaimReasonDocumentNumber = "ДДУ-1", .PremiseType = "Квартира", .BuildingNumber = "1"}
    End Function

    <Fact>
    Public Sub AParticipantsMonetaryClaimsForTwoBuildingsGetAnEntryEach()
        App.Hashing.RegistryImporter.ImportRegistry(New List(Of RegistryBuildingImportInfo) From {MonetaryClaim("Дом 1"), MonetaryClaim("Дом 2")}, _manProcId, "Основание")

        Dim ds = BO.CreditorClaimBO.GetAllByManProcId(_manProcId)
        BO.CreditorRegistryBO.GetAllByManProcId(_manProcId, ds)
        Assert.Equal(2, ds.CreditorClaim.Count)
        Assert.Equal(2, ds.CreditorRegistry.Select(Function(r) r.building_id).Distinct().Count())
        Assert.Equal(2, ds.CreditorClaim.Select(Function(c) c.registry_id).Distinct().Count())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CreditorClaims.WorkspaceState.CurrentUser = Nothing
        _database.Dispose()
    End Sub
End Class
