''' <summary>
''' The dialog that edits a meeting representative of a procedure (140 RepresentativeForm, as 140
''' RepresentativeListView opens it), over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class RepresentativeTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Private Function AddRepresentative(status As Integer) As Guid
        Dim reprId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO AssemblyRepresentative (repr_id, manproc_id, name, passport, address, document, status) VALUES (@p0, @p1, 'Петров П. П.', '4500 123456', 'г. Москва', 'Доверенность №1', @p2)",
                reprId, _manProcId, status)
        Return reprId
    End Function

    <Fact>
    Public Sub ClearingTheNameOfAnEditedRepresentativeDisablesOk()
        Using form As New CreditorClaims.RepresentativeForm(CreditorClaims.RepresentativeForm.OperationKind.EditInProc, AddRepresentative(OBVEVO.Data.BO.StatusRepr.Uchastvuet), _manProcId)
            form.Show()
            Dim ok = form.Controls.Find("btnOk", True).Single()
            Assert.True(ok.Enabled)
            form.Controls.Find("txtName", True).Single().Text = ""
            Assert.False(ok.Enabled)
        End Using
    End Sub

    ''' <summary>The list shows representatives of the authorised body too, a status none of the three the dialog offers.</summary>
    <Fact>
    Public Sub ARepresentativeWithAStatusNotOfferedKeepsItAndCanBeSaved()
        Using form As New CreditorClaims.RepresentativeForm(CreditorClaims.RepresentativeForm.OperationKind.EditInProc, AddRepresentative(OBVEVO.Data.BO.StatusRepr.УполномоченныйОрган), _manProcId)
            form.Show()
            Assert.Equal("Уполномоченный орган", form.Controls.Find("cmbReprStatus", True).Single().Text)
            Assert.True(form.Controls.Find("btnOk", True).Single().Enabled)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
