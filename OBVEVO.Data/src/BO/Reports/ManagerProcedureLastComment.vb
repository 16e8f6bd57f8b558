''' <summary>
''' The comments of the claims' last repayments of a procedure, which the registry of the prior
''' liquidation quota (100 PriorLiquidationQuotaRegistryGenerator) starts from.
''' </summary>
Partial Public Class ManagerProcedureLastComment

    ''' <summary>For each claim of the procedure whose repayments carry a comment, the comment of its latest one.</summary>
    Public Shared Function GetAll(ByVal connection As IDbConnection, ByVal manProcId As Guid) As List(Of ManagerProcedureLastComment)
        Dim ds As CreditorRegistryDS = BO.CreditorClaimHistoryBO.GetAllByManProcId(manProcId, connection)
        Return ds.CreditorClaimHistory.Where(Function(h) Not h.Isclaim_idNull() AndAlso Not h.IscommentNull() AndAlso h.comment <> String.Empty).
            GroupBy(Function(h) h.claim_id).
            Select(Function(g) g.OrderBy(Function(h) If(h.Isdate_paidNull(), Date.MinValue, h.date_paid)).
                                 ThenBy(Function(h) If(h.Isnumber_lineNull(), 0, h.number_line)).Last()).
            Select(Function(h) New ManagerProcedureLastComment With {.ClaimId = h.claim_id, .HistoryId = h.hist_id, .Comment = h.comment}).ToList()
    End Function

End Class
