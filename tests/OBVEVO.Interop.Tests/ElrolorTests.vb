Imports Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The EFRSB module's court-act model of a procedure-start notice: the decree text the notice
''' names and the procedure's kind of manager, as PostElrolorMessage hands them to the posting form.
''' </summary>
Public Class ElrolorTests

    <Fact>
    Public Sub TheDecreeModelOfAnObservationNamesItsDecisionAndTheTemporaryManager()
        Dim controller = Elrolor.NewController(False)
        Dim row = (New ManagerProcedureDS()).ManagerProcedure.NewManagerProcedureRow()
        row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)
        row.is_iomanager = False
        row.procedure_start = #3/1/2024#

        Elrolor.SetArbitralDecree(row, Elrolor.GetCourtDecision("о введении наблюдения"))

        Dim model = JsonConvert.DeserializeObject(Of ArbitralDecreeMessageModel)(controller.ParamsVault.GetDataByParamName("ArbitralDecreeModel"))
        Assert.Equal(CourtDecisionType.ObservationIntroduction, model.CourtDecisionType)
        Assert.Equal(ArbitrManagerType.Temporary, model.ArbitrManagerType)
        Assert.Equal(#3/1/2024#, model.DecisionDate.Value)
    End Sub

End Class
