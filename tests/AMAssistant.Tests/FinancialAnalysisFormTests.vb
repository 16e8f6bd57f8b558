Imports OBVEVO.Data
Imports OBVEVO.Data.BO.FA

''' <summary>
''' The balance sheet window of a financial analysis (140 FinanalizForm, which the analyses' list opens), over a
''' database made from the schema.
''' </summary>
<Collection("database")>
Public Class FinancialAnalysisFormTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    ''' <summary>An analysis with a single reporting date has no period to show yet.</summary>
    <Fact>
    Public Sub AnAnalysisWithOneReportingDateOpensAndCloses()
        Dim ds As New FinanalizDS()
        Dim row = FinanalizBO.NewFinanalizRow(ds)
        row.manproc_id = Guid.NewGuid()
        row.name = "Анализ"
        row.unit = "руб."
        row.date_start = #1/1/2023#
        row.date_finish = #12/31/2023#
        ds.Finanaliz.AddFinanalizRow(row)
        Dim id = FinanalizBO.Create(ds, New List(Of Date) From {#12/31/2023#}, False)

        Using form As New App.Balance.FinanalizForm(id, False, row.manproc_id)
            form.Show()
            Assert.True(form.Visible)
            form.Close()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
