' Carries a claim's review send date, send status and stated amount; date and amount are nullable.
Imports OBVEVO.Domain.Registry
Namespace ManagerProcedureForms
Public Class ClaimReviewInfo
    Public Property DateReviewSent() As Date?
    Public Property ReviewSent() As ReviewSentStatuses
    Public Property StatedClaimAmount() As Decimal?
End Class
End Namespace
