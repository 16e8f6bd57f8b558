Imports OBVEVO.Data

''' <summary>
''' The choice of the outgoing letter a request answers (132 RequestSelectForm, as the action's archive step opens it
''' with the request's letter), over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class RequestLetterSelectTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub TheFormOpensWhenTheProcedureHasNoLetterToOffer()
        Dim manProcId = Guid.NewGuid()
        Dim mailId = Guid.NewGuid()
        ' A letter of type 0, which the form never offers.
        SchemaDatabase.Execute("INSERT INTO MailOut (mail_id, manproc_id, type_request, sender, mail_number, document_name, send_date) VALUES (@p0, @p1, 0, 'ПАО Банк', '12', 'Запрос', @p2)",
                               mailId, manProcId, New Date(2024, 3, 1))
        Dim letter = BO.MailOutBO.GetByManProcId(manProcId).MailOut.Single()

        Using form As New ManagerProcedureForms.RequestSelectForm(manProcId, letter)
            Assert.Null(form._selectedRow)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
