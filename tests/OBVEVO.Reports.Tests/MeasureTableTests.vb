Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Reports

''' <summary>
''' The table of measures of a manager's report (MeasureTable) in a database made from the schema.
''' </summary>
Public Class MeasureTableTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО ""Ромашка""')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start, measure) VALUES (@p0, @p1, @p2, @p3, @p4, '[]')",
                _manProcId, Guid.NewGuid(), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), _deptorId, New Date(2024, 1, 1))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    <Fact>
    Public Sub ReplyTextWithAnAmpersandIsEncodedOnce()
        Dim letterId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO MailOut (mail_id, manproc_id, send_date, include_report, document_name, report_string) VALUES (@p0, @p1, @p2, true, 'Запрос', 'Запрос в банк')",
                letterId, _manProcId, New Date(2024, 2, 1))
        SchemaDatabase.Execute("INSERT INTO MailIn (mail_id, manproc_id, reply_id, include_report, receipt_date, sender, report_string) VALUES (@p0, @p1, @p2, true, @p3, 'Банк', 'Счета А & Б закрыты')",
                Guid.NewGuid(), _manProcId, letterId, New Date(2024, 2, 10))

        Dim table = New MeasureTable(_manProcId, _deptorId, Guid.Empty, New SimpleTimeProvider()).GetMeasuresTable(DBCommon.ManagerProcedureType.Observation)

        Assert.Contains("Счета А &amp; Б закрыты", table)
    End Sub

End Class
