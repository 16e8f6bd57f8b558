Imports OBVEVO.Data

''' <summary>
''' The interest calculation of a claim (140 PercentCalculateForm, as the claim window opens it), over a database
''' made from the schema.
''' </summary>
<Collection("database")>
Public Class PercentCalculateTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    ''' <summary>With no procedure start date the period begins at the claim's inclusion in the registry.</summary>
    <Fact>
    Public Sub WithoutAProcedureStartThePeriodBeginsAtTheInclusionDate()
        Dim claimId = Guid.NewGuid()
        Dim refId = Guid.NewGuid()
        Dim dateIn = New Date(2023, 5, 10)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, claim_sum, date_in) VALUES (@p0, 100000, @p1)", refId, dateIn)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, claim_ref_id, claim_sum, perc_rate) VALUES (@p0, @p1, 100000, 0.08)", claimId, refId)

        Using form As New CreditorClaims.PercentCalculateForm(claimId, Guid.NewGuid())
            form.Show()
            Assert.Equal(dateIn.ToShortDateString(), form.Controls.Find("txtDateBeginPeriod", True).Single().Text)
            form.Close()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
