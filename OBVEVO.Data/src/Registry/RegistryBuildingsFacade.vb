''' <summary>
''' The registry of the claims for premises (buildings) of a procedure as of a date, for one
''' creditor's extract or for all creditors (Guid.Empty). Its callers (100's registry of claims for
''' premises, 140's building history) create it with these; its building rows are in
''' RegistryBuildingsFacade.Rows.vb.
''' </summary>
Partial Public Class RegistryBuildingsFacade

    Public ReadOnly ManProcId As Guid
    Public ReadOnly RegistryDate As Date
    Public ReadOnly CreditorId As Guid
    Public ReadOnly Transaction As IDbTransaction

    Public Sub New(ByVal manProcId As Guid, ByVal registryDate As Date, ByVal creditorId As Guid, ByVal transaction As IDbTransaction)
        Me.ManProcId = manProcId
        Me.RegistryDate = registryDate
        Me.CreditorId = creditorId
        Me.Transaction = transaction
    End Sub

End Class
