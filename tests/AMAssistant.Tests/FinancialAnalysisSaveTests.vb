Imports OBVEVO.Data
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA

''' <summary>
''' The financial analysis page's save (window.external.SaveJsonToDataBaseExternal of 140 FinanalizWebBridge): the
''' analysis it sends, in the form GetFaByID gives it, reaches the analysis of the list and its balances.
''' </summary>
<Collection("database")>
Public Class FinancialAnalysisSaveTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub TheSavedAnalysisReachesItsParametersAndBalances()
        Dim ds As New FinanalizDS()
        Dim row = FinanalizBO.NewFinanalizRow(ds)
        row.manproc_id = Guid.NewGuid()
        row.name = "Анализ"
        row.unit = "руб."
        row.date_start = #1/1/2023#
        row.date_finish = #12/31/2023#
        ds.Finanaliz.AddFinanalizRow(row)
        Dim id = FinanalizBO.Create(ds, New List(Of Date) From {#1/1/2023#, #12/31/2023#}, False)

        Dim page As IExternalWebFinanaliz = New App.Payments.FinanalizWebBridge()
        page.SaveJsonToDataBaseExternal("{""id"":""" & id.ToString() & """,""Параметры"":{""Наименование"":""Анализ за 2023 год"",""Единица_измерения"":""тыс. руб."",""Ставка_рефинансирования"":8,""Учитывать_в_документах"":true}," &
                                        """Первичные_балансы"":[{""Дата"":""31.12.2023"",""Строки"":{""1110"":150.5,""1600"":900}}]}")

        Dim saved = FinanalizBO.GetById(id).Finanaliz.Single()
        Assert.Equal(("Анализ за 2023 год", "тыс. руб.", 8.0, True), (saved.name, saved.unit, saved.refinancing_rate, saved.active))
        Dim balance = FinanalizDataBO.GetList(id).FinanalizDataNb.Single(Function(r) r.date_pick = #12/31/2023#)
        Assert.Equal((150.5, 900.0), (balance.b1110, balance.b1600))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
