Namespace CreditorRegistryDSTableAdapters

    ''' <summary>Reads and writes the creditors of the registry (CreditorRegistry rows).</summary>
    Public Class CreditorRegistryTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("CreditorRegistry", "SELECT CR.* FROM CreditorRegistry AS CR", "registry_id")
        End Sub

        Public Function FillById(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable, ByVal registryId As Guid) As Integer
            Return FillWhere(table, "CR.registry_id = @p0", registryId)
        End Function

        Public Function FillByManProcId(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "CR.manproc_id = @p0 ORDER BY CR.number_line", manProcId)
        End Function

    End Class

    ''' <summary>
    ''' Reads claims with what the registry views take from the claim's creditor (queue, part,
    ''' creditor, its number and name, the contact's INN and address) and writes the claim rows.
    ''' </summary>
    Public Class CreditorClaimTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT CC.*, CR.queue AS _queue, CR.part AS _part, CR.contact_id AS _contact_id, CR.creditor_no AS _creditor_no, CR.name AS _name, " &
            "C.inn AS _inn, C.post_index AS _post_index, C.region1 AS _region1, C.city AS _city, C.a_address AS _a_address " &
            "FROM (CreditorClaim AS CC LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) " &
            "LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id"

        Public Sub New()
            MyBase.New("CreditorClaim", SelectText, "claim_id")
        End Sub

        Public Function FillById(ByVal table As CreditorRegistryDS.CreditorClaimDataTable, ByVal claimId As Guid) As Integer
            Return FillWhere(table, "CC.claim_id = @p0", claimId)
        End Function

        ''' <summary>The claims of a procedure; archived versions only when asked.</summary>
        Public Function FillByManProcId(ByVal table As CreditorRegistryDS.CreditorClaimDataTable, ByVal manProcId As Guid, ByVal withArchive As Boolean) As Integer
            Return FillWhere(table, "CC.manproc_id = @p0" & If(withArchive, "", " AND (CC.is_archive IS NULL OR CC.is_archive = @p1)") & " ORDER BY CC.number_line", manProcId, False)
        End Function

        ''' <summary>The versions of a claim (one claim group), newest first.</summary>
        Public Function FillByClaimGroupId(ByVal table As CreditorRegistryDS.CreditorClaimDataTable, ByVal claimGroupId As Guid) As Integer
            Return FillWhere(table, "CC.claim_group_id = @p0 ORDER BY CC.save_changed_date DESC", claimGroupId)
        End Function

        ''' <summary>The largest number_line of a procedure's claims in one part (0 for none).</summary>
        Public Function GetMaxNumberLine(ByVal manProcId As Guid, ByVal part As Integer) As Integer
            Dim result As Object = Scalar("SELECT MAX(CC.number_line) FROM CreditorClaim AS CC WHERE CC.manproc_id = @p0 AND CC.part = @p1", manProcId, part)
            Return If(result Is Nothing, 0, Convert.ToInt32(result))
        End Function

    End Class

    ''' <summary>Reads and writes the repayment history of claims (CreditorClaimHistory rows).</summary>
    Public Class CreditorClaimHistoryTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("CreditorClaimHistory", "SELECT H.* FROM CreditorClaimHistory AS H", "hist_id")
        End Sub

        Public Function FillByClaimId(ByVal table As CreditorRegistryDS.CreditorClaimHistoryDataTable, ByVal claimId As Guid) As Integer
            Return FillWhere(table, "H.claim_id = @p0 ORDER BY H.date_paid", claimId)
        End Function

    End Class

    ''' <summary>Reads and writes the pledges of claims (CreditorClaimPawn rows).</summary>
    Public Class CreditorClaimPawnTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("CreditorClaimPawn", "SELECT CP.* FROM CreditorClaimPawn AS CP", "pawn_id")
        End Sub

        Public Function FillByClaimId(ByVal table As CreditorRegistryDS.CreditorClaimPawnDataTable, ByVal claimId As Guid) As Integer
            Return FillWhere(table, "CP.claim_id = @p0", claimId)
        End Function

    End Class

End Namespace
