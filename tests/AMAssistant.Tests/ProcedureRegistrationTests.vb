Imports System.Windows.Forms
Imports ManagerProcedureForms
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Procedures

''' <summary>
''' The registration page of a new procedure (ProcedureCreateForm, as ProcedureRegistrar opens it with the court's data)
''' for a manager who has no data-exchange settings yet: the form keeps the data it was given, and saving the page's
''' data registers the procedure.
''' </summary>
<Collection("database")>
Public Class ProcedureRegistrationTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()

    <Fact>
    Public Sub A_manager_without_data_exchange_settings_registers_the_procedure()
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        Dim info As New CourtProcedureInfo() With {.ManagerId = _managerId, .Debtor = New CourtDebtorInfo() With {.ShortName = "ООО Ромашка", .Inn = "7700000002"}}
        Using form As New ProcedureCreateForm(info, info.ManagerId, False, False)
            Assert.Same(info, form.CourtProcInfo)

            Dim page = "{""CourtName"":""Арбитражный суд города Москвы"",""Debtor"":{""ShortName"":""ООО Ромашка"",""Inn"":""7700000002""}}"
            Assert.Empty(MessageBoxes.Closed(Sub() form.UpdateProcedureInfo(page)))
            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.Equal("ООО Ромашка", form.CourtProcInfo.Debtor.ShortName)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
