Imports System.Reflection
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>
''' The sender line of an envelope in the modes that start with the manager's title in the procedure (140 and 132
''' EnvelopeBuilder, as the envelope printing calls them), over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class EnvelopeSenderTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, fullname) VALUES (@p0, 'ООО Ромашка', 'ООО Ромашка')", _deptorId)
    End Sub

    ''' <summary>A procedure type that is not found has no title, so the debtor and the manager's full name are used.</summary>
    <Fact>
    Public Sub AnUnknownProcedureTypeGivesTheDebtorAndTheManager()
        Dim deptor = BO.DeptorBO.GetById(_deptorId).Deptor(0)
        Dim builder = GetType(ManagerProcedureForms.RequestSelectForm).Assembly.GetType("CreditorClaims.EnvelopeBuilder")
        Dim saved = Settings.Instance.EnvelopeFrom
        Try
            Settings.Instance.EnvelopeFrom = CType(5, Settings.EnvelopeFromEnum)
            Dim fromName = builder.GetMethod("BuildFromName").Invoke(Nothing, New Object() {_managerId, Guid.NewGuid(), deptor, OBVEVO.Domain.Declension.Padezh.Nominative})
            Assert.Equal("ООО Ромашка Иванов Иван Иванович", fromName)
        Finally
            Settings.Instance.EnvelopeFrom = saved
        End Try
    End Sub

    <Fact>
    Public Sub AnUnknownProcedureGivesTheDebtorAndTheManagerIn132()
        Dim deptor = BO.DeptorBO.GetById(_deptorId).Deptor(0)
        Dim builder = GetType(ManagerProcedureForms.RequestSelectForm).Assembly.GetType("ManagerProcedureForms.EnvelopeBuilder")
        Dim saved = Settings.Instance.EnvelopeFrom
        Try
            Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.PROCOPART
            Dim fromName = builder.GetMethod("GetSenderName").Invoke(Nothing, New Object() {_managerId, Guid.NewGuid(), deptor, OBVEVO.Domain.Declension.Padezh.Nominative})
            Assert.Equal("ООО Ромашка Иванов Иван Иванович", fromName)
        Finally
            Settings.Instance.EnvelopeFrom = saved
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
