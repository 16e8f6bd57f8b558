' Holds one creditor claim history row together with a flag saying whether an outcome still has to
' be added for it; both are plain read/write properties with no checks.
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class ClaimHistoryState
    Private eHistRow As CreditorRegistryDS.CreditorClaimHistoryRow
    Private eNeedAddOutcome As Boolean

    Public Property HistRow() As CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            Return eHistRow
        End Get
        Set(ByVal value As CreditorRegistryDS.CreditorClaimHistoryRow)
            eHistRow = value
        End Set
    End Property

    Public Property NeedAddOutcome() As Boolean
        Get
            Return eNeedAddOutcome
        End Get
        Set(ByVal value As Boolean)
            eNeedAddOutcome = value
        End Set
    End Property

End Class
End Namespace
