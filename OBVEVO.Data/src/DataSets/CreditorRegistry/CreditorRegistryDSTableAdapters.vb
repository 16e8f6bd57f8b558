Namespace CreditorRegistryDSTableAdapters

    ''' <summary>The SQL the registry adapters share.</summary>
    Friend Module RegistrySql

        ''' <summary>The name a contact is shown by: a person's last, first and middle name, else the short name or the full one.</summary>
        Friend Function ContactName(ByVal [alias] As String) As String
            Return String.Format("CASE WHEN {0}.type_id = '{1}' THEN TRIM(REPLACE(COALESCE({0}.lastname, '') || ' ' || COALESCE({0}.firstname, '') || ' ' || COALESCE({0}.middlename, ''), '  ', ' ')) " &
                "ELSE COALESCE(NULLIF({0}.shortname, ''), {0}.lastname) END", [alias], DBCommon.GetGuid(DBCommon.ContactType.Person))
        End Function

    End Module

    ''' <summary>
    ''' Reads the creditors of the registry (CreditorRegistry rows) with the contact's name (_name)
    ''' and the building's (_building_name), and writes the registry rows.
    ''' </summary>
    Public Class CreditorRegistryTableAdapter
        Inherits TableAdapterBase

        Private Shared ReadOnly SelectText As String =
            "SELECT CR.*, " & ContactName("C") & " AS _name, B.name AS _building_name, " &
            "C.inn AS _inn, C.post_index AS _post_index, C.region1 AS _region1, C.city AS _city, C.a_address AS _a_address " &
            "FROM (CreditorRegistry AS CR LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id) " &
            "LEFT JOIN Building AS B ON B.building_id = CR.building_id"

        Public Sub New()
            MyBase.New("CreditorRegistry", SelectText, "registry_id")
        End Sub

        Public Function FillById(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable, ByVal registryId As Guid) As Integer
            Return FillWhere(table, "CR.registry_id = @p0", registryId)
        End Function

        Public Function FillByManProcId(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "CR.manproc_id = @p0 ORDER BY CR.number_line", manProcId)
        End Function

        ''' <summary>The rows the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

        ''' <summary>
        ''' The creditors of the buildings' register (queue 100) are the ones a count over the
        ''' housing claims (a meeting's calculation type 100) takes.
        ''' </summary>
        Protected Overrides Sub OnFilled(ByVal table As DataTable)
            For Each row As CreditorRegistryDS.CreditorRegistryRow In table.Rows
                If row.RowState <> DataRowState.Unchanged Then Continue For
                row._selected_for_operation = Not row.IsqueueNull() AndAlso row.queue = 100
                row.AcceptChanges()
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Reads claims with what the registry views take from the claim's creditor (queue, part,
    ''' contact, its number and name, the contact's INN and address), the building's name,
    ''' whether the claim's kind gives no vote and whether the claim votes (_voted, 1 when canvote),
    ''' and writes the claim rows.
    ''' </summary>
    Public Class CreditorClaimTableAdapter
        Inherits TableAdapterBase

        Private Shared ReadOnly SelectText As String =
            "SELECT CC.*, CR.queue AS _queue, CR.part AS _part, CR.contact_id AS _contact_id, CR.creditor_no AS _creditor_no, " &
            "COALESCE(NULLIF(CR.name, ''), " & ContactName("C") & ") AS _name, " &
            "C.inn AS _inn, C.post_index AS _post_index, C.region1 AS _region1, C.city AS _city, C.a_address AS _a_address, " &
            "B.name AS _building_name, CM.non_voting AS _non_voting, CASE WHEN CC.canvote THEN 1 ELSE 0 END AS _voted " &
            "FROM (((CreditorClaim AS CC LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) " &
            "LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id) " &
            "LEFT JOIN Building AS B ON B.building_id = COALESCE(CC.building_id, CR.building_id)) " &
            "LEFT JOIN Commitment AS CM ON CM.commitment_id = CC.commitment_id"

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

        ''' <summary>The rows the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As CreditorRegistryDS.CreditorClaimDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

        ''' <summary>
        ''' A claim belongs to a group of co-creditors when it has a claim_group_id, and is excluded
        ''' when it has an exclude_date; its repaid sums start at 0.
        ''' </summary>
        Protected Overrides Sub OnFilled(ByVal table As DataTable)
            For Each row As CreditorRegistryDS.CreditorClaimRow In table.Rows
                If row.RowState <> DataRowState.Unchanged Then Continue For
                row._have_group_id = Not row.Isclaim_group_idNull()
                If row.Is_non_votingNull() Then row._non_voting = False
                row._exclude = Not row.Isexclude_dateNull()
                row._sum_paid = 0
                row._confirmed_sum_paid = 0
                row.AcceptChanges()
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Reads and writes the repayments of claims (CreditorClaimHistory rows) with the claim's group
    ''' (_claim_group_id) and whether the money transaction that paid it was confirmed.
    ''' </summary>
    Public Class CreditorClaimHistoryTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT H.*, CC.claim_group_id AS _claim_group_id, CC.claim_no AS _claim_no, AT.outcome_is_confirmed AS _outcome_is_confirmed " &
            "FROM (CreditorClaimHistory AS H LEFT JOIN CreditorClaim AS CC ON CC.claim_id = H.claim_id) " &
            "LEFT JOIN AccountTransaction AS AT ON AT.transaction_id = H.outcome_id"

        Public Sub New()
            MyBase.New("CreditorClaimHistory", SelectText, "hist_id")
        End Sub

        Public Function FillByClaimId(ByVal table As CreditorRegistryDS.CreditorClaimHistoryDataTable, ByVal claimId As Guid) As Integer
            Return FillWhere(table, "H.claim_id = @p0 ORDER BY H.date_paid", claimId)
        End Function

        ''' <summary>The rows the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As CreditorRegistryDS.CreditorClaimHistoryDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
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

        ''' <summary>The rows the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As CreditorRegistryDS.CreditorClaimPawnDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

    End Class

End Namespace
