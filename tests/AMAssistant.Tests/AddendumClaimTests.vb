Imports System.Globalization
Imports System.Reflection
Imports Npgsql
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures

''' <summary>
''' The current claim a new fixed-sum addendum to an attached specialist's contract creates (the addendum dialog's
''' claim step, which the OK button runs), as another connection sees it once the step is over, over a database made
''' from the schema. The program runs in the Russian culture, as its Sub Main sets it.
''' </summary>
<Collection("database")>
Public Class AddendumClaimTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Dim managerId = Guid.NewGuid()
        Dim deptorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, New Date(2024, 1, 1))
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
    End Sub

    ''' <summary>A one-off payment of 15 000 on 15.03.2024 to the specialist Петров П. П.</summary>
    <Fact>
    Public Sub ANewAddendumsClaimIsSavedForTheNextSession()
        Dim team As New ManagerProcedureTeamDS()
        Dim member = team.ManagerProcedureTeam.NewManagerProcedureTeamRow()
        member.team_id = Guid.NewGuid()
        member.manproc_id = _manProcId
        member.lastname = "Петров"
        member.firstname = "Пётр"
        member.middlename = "Петрович"
        team.ManagerProcedureTeam.AddManagerProcedureTeamRow(member)
        Dim contract As New AdditionalContractInfo() With {.NumberContract = "5", .DateContract = "01.03.2024", .DateStart = "01.03.2024",
            .DateFinish = "31.03.2024", .PaymentType = "Фиксированная сумма", .Amount = "15000", .Regularity = "единовременно", .DatePay = "15.03.2024"}

        Using form As New CreditorClaims.AdditionalAgreementForm(contract, True, _manProcId, member.team_id, "Петров Пётр Петрович", team, 11, " первой очереди")
            form.Show()
            ' The step ends by refreshing the main window's section, which this test has not opened: that error is shown and closed.
            MessageBoxes.Closed(Sub() GetType(CreditorClaims.AdditionalAgreementForm).GetMethod("CreateRegistryCreditors", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {member.team_id, New Date(2024, 3, 31)}))
        End Using

        Using connection As New NpgsqlConnection(SchemaDatabase.ConnectionString(_database.Name))
            connection.Open()
            Using command As New NpgsqlCommand("SELECT claim_sum, claim_date FROM CreditorClaim WHERE manproc_id = @p0", connection)
                command.Parameters.AddWithValue("p0", _manProcId)
                Using reader = command.ExecuteReader()
                    Assert.True(reader.Read(), "no claim was saved")
                    Assert.Equal(15000D, reader.GetDecimal(0))
                    Assert.Equal(New Date(2024, 3, 15), reader.GetDateTime(1))
                    Assert.False(reader.Read())
                End Using
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = _culture
        _database.Dispose()
    End Sub
End Class
