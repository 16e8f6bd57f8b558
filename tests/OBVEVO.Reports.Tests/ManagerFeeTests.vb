Imports OBVEVO.Data
Imports OBVEVO.Reports

''' <summary>
''' The manager's fee of a sale of a citizen's property (ManagerFeeN): 30000 a month, prorated by days.
''' </summary>
Public Class ManagerFeeTests

    <Fact>
    Public Sub ASaleStartedAndFinishedInOneMonthIsPaidForItsDaysOnly()
        Dim procedure = New ManagerProcedureDS().ManagerProcedure.NewManagerProcedureRow()
        procedure.procedure_start = New Date(2024, 3, 10)
        procedure.procedure_finish = New Date(2024, 3, 20)
        Dim sale = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim xml = ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input(0, sale, procedure))

        ' From the 10th to the day before the 20th: 10 of March's 31 days.
        Assert.Contains("<RewardSumWithEnding><![CDATA[" & (30000.0 / 31 * 10).ToString("#,0.00") & " ", xml)
    End Sub

End Class
