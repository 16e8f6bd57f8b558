' Pairs one creditor claim history row with a Boolean NeedAddOutcome flag. Both are plain get/set
' properties with no validation, so the row may be Nothing and either value can be replaced at any
' time.
Option Explicit On

Namespace ManagerProcedureForms
Public Class ClaimHistoryState
    Private _histRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow
    Public Property HistRow() As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            Return _histRow
        End Get
        Set(ByVal value As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)
            _histRow = value
        End Set
    End Property

    Private _needAddOutcome As Boolean
    Public Property NeedAddOutcome() As Boolean
        Get
            Return _needAddOutcome
        End Get
        Set(ByVal value As Boolean)
            _needAddOutcome = value
        End Set
    End Property
End Class
End Namespace
