Imports OBVEVO.Data

''' <summary>
''' The calendar sync as the data exchange starts it for a user: an unknown user stops it at once, and a user who
''' has not signed in to Google gets the cancelled result without any call to the calendar.
''' </summary>
<Collection("database")>
Public Class GoogleCalendarSyncTests
    <Fact>
    Public Sub SyncOfAUserNotSignedInEndsAsCancelled()
        Using database As New SchemaDatabase()
            Dim userId = Guid.NewGuid()
            Using command = DB.g_Connection.CreateCommand()
                command.CommandText = "INSERT INTO UserList (user_id) VALUES (@id)"
                Dim id = command.CreateParameter()
                id.ParameterName = "id"
                id.Value = userId
                command.Parameters.Add(id)
                command.ExecuteNonQuery()
            End Using

            Assert.Throws(Of ArgumentException)(Function() New Global.OBVEVO.Interop.GoogleCalendarSync.GoogleCalendarSync(Guid.NewGuid()))

            Dim result = New Global.OBVEVO.Interop.GoogleCalendarSync.GoogleCalendarSync(userId).DoSync(False)
            Assert.Contains("""Success"":false", result)
            Assert.Contains("""Cancaled"":true", result)
        End Using
    End Sub

    ''' <summary>
    ''' A calendar event of a procedure whose debtor row is gone is read with the procedure and no debtor, and the
    ''' procedure name of one whose procedure row is gone is made of the rest; neither aborts the sync run.
    ''' </summary>
    <Fact>
    Public Sub EventOfAProcedureWithoutItsDebtorOrProcedureRowIsStillRead()
        Using database As New SchemaDatabase()
            Dim userId = Guid.NewGuid()
            Using command = DB.g_Connection.CreateCommand()
                command.CommandText = "INSERT INTO UserList (user_id) VALUES (@id)"
                Dim id = command.CreateParameter()
                id.ParameterName = "id"
                id.Value = userId
                command.Parameters.Add(id)
                command.ExecuteNonQuery()
            End Using
            Dim sync = New Global.OBVEVO.Interop.GoogleCalendarSync.GoogleCalendarSync(userId)
            Dim syncType = GetType(Global.OBVEVO.Interop.GoogleCalendarSync.GoogleCalendarSync)
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

            Dim manProcId = Guid.NewGuid()
            Dim debtorId = Guid.NewGuid()
            Dim manProcs As New ManagerProcedureDS()
            Dim manProc = manProcs.ManagerProcedure.NewManagerProcedureRow()
            manProc.manproc_id = manProcId
            manProc.deptor_id = debtorId
            manProc.procedure_id = Guid.NewGuid()
            manProc.verdict_id = "А40-1/2024"
            manProcs.ManagerProcedure.AddManagerProcedureRow(manProc)
            syncType.GetField("_managerProcedures", flags).SetValue(sync, manProcs)
            syncType.GetField("_deptors", flags).SetValue(sync, New DeptorDS())
            syncType.GetField("_procedures", flags).SetValue(sync, New ProcedureDS())

            Dim gEvent As New Global.OBVEVO.Analytics.GoogleCalendarAPI.Models.GoogleEvent()
            gEvent.iCalUID = "event1"
            gEvent.summary = "Собрание"
            gEvent.start.dateTime = "2024-03-01T10:00:00"
            gEvent.end.dateTime = "2024-03-01T11:00:00"
            gEvent.updated = "2024-02-01T10:00:00"
            gEvent.extendedProperties = New Global.OBVEVO.Analytics.GoogleCalendarAPI.Models.GoogleExtendedPropertiesContainer()
            gEvent.extendedProperties.private = New Dictionary(Of String, Object) From {{"manprocId", manProcId.ToString()}}
            Dim app = syncType.GetMethod("FillAppointment", flags).Invoke(sync, New Object() {gEvent, Nothing})
            Assert.Equal(manProcId, CType(app, Global.GARTARO.Domain.Appointment).ManProcID)

            Dim debtors As New DeptorDS()
            Dim debtor = debtors.Deptor.NewDeptorRow()
            debtor.deptor_id = debtorId
            debtor.name = "Иванов"
            debtors.Deptor.AddDeptorRow(debtor)
            syncType.GetField("_deptors", flags).SetValue(sync, debtors)
            Dim prop As New Global.OBVEVO.Analytics.GoogleCalendarAPI.Models.GoogleExtendedProperties()
            syncType.GetMethod("FillProcedureName", flags).Invoke(sync, New Object() {app, prop})
            Assert.Equal("Иванов, , А40-1/2024", prop.ProcedureName)
        End Using
    End Sub
End Class
