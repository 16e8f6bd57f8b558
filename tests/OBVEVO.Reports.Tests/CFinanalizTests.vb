Imports System.Globalization
Imports System.Threading
Imports OBVEVO.Data

''' <summary>The balance lines of the financial analysis print (CFinanaliz) for the procedure of the fixture.</summary>
Partial Public Class RegistryAndEstateTests

    <Fact>
    Public Sub BalanceLineKeepsTheGroupedAmount()
        Dim balances As New FInanalizDataNbDS()
        Dim start = balances.FinanalizDataNb.NewFinanalizDataNbRow()
        start.data_id = Guid.NewGuid()
        start.date_pick = New Date(2024, 1, 1)
        start.b1110 = 1234567.5D
        balances.FinanalizDataNb.AddFinanalizDataNbRow(start)
        Dim finish = balances.FinanalizDataNb.NewFinanalizDataNbRow()
        finish.data_id = Guid.NewGuid()
        finish.date_pick = New Date(2024, 4, 1)
        balances.FinanalizDataNb.AddFinanalizDataNbRow(finish)
        Dim analyses As New FinanalizDS()
        Dim analysis = analyses.Finanaliz.NewFinanalizRow()
        analysis.manproc_id = _manProcId
        analysis.unit = "руб."
        Dim culture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Dim report As New CFinanaliz(start, finish, analysis)
            report.PrepareData()

            Assert.Equal("1,234,567.5", CType(report.Sections(0), Section).ValueStart)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
