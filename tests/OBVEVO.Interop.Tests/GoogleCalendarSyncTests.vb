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
End Class
