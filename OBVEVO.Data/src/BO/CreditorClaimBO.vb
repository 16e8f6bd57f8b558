Imports System.Text
Imports OBVEVO.Data.CreditorRegistryDSTableAdapters
Imports OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
Imports CreditorClaimRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
Imports CreditorRegistryRow = OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow

Namespace BO

    ''' <summary>
    ''' The claims of the creditors' registry (CreditorClaim rows) and their versions. A claim hangs
    ''' under its creditor's registry entry (registry_id), which gives its queue and part; an edit
    ''' may keep the old version as an archived row (prev_id/next_id); co-creditors of one claim
    ''' share a claim_group_id; a claim on interest points at its main claim by claim_ref_id.
    ''' </summary>
    Public NotInheritable Class CreditorClaimBO

        ''' <summary>The queues of the claims arising after the petition (current claims of queues 1-5).</summary>
        Private Const CurrentQueues As String = "CR.queue >= 11 AND CR.queue <= 15"

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As CreditorClaimTableAdapter
            Return New CreditorClaimTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Fill(ByVal ds As CreditorRegistryDS, ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter().FillBy(ds.CreditorClaim, condition, values)
            Return ds
        End Function

        Private Shared Function FillIn(ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter(transaction).FillBy(ds.CreditorClaim, condition, values)
            Return ds
        End Function

#Region "Reading"

        ''' <summary>
        ''' Reads a claim into the given data set (a new one when none is given) and returns its
        ''' row, or Nothing when there is no such claim.
        ''' </summary>
        Public Shared Function GetById(ByVal claimId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As CreditorClaimRow
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter(transaction, connection).FillById(ds.CreditorClaim, claimId)
            Return ds.CreditorClaim.FindByclaim_id(claimId)
        End Function

        ''' <summary>A claim read on the given connection, in a data set of its own.</summary>
        Public Shared Function GetById(ByVal connection As IDbConnection, ByVal claimId As Guid) As CreditorRegistryDS
            Dim ds As New CreditorRegistryDS()
            GetById(claimId, ds, Nothing, connection)
            Return ds
        End Function

        ''' <summary>The claims of a procedure, with the archived versions when asked.</summary>
        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal withArchive As Boolean = False, Optional ByVal connection As IDbConnection = Nothing) As CreditorRegistryDS
            Dim result As New CreditorRegistryDS()
            Adapter(Nothing, connection).FillBy(result.CreditorClaim, "(CC.manproc_id = @p0 OR CR.manproc_id = @p1)" &
                If(withArchive, "", " AND (CC.is_archive IS NULL OR CC.is_archive = @p2)") & " ORDER BY CC.number_line", manProcId, manProcId, False)
            Return result
        End Function

        ''' <summary>All versions of a claim (its claim group), newest first.</summary>
        Public Shared Function GetByClaimGroupId(ByVal claimGroupId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Dim result As New CreditorRegistryDS()
            Adapter(transaction).FillByClaimGroupId(result.CreditorClaim, claimGroupId)
            Return result
        End Function

        ''' <summary>The current claims of the other co-creditors of a group.</summary>
        Public Shared Function GetByClaimGroupIdWithoutCurrent(ByVal claimGroupId As Guid, ByVal claimId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, "CC.claim_group_id = @p0 AND CC.claim_id <> @p1 AND (CC.is_archive IS NULL OR CC.is_archive = @p2) ORDER BY CC.number_line", claimGroupId, claimId, False)
        End Function

        Public Shared Function GetCountByClaimGroupIdWithoutCurrent(ByVal manProcId As Guid, ByVal claimGroupId As Guid, ByVal claimId As Guid) As Integer
            Return GetByClaimGroupIdWithoutCurrent(claimGroupId, claimId).CreditorClaim.Count
        End Function

        ''' <summary>The versions of a claim: the rows with this root.</summary>
        Public Shared Sub GetByRootId(ByVal rootId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            FillIn(ds, transaction, "CC.root_id = @p0 ORDER BY CC.save_changed_date", rootId)
        End Sub

        ''' <summary>The claims of a group and of the groups it replaced (prev_group_id), within a procedure.</summary>
        Public Shared Function GetByClaimAndPrevGroupId(ByVal manProcId As Guid, ByVal claimGroupId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, "(CC.claim_group_id = @p0 OR CC.prev_group_id = @p1) AND (CC.manproc_id = @p2 OR CR.manproc_id = @p3) ORDER BY CC.save_changed_date", claimGroupId, claimGroupId, manProcId, manProcId)
        End Function

        ''' <summary>The claims of a procedure that a later group replaced by the given one (their group is its prev_group_id).</summary>
        Public Shared Function GetByPrevGroupId(ByVal manProcId As Guid, ByVal groupId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Return FillIn(Nothing, transaction, "CC.prev_group_id = @p0 AND (CC.manproc_id = @p1 OR CR.manproc_id = @p2)", groupId, manProcId, manProcId)
        End Function

        ''' <summary>The claims on interest that point at the given main claim or group.</summary>
        Public Shared Sub GetListByClaimRefID(ByVal claimRefId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            FillIn(ds, transaction, "CC.claim_ref_id = @p0 AND (CC.is_archive IS NULL OR CC.is_archive = @p1)", claimRefId, False)
        End Sub

        ''' <summary>The claims of a team member of the procedure (claims for the work of the hired persons).</summary>
        Public Shared Function GetByManProcTeamId(ByVal teamId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, "CC.man_proc_team_id = @p0 AND (CC.is_archive IS NULL OR CC.is_archive = @p1)", teamId, False)
        End Function

        Public Shared Function GetByManProcIdAndTeamId(ByVal manProcId As Guid, ByVal teamId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Return FillIn(Nothing, transaction, "CC.man_proc_team_id = @p0 AND (CC.manproc_id = @p1 OR CR.manproc_id = @p2) AND (CC.is_archive IS NULL OR CC.is_archive = @p3)", teamId, manProcId, manProcId, False)
        End Function

        ''' <summary>The claims a money transaction created.</summary>
        Public Shared Function GetByTransactionId(ByVal transactionId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Return FillIn(Nothing, transaction, "CC.transaction_id = @p0", transactionId)
        End Function

        ''' <summary>All claims of a building.</summary>
        Public Shared Sub GetByBuilding(ByVal buildingId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            FillIn(ds, transaction, "(CC.building_id = @p0 OR CR.building_id = @p1)", buildingId, buildingId)
        End Sub

        ''' <summary>
        ''' The claims of a creditor entry: current ones, or with withArchive all versions. With
        ''' calculateSums the repaid sums as of the date (Date.MinValue: now) are filled in.
        ''' </summary>
        Public Shared Sub GetListByRegistryID(ByVal registryId As Guid, ByVal withArchive As Boolean, ByVal ds As CreditorRegistryDS, Optional ByVal calculateSums As Boolean = False, Optional ByVal onlyIncluded As Boolean = False, Optional ByVal [date] As Date = Nothing, Optional ByVal sumInHoldIsPending As Boolean = False)
            Dim condition As String = "CC.registry_id = @p0" & If(withArchive, "", " AND (CC.is_archive IS NULL OR CC.is_archive = @p1)") & If(onlyIncluded, " AND CC.include = @p2", "") & " ORDER BY CC.number_line"
            Fill(ds, condition, registryId, False, True)
            If calculateSums Then SetClaimsSumPaid(ds, If([date] = Date.MinValue, Date.Now, [date]), sumInHoldIsPending)
        End Sub

        ''' <summary>The claims of a building's creditor entry.</summary>
        Public Shared Sub GetListForBuildingByRegistryID(ByVal registryId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, "CC.registry_id = @p0 ORDER BY CC.number_line", registryId)
        End Sub

        ''' <summary>All claims of a creditor (contact) in the procedure.</summary>
        Public Shared Function GetAllClaimsByCreditorID(ByVal manProcId As Guid, ByVal contactId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing) As CreditorRegistryDS
            Return Fill(ds, "CR.manproc_id = @p0 AND CR.contact_id = @p1 ORDER BY CR.queue, CR.part, CC.number_line", manProcId, contactId)
        End Function

        ''' <summary>
        ''' The claims of a queue and part (0: every part) of the registry list; archived versions
        ''' only with includeArchive; a user's filter narrows the list.
        ''' </summary>
        Public Shared Sub GetList(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal ds As CreditorRegistryDS, Optional ByVal includeArchive As Boolean = False, Optional ByVal filterParams As BaseFilterParams = Nothing)
            Dim condition As String = "CR.manproc_id = @p0 AND CR.queue = @p1" & If(part = 0, "", " AND CR.part = @p3") &
                If(includeArchive, "", " AND (CC.is_archive IS NULL OR CC.is_archive = @p2)")
            FillFiltered(ds, condition, filterParams, manProcId, queue, False, part)
        End Sub

        ''' <summary>All claims of the registry (not the current ones), archived ones included, narrowed by a user's filter.</summary>
        Public Shared Sub GetAllRegistryClaims(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal filterParams As BaseFilterParams = Nothing)
            FillFiltered(ds, "CR.manproc_id = @p0 AND NOT (" & CurrentQueues & ")", filterParams, manProcId)
        End Sub

        Private Shared Sub FillFiltered(ByVal ds As CreditorRegistryDS, ByVal condition As String, ByVal filterParams As BaseFilterParams, ByVal ParamArray values As Object())
            Dim filter As String = BaseFilterParams.Condition(filterParams, "CreditorClaim", "CC", "CreditorRegistry", "CR", "Contact", "C")
            If filter = String.Empty Then
                Fill(ds, condition & " ORDER BY CR.queue, CR.part, CC.number_line", values)
                Return
            End If
            Dim text As String = SelectTextOf(condition & " AND (" & filter & ") ORDER BY CR.queue, CR.part, CC.number_line")
            BaseFilterParams.Fill(ds.CreditorClaim, text, filterParams.FilterParams, Nothing, Nothing, values)
            For Each row As CreditorClaimRow In ds.CreditorClaim.Where(Function(r) r.RowState = DataRowState.Added).ToList()
                row._have_group_id = Not row.Isclaim_group_idNull()
                row._exclude = Not row.Isexclude_dateNull()
                row._sum_paid = 0
                row._confirmed_sum_paid = 0
                row.AcceptChanges()
            Next
        End Sub

        ''' <summary>The claim adapter's select with a condition, for the fills that add a user's filter.</summary>
        Private Shared Function SelectTextOf(ByVal condition As String) As String
            Dim command As New StringBuilder()
            command.Append("SELECT CC.*, CR.queue AS _queue, CR.part AS _part, CR.contact_id AS _contact_id, CR.creditor_no AS _creditor_no, ")
            command.Append("COALESCE(NULLIF(CR.name, ''), ").Append(RegistrySql.ContactName("C")).Append(") AS _name, C.inn AS _inn, CASE WHEN CC.canvote THEN 1 ELSE 0 END AS _voted ")
            command.Append("FROM (CreditorClaim AS CC LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) ")
            command.Append("LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id WHERE ").Append(condition)
            Return command.ToString()
        End Function

        ''' <summary>
        ''' The claims of a queue of the registry with the part code (ConvertClaimPart; 0: all,
        ''' 1-3: that part of the creditor entry, 4/5/6: the main claims of part 1/2/4, 7: the claims
        ''' on interest) entered into the registry by the date.
        ''' </summary>
        Public Shared Sub GetListByQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Integer, ByVal [date] As Date, ByVal ds As CreditorRegistryDS, Optional ByVal excludeArchive As Boolean = False, Optional ByVal calculateSums As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim condition As New StringBuilder("CR.manproc_id = @p0 AND CR.queue = @p1 AND CC.date_in <= @p2")
            Select Case part
                Case 1, 2, 3
                    condition.Append(" AND CR.part = @p3")
                Case 4, 5, 6
                    condition.Append(" AND CR.part = @p3 AND CC.claim_ref_id IS NULL")
                Case 7
                    condition.Append(" AND CC.claim_ref_id IS NOT NULL")
            End Select
            If excludeArchive Then condition.Append(" AND (CC.is_archive IS NULL OR CC.is_archive = @p4)")
            Dim registryPart As Integer = If(part = 4, 1, If(part = 5, 2, If(part = 6, 4, part)))
            FillIn(ds, transaction, condition.ToString() & " ORDER BY CR.creditor_no, CC.number_line", manProcId, queue, EndOfDay([date]), registryPart, False)
            If calculateSums Then SetClaimsSumPaid(ds, [date], False)
        End Sub

        ''' <summary>The last moment of the date's day (the registry counts a whole day).</summary>
        Friend Shared Function EndOfDay(ByVal [date] As Date) As Date
            Return If([date].Date = Date.MaxValue.Date, Date.MaxValue, [date].Date.AddDays(1).AddTicks(-10))
        End Function

        ''' <summary>The current claims of a queue (11-15) as of the date.</summary>
        Public Shared Sub GetListByQueueCurClaim(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As Date, ByVal ds As CreditorRegistryDS, Optional ByVal calculateSums As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing)
            FillIn(ds, transaction, "CR.manproc_id = @p0 AND CR.queue = @p1 AND (CC.claim_date IS NULL OR CC.claim_date <= @p2) AND (CC.is_archive IS NULL OR CC.is_archive = @p3) ORDER BY CC.claim_date",
                manProcId, queue, [date], False)
            If calculateSums Then SetClaimsSumPaid(ds, [date], False)
        End Sub

        ''' <summary>
        ''' The claims of a queue (and part of the creditor entry; 0 for all) in the registry at the
        ''' date, of a kind of claim (commitment) when one is given.
        ''' </summary>
        Public Shared Sub GetListByDate(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As Date, ByVal part As Byte, ByVal claimType As Byte, ByVal ds As CreditorRegistryDS)
            Dim condition As String = "CR.manproc_id = @p0 AND CR.queue = @p1 AND CC.date_in <= @p2 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p3) AND (CC.is_archive IS NULL OR CC.is_archive = @p4)" &
                If(part = 0, "", " AND CR.part = @p5") & " ORDER BY CR.creditor_no, CC.number_line"
            Fill(ds, condition, manProcId, queue, [date], [date], False, part)
            If claimType > 0 Then
                Dim code As Byte = ConvertClaimPart(queue, claimType)
                For Each row As CreditorClaimRow In ds.CreditorClaim.ToList()
                    Dim isInterest As Boolean = Not row.Isclaim_ref_idNull()
                    If (code = 7) <> isInterest Then row.Table.Rows.Remove(row)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The current claims of the procedure (queues 11-15, or the one asked), with their repaid
        ''' sums when asked, and without the repaid ones unless includePaid.
        ''' </summary>
        Public Shared Sub GetListCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, Optional ByVal calculateSums As Boolean = True, Optional ByVal includePaid As Boolean = True)
            If queue = 0 Then
                Fill(ds, "CR.manproc_id = @p0 AND " & CurrentQueues & " AND (CC.is_archive IS NULL OR CC.is_archive = @p1) ORDER BY CR.queue, CC.claim_date", manProcId, False)
            Else
                Fill(ds, "CR.manproc_id = @p0 AND CR.queue = @p2 AND (CC.is_archive IS NULL OR CC.is_archive = @p1) ORDER BY CC.claim_date", manProcId, False, queue)
            End If
            If calculateSums OrElse Not includePaid Then SetClaimsSumPaid(ds, Date.Now, False)
            If Not includePaid Then
                For Each row As CreditorClaimRow In ds.CreditorClaim.Where(Function(c) Not c.Is_sum_restNull() AndAlso c._sum_rest <= 0).ToList()
                    ds.CreditorClaim.RemoveCreditorClaimRow(row)
                Next
            End If
        End Sub

        ''' <summary>The claims of the procedure in the registry at the date (included and not excluded).</summary>
        Public Shared Sub GetListIncludedByManProcId(ByVal ds As CreditorRegistryDS, ByVal [date] As Date, ByVal manProcId As Guid)
            Fill(ds, "CR.manproc_id = @p0 AND CC.include = @p1 AND CC.date_in <= @p2 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p3) AND (CC.is_archive IS NULL OR CC.is_archive = @p4) ORDER BY CR.queue, CR.part, CC.number_line",
                manProcId, True, [date], [date], False)
        End Sub

        ''' <summary>
        ''' The claims of the procedure's registry for its list: with includeArchive the archived
        ''' versions too, with calculateSums the repaid sums as of now, and without the current claims
        ''' unless withCurrent.
        ''' </summary>
        Public Shared Sub GetList2(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal part As Byte, ByVal includeArchive As Boolean, ByVal withCurrent As Boolean, ByVal calculateSums As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim condition As New StringBuilder("CR.manproc_id = @p0")
            If queue > 0 Then condition.Append(" AND CR.queue = @p1")
            If part > 0 Then condition.Append(" AND CR.part = @p2")
            If Not withCurrent Then condition.Append(" AND NOT (" & CurrentQueues & ")")
            If Not includeArchive Then condition.Append(" AND (CC.is_archive IS NULL OR CC.is_archive = @p3)")
            FillIn(ds, transaction, condition.ToString() & " ORDER BY CR.queue, CR.part, CC.number_line", manProcId, queue, part, False)
            If calculateSums Then SetClaimsSumPaid(ds, Date.Now, False)
        End Sub

        ''' <summary>The claims of the buildings' register (queue 100 and the builders' queues with a building), archived ones when asked, with _is_hist as of now.</summary>
        Public Shared Sub GetListBuildings(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal includeArchive As Boolean = False)
            FillIn(ds, transaction, "CR.manproc_id = @p0 AND (CR.queue = @p1 OR CC.building_id IS NOT NULL OR CR.building_id IS NOT NULL)" &
                If(includeArchive, "", " AND (CC.is_archive IS NULL OR CC.is_archive = @p2)") & " ORDER BY CC.number_line", manProcId, CByte(100), False)
            CalculateIsHistoryForBuilding(ds, Date.Now, True, transaction)
        End Sub

        ''' <summary>The name of the claim's creditor.</summary>
        Public Shared Function GetCreditorNameByClaimId(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim row As CreditorClaimRow = GetById(claimId, Nothing, transaction)
            Return If(row Is Nothing OrElse row.Is_nameNull(), String.Empty, row._name)
        End Function

        ''' <summary>
        ''' The claims of the procedure a user picks from for an EFRSB message: found by the
        ''' creditor's name, INN or (for a date) the date the claim was received, without the ones
        ''' already picked.
        ''' </summary>
        Public Shared Function FindByCreditorNameOrClaimReceiptDate(ByVal query As QueryCreditorClaim) As List(Of CreditorSelectForEfrsbInfo)
            Dim text As New StringBuilder()
            text.Append("SELECT CR.manproc_id AS cr_manproc_id, CR.registry_id AS cr_registry_id, CR.queue AS cr_queue, CR.part AS cr_part, ")
            text.Append("CC.claim_id AS cc_claim_id, CC.claim_ref_id AS cc_claim_ref_id, CC.claim_group_id AS cc_claim_group_id, CC.claim_sum AS cc_claim_sum, ")
            text.Append("CC.receipt_date AS cc_receipt_date, CC.commitment AS cc_commitment, CC.claim AS cc_claim, C.type_id AS c_type_id, ")
            text.Append("C.firstname AS c_firstname, C.lastname AS c_lastname, C.middlename AS c_middlename, C.shortname AS c_shortname, ")
            text.Append("C.inn AS c_inn, C.ogrn AS c_ogrn, C.contact_id AS c_contact_id ")
            text.Append("FROM (CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) ")
            text.Append("LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id ")
            text.Append("WHERE CR.manproc_id = @p0 AND (CC.is_archive IS NULL OR CC.is_archive = @p1)")
            Dim values As New List(Of Object) From {If(query.ManagerProcedureInfo Is Nothing, Guid.Empty, query.ManagerProcedureInfo.ManProcId), False}
            If query.DateQuery.HasValue Then
                text.Append(" AND CC.receipt_date >= @p2 AND CC.receipt_date < @p3")
                values.Add(query.DateQuery.Value.Date)
                values.Add(query.DateQuery.Value.Date.AddDays(1))
            ElseIf Not String.IsNullOrEmpty(query.QueryText) Then
                text.Append(" AND (LOWER(COALESCE(C.lastname, '') || ' ' || COALESCE(C.firstname, '') || ' ' || COALESCE(C.middlename, '') || ' ' || COALESCE(C.shortname, '')) LIKE @p2 OR C.inn LIKE @p3)")
                values.Add("%" & query.QueryText.Trim().ToLower() & "%")
                values.Add(query.QueryText.Trim() & "%")
            End If
            text.Append(" ORDER BY C.lastname")
            Dim result As New List(Of CreditorSelectForEfrsbInfo)
            Using command As IDbCommand = DB.g_Connection.CreateCommand()
                command.CommandText = text.ToString()
                For i As Integer = 0 To values.Count - 1
                    command.AddParameterWithValue("@p" & i, values(i), If(TypeOf values(i) Is Guid, DbType.Guid, If(TypeOf values(i) Is Date, DbType.DateTime, If(TypeOf values(i) Is Boolean, DbType.Boolean, DbType.String))))
                Next
                Using reader As IDataReader = command.ExecuteReader()
                    result = CreditorSelectForEfrsbInfo.GetItems(reader)
                End Using
            End Using
            If query.ExcludeClaimIds IsNot Nothing Then result.RemoveAll(Function(i) query.ExcludeClaimIds.Contains(i.Claim.ClaimId))
            Return result
        End Function

#End Region

#Region "Numbers"

        Private Shared Function MaxOf(ByVal column As String, ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Integer, ByVal buildingId As Guid, ByVal transaction As IDbTransaction) As Integer
            Dim text As New StringBuilder("SELECT MAX(CC." & column & ") FROM CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id WHERE CR.manproc_id = @p0 AND CR.queue = @p1")
            If part >= 0 Then text.Append(" AND COALESCE(CR.part, 0) = @p2")
            If buildingId <> Guid.Empty Then text.Append(" AND (CC.building_id = @p3 OR CR.building_id = @p4)")
            Dim value As Object = New BOQuery(transaction).Value(text.ToString(), manProcId, queue, part, buildingId, buildingId)
            Return If(value Is Nothing, 0, Convert.ToInt32(value))
        End Function

        ''' <summary>The next line number of a queue and part of the registry (of a building when one is given).</summary>
        Public Shared Function GetNextNumberLine(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, Optional ByVal buildingId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Return MaxOf("number_line", manProcId, queue, part, buildingId, transaction) + 1
        End Function

        ''' <summary>The next claim number of a queue (of a building when one is given).</summary>
        Public Shared Function GetNextNumber(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal queue As Byte, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Return MaxOf("claim_no", manProcId, queue, -1, buildingId, transaction) + 1
        End Function

        ''' <summary>True when another current claim of the queue and part (and building) has this line number.</summary>
        Public Shared Function IsNumberLineExist(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal claimId As Guid, ByVal numberLine As String) As Boolean
            Dim number As Integer
            If Not Integer.TryParse(numberLine, number) Then Return False
            Dim text As String = "SELECT COUNT(*) FROM CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id " &
                "WHERE CR.manproc_id = @p0 AND CR.queue = @p1 AND COALESCE(CR.part, 0) = @p2 AND CC.number_line = @p3 AND CC.claim_id <> @p4 AND (CC.is_archive IS NULL OR CC.is_archive = @p5)" &
                If(buildingId = Guid.Empty, "", " AND (CC.building_id = @p6 OR CR.building_id = @p7)")
            Return Convert.ToInt32(New BOQuery().Value(text, manProcId, queue, part, number, claimId, False, buildingId, buildingId)) > 0
        End Function

        ''' <summary>True when the claim's creditor has no number in the registry.</summary>
        Public Shared Function IsNullNumberLine(ByVal claim As CreditorClaimRow, ByVal manProcId As Guid) As Boolean
            If claim.Isregistry_idNull() Then Return True
            Dim ds As New CreditorRegistryDS()
            CreditorRegistryBO.GetById(claim.registry_id, ds, Nothing)
            Return ds.CreditorRegistry.Count = 0 OrElse ds.CreditorRegistry(0).Iscreditor_noNull() OrElse ds.CreditorRegistry(0).creditor_no <= 0
        End Function

        ''' <summary>
        ''' The code of a part of a queue the claims are read by: for the queues with parts (3, 10,
        ''' 43, 44, 50) part 1 → 4 (main claims secured by a pledge), 2 → 5 (the other main claims),
        ''' 3 → 7 (the claims on interest), 4 → 6 (the penalties); 0 otherwise (all parts).
        ''' </summary>
        Public Shared Function ConvertClaimPart(ByVal queue As Byte, ByVal part As Byte) As Byte
            If queue <> 3 AndAlso queue <> 10 AndAlso queue <> 43 AndAlso queue <> 44 AndAlso queue <> 50 Then Return 0
            Select Case part
                Case 1
                    Return 4
                Case 2
                    Return 5
                Case 3
                    Return 7
                Case 4
                    Return 6
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>The part a code of ConvertClaimPart stands for (1 for any other code).</summary>
        Public Shared Function RevertClaimPart(ByVal queue As Byte, ByVal code As Byte) As Byte
            Select Case code
                Case 5
                    Return 2
                Case 7
                    Return 3
                Case 6
                    Return 4
                Case Else
                    Return 1
            End Select
        End Function

        ''' <summary>True for the queues of the participants of the construction (100) and the builder's third queue (10).</summary>
        Public Shared Function IsQueueBuildings(ByVal queue As Byte) As Boolean
            Return queue = 100
        End Function

        ''' <summary>
        ''' The date the version before the claim entered the registry, which the claim's own date
        ''' may not precede: with createArchive (the stored claim becomes that version) the stored
        ''' claim's date, else its previous (archived) version's; Date.MinValue without one.
        ''' </summary>
        Public Shared Function GetPrevDate(ByVal claim As CreditorClaimRow, ByVal createArchive As Boolean) As Date
            Dim previousId As Object = Nothing
            If createArchive Then
                previousId = claim.claim_id
            ElseIf Not claim.Isprev_idNull() Then
                previousId = claim.prev_id
            End If
            If previousId Is Nothing Then Return Date.MinValue
            Dim value As Object = New BOQuery().Value("SELECT date_in FROM CreditorClaim WHERE claim_id = @p0", previousId)
            Return If(value Is Nothing, Date.MinValue, CDate(value))
        End Function

        ''' <summary>The date the claim's next version entered the registry, which the claim's own date may not pass; Date.MaxValue without one.</summary>
        Public Shared Function GetNextDate(ByVal claim As CreditorClaimRow) As Date
            If claim.Isnext_idNull() Then Return Date.MaxValue
            Dim value As Object = New BOQuery().Value("SELECT date_in FROM CreditorClaim WHERE claim_id = @p0", claim.next_id)
            Return If(value Is Nothing, Date.MaxValue, CDate(value))
        End Function

#End Region

#Region "Sums"

        ''' <summary>
        ''' Fills the repaid sum (_sum_paid; for co-creditors the group's), what is left (_sum_rest)
        ''' and both shares, and the same of the confirmed repayments (_confirmed_*), as of the date.
        ''' A claim ended for what was repaid (status 1) is left with no rest.
        ''' </summary>
        Friend Shared Sub SetClaimsSumPaid(ByVal ds As CreditorRegistryDS, ByVal [date] As Date, ByVal pendingCounts As Boolean)
            For Each claim As CreditorClaimRow In ds.CreditorClaim
                If claim.RowState = DataRowState.Deleted Then Continue For
                Dim paid As Decimal = CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, [date], If(claim.Isroot_idNull(), claim.claim_id, claim.root_id), True)
                Dim confirmed As Decimal = CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, [date], If(claim.Isroot_idNull(), claim.claim_id, claim.root_id), pendingCounts)
                Dim sum As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum)
                If Not claim.IsstatusNull() AndAlso claim.status = BaseRegistryTotalItem.StatusType.Partly Then sum = paid
                claim._sum_paid = paid
                claim._sum_rest = sum - paid
                claim._confirmed_sum_paid = confirmed
                claim._confirmed_sum_rest = sum - confirmed
                If sum > 0 Then
                    claim._paid_percent = Math.Round(paid / sum * 100, 2)
                    claim._rest_percent = Math.Round((sum - paid) / sum * 100, 2)
                    claim._confirmed_paid_percent = Math.Round(confirmed / sum * 100, 2)
                    claim._confirmed_rest_percent = Math.Round((sum - confirmed) / sum * 100, 2)
                End If
            Next
        End Sub

        ''' <summary>The claimed sum of a queue in the registry at the date (a group of co-creditors once).</summary>
        Public Shared Function GetTotalClaimSumInQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As Date) As Decimal
            Dim ds As New CreditorRegistryDS()
            GetListByDate(manProcId, queue, [date], 0, 0, ds)
            Return TotalOnce(ds.CreditorClaim)
        End Function

        ''' <summary>The claimed sum of a creditor in a queue (and part) in the registry at the date.</summary>
        Public Shared Function GetTotalClaimSumByCreditor(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal [date] As Date, ByVal part As Byte, ByVal claimType As Byte) As Decimal
            Dim ds As New CreditorRegistryDS()
            GetListByDate(manProcId, queue, [date], part, claimType, ds)
            Return TotalOnce(ds.CreditorClaim.Where(Function(c) Not c.Is_contact_idNull() AndAlso c._contact_id = contactId))
        End Function

        Private Shared Function TotalOnce(ByVal claims As IEnumerable(Of CreditorClaimRow)) As Decimal
            Dim groups As New HashSet(Of Guid)
            Dim total As Decimal = 0
            For Each claim As CreditorClaimRow In claims
                If Not claim.Isclaim_group_idNull() AndAlso Not groups.Add(claim.claim_group_id) Then Continue For
                If Not claim.Isclaim_sumNull() Then total += claim.claim_sum
            Next
            Return total
        End Function

        ''' <summary>The number of claims in the registry of the procedure by the date (included, not excluded).</summary>
        Public Shared Function GetTotalIncludeClaimCountByDate(ByVal manProcId As Guid, ByVal [date] As Date) As Integer
            Dim ds As New CreditorRegistryDS()
            GetListIncludedByManProcId(ds, [date], manProcId)
            Return ds.CreditorClaim.AsEnumerable().Count(Function(c) c.Isroot_idNull() OrElse c.root_id = c.claim_id)
        End Function

        ''' <summary>The decisions to include a claim (included claims, first versions).</summary>
        Public Shared Function GetIncludeClaimsCount(ByVal manProcId As Guid) As Integer
            Return CountClaims(manProcId, True)
        End Function

        ''' <summary>The decisions to refuse a claim (claims not included).</summary>
        Public Shared Function GetRefuseClaimsCount(ByVal manProcId As Guid) As Integer
            Return CountClaims(manProcId, False)
        End Function

        Private Shared Function CountClaims(ByVal manProcId As Guid, ByVal included As Boolean) As Integer
            Dim text As String = "SELECT COUNT(*) FROM CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id " &
                "WHERE CR.manproc_id = @p0 AND NOT (" & CurrentQueues & ") AND (CC.root_id IS NULL OR CC.root_id = CC.claim_id) AND COALESCE(CC.include, @p1) = @p2"
            Return Convert.ToInt32(New BOQuery().Value(text, manProcId, False, included))
        End Function

        ''' <summary>
        ''' Fills the repayment state of co-creditors' building claims: a claim counts as history
        ''' (_is_hist) when it was excluded by the date or a later version of it was entered by then.
        ''' </summary>
        Public Shared Sub CalculateIsHistoryForBuilding(ByVal ds As CreditorRegistryDS, ByVal [date] As Date, ByVal allClaims As Boolean, ByVal transaction As IDbTransaction)
            CalculateIsHistoryForBuilding(ds.CreditorClaim, [date])
        End Sub

        Public Shared Sub CalculateIsHistoryForBuilding(ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal [date] As Date, ByVal ownerId As Guid, ByVal ds As CreditorRegistryDS)
            CalculateIsHistoryForBuilding(claims, [date])
        End Sub

        Private Shared Sub CalculateIsHistoryForBuilding(ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal [date] As Date)
            Dim list As List(Of CreditorClaimRow) = claims.ToList()
            For Each claim As CreditorClaimRow In list
                Dim excluded As Boolean = Not claim.Isexclude_dateNull() AndAlso claim.exclude_date <= [date]
                Dim replaced As Boolean = Not claim.Isnext_idNull() AndAlso list.Any(Function(c) c.claim_id = claim.next_id AndAlso (c.Isdate_inNull() OrElse c.date_in <= [date]))
                claim._is_hist = excluded OrElse replaced
            Next
        End Sub

        ''' <summary>
        ''' The claims of a queue to distribute a sum among, with what is left of each and their total
        ''' (totalRest). A claim of co-creditors is one line named after all of them.
        ''' </summary>
        Public Shared Function CalculateForDistributeClaim(ByVal ds As CreditorRegistryDS, ByRef totalRest As Decimal) As List(Of ClaimInfo)
            SetClaimsSumPaid(ds, Date.Now, True)
            Dim result As New List(Of ClaimInfo)
            Dim groups As New HashSet(Of Guid)
            For Each claim As CreditorClaimRow In RegistryFacade.GetRootClaims(ds.CreditorClaim)
                If Not claim.Isexclude_dateNull() Then Continue For
                If Not claim.Isclaim_group_idNull() AndAlso Not groups.Add(claim.claim_group_id) Then Continue For
                Dim name As String = If(claim.Is_nameNull(), String.Empty, claim._name)
                If Not claim.Isclaim_group_idNull() Then
                    name = String.Join(", ", ds.CreditorClaim.Where(Function(c) Not c.Isclaim_group_idNull() AndAlso c.claim_group_id = claim.claim_group_id AndAlso (c.Isis_archiveNull() OrElse Not c.is_archive) AndAlso Not c.Is_nameNull()).Select(Function(c) c._name))
                End If
                Dim info As New ClaimInfo With {
                    .ClaimID = claim.claim_id,
                    .CreditorName = If(claim.Is_nameNull(), String.Empty, claim._name),
                    .Name = name,
                    .ClaimSum = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum),
                    .RestSum = If(claim.Is_sum_restNull(), 0D, claim._sum_rest),
                    .DateIn = If(claim.Isdate_inNull(), If(claim.Isclaim_dateNull(), Date.MinValue, claim.claim_date), claim.date_in),
                    .Status = If(claim.IsincludeNull() OrElse claim.include, ClaimStatus.Included, ClaimStatus.NotIncluded)}
                If info.RestSum < 0 Then info.RestSum = 0
                result.Add(info)
            Next
            totalRest = result.Sum(Function(c) c.RestSum)
            Return result
        End Function

        ''' <summary>Each claim's share (Percent) of the total rest of the claims a sum is distributed among.</summary>
        Public Shared Sub CalculateForCreditorRegistry(ByVal claims As List(Of ClaimInfo), ByVal totalRest As Double)
            For Each claim As ClaimInfo In claims
                claim.Percent = If(totalRest > 0, CDbl(claim.RestSum) / totalRest, 0)
                claim.PercentRound = Math.Round(claim.Percent * 100, 2)
            Next
        End Sub

        ''' <summary>
        ''' What a sum pays of current claims: in the order the claims arose (their date), each in full
        ''' until the sum runs out.
        ''' </summary>
        Public Shared Sub CalculatePaidSumForDemands(ByVal claims As List(Of ClaimInfo), ByVal sum As Decimal)
            Dim left As Decimal = sum
            For Each claim As ClaimInfo In claims.OrderBy(Function(c) c.DateIn)
                claim.SumToPaid = Math.Max(0D, Math.Min(claim.RestSum, left))
                left -= claim.SumToPaid
            Next
            Dim total As Decimal = claims.Sum(Function(c) c.RestSum)
            For Each claim As ClaimInfo In claims
                claim.Percent = If(total > 0, CDbl(claim.RestSum / total), 0)
                claim.PercentRound = Math.Round(claim.Percent * 100, 2)
            Next
        End Sub

        ''' <summary>
        ''' The repayments a distribution makes: one per claim with something to pay (SumToPaid),
        ''' entered at dateIn and paid at datePaid, with the comment. The rows are in the returned data
        ''' set, not yet saved.
        ''' </summary>
        Public Shared Function DistributeClaim(ByVal isCurrent As Boolean, ByVal claims As List(Of ClaimInfo), ByVal sum As Double, ByVal dateIn As Date, ByVal datePaid As Date, ByVal comment As String) As CreditorRegistryDS
            Dim ds As New CreditorRegistryDS()
            For Each info As ClaimInfo In claims.Where(Function(c) c.SumToPaid > 0)
                Dim claim As CreditorClaimRow = GetById(info.ClaimID)
                If claim Is Nothing Then Continue For
                Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
                row.claim_id = If(claim.Isroot_idNull(), claim.claim_id, claim.root_id)
                row.date_in = dateIn
                row.date_paid = datePaid
                row.sum_paid = info.SumToPaid
                If Not String.IsNullOrEmpty(comment) Then row.comment = comment
                ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
            Next
            Return ds
        End Function

        ''' <summary>The repayments a distribution among current claims makes, entered and paid at the date.</summary>
        Public Shared Function DistributeClaimCurrent(ByVal isCurrent As Boolean, ByVal claims As List(Of ClaimInfo), ByVal sum As Double, ByVal datePaid As Date, ByVal comment As String) As CreditorRegistryDS
            Return DistributeClaim(isCurrent, claims, sum, datePaid, datePaid, comment)
        End Function

        ''' <summary>
        ''' The interest on a claim for a period at an annual rate (0.085 for 8.5 %), day by day on the
        ''' days of each year, on what was left of the claim each day; the calculation is described
        ''' line by line in log.
        ''' </summary>
        Public Shared Function PercentCalculate(ByVal dateStart As Date, ByVal dateEnd As Date, ByVal rate As Decimal, ByVal ds As CreditorRegistryDS, ByRef log As String) As Decimal
            Dim text As New StringBuilder()
            Dim total As Decimal = 0
            If ds.CreditorClaim.Count = 0 OrElse dateEnd < dateStart Then
                log = String.Empty
                Return 0
            End If
            Dim claim As CreditorClaimRow = ds.CreditorClaim(0)
            Dim histories As New CreditorRegistryDS()
            CreditorClaimHistoryBO.GetListByClaimID(If(claim.Isroot_idNull(), claim.claim_id, claim.root_id), dateEnd, histories)
            Dim payments As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = RegistryFacade.GetRootHistories(histories.CreditorClaimHistory).Where(Function(h) Not h.Isdate_paidNull() AndAlso Not h.Issum_paidNull()).OrderBy(Function(h) h.date_paid).ToList()
            Dim rest As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum) - payments.Where(Function(h) h.date_paid < dateStart).Sum(Function(h) h.sum_paid)
            Dim periodStart As Date = dateStart
            Dim points As New List(Of Date)(payments.Where(Function(h) h.date_paid >= dateStart AndAlso h.date_paid <= dateEnd).Select(Function(h) h.date_paid.Date).Distinct())
            points.Add(dateEnd.AddDays(1))
            For Each point As Date In points
                Dim periodEnd As Date = point.AddDays(-1)
                If periodEnd >= periodStart AndAlso rest > 0 Then
                    Dim day As Date = periodStart
                    While day <= periodEnd
                        Dim yearEnd As Date = New Date(day.Year, 12, 31)
                        Dim partEnd As Date = If(periodEnd < yearEnd, periodEnd, yearEnd)
                        Dim days As Integer = DifferenceTwoDate(day, partEnd)
                        Dim interest As Decimal = Math.Round(rest * rate * days / DaysInYear(day.Year), 2)
                        text.AppendFormat("{0:d} - {1:d}: {2:N2} × {3:P2} × {4} / {5} = {6:N2}", day, partEnd, rest, rate, days, DaysInYear(day.Year), interest).AppendLine()
                        total += interest
                        day = partEnd.AddDays(1)
                    End While
                End If
                rest -= payments.Where(Function(h) h.date_paid.Date = point).Sum(Function(h) h.sum_paid)
                periodStart = point
            Next
            text.AppendFormat("Итого: {0:N2}", total)
            log = text.ToString()
            Return total
        End Function

        Private Shared Function DaysInYear(ByVal year As Integer) As Integer
            Return If(Date.IsLeapYear(year), 366, 365)
        End Function

        ''' <summary>The days from the first to the last date, both counted.</summary>
        Public Shared Function DifferenceTwoDate(ByVal dateStart As Date, ByVal dateEnd As Date) As Integer
            Return CInt((dateEnd.Date - dateStart.Date).TotalDays) + 1
        End Function

        ''' <summary>The claims by creditor number, then line and claim number.</summary>
        Public Shared Function SortClaims(ByVal claims As CreditorClaimRow()) As CreditorClaimRow()
            Return claims.OrderBy(Function(c) If(c.Is_creditor_noNull(), String.Empty, c._creditor_no)).ThenBy(Function(c) If(c.Isnumber_lineNull(), 0, c.number_line)).ThenBy(Function(c) If(c.Isclaim_noNull(), 0, c.claim_no)).ToArray()
        End Function

        ''' <summary>
        ''' The bank details of each claim's creditor: what the claim itself has, else what its creditor
        ''' entry has; the requisites text is made of the structured ones when it is missing.
        ''' </summary>
        Public Shared Sub SetBankDetails(ByVal ds As CreditorRegistryDS)
            Dim registry As New Dictionary(Of Guid, CreditorRegistryRow)
            For Each claim As CreditorClaimRow In ds.CreditorClaim
                If claim.Isregistry_idNull() Then Continue For
                Dim entry As CreditorRegistryRow = Nothing
                If Not registry.TryGetValue(claim.registry_id, entry) Then
                    Dim rds As New CreditorRegistryDS()
                    CreditorRegistryBO.GetById(claim.registry_id, rds, Nothing)
                    entry = rds.CreditorRegistry.FirstOrDefault()
                    registry(claim.registry_id) = entry
                End If
                If entry Is Nothing Then Continue For
                If claim.Iscreditor_bank_nameNull() AndAlso Not entry.Iscreditor_bank_nameNull() Then claim.creditor_bank_name = entry.creditor_bank_name
                If claim.Iscreditor_bank_bikNull() AndAlso Not entry.Iscreditor_bank_bikNull() Then claim.creditor_bank_bik = entry.creditor_bank_bik
                If claim.Iscreditor_bank_schetNull() AndAlso Not entry.Iscreditor_bank_schetNull() Then claim.creditor_bank_schet = entry.creditor_bank_schet
                If claim.Iscreditor_bank_korrschetNull() AndAlso Not entry.Iscreditor_bank_korrschetNull() Then claim.creditor_bank_korrschet = entry.creditor_bank_korrschet
                If claim.Iscreditor_bank_branch_nameNull() AndAlso Not entry.Iscreditor_bank_branch_nameNull() Then claim.creditor_bank_branch_name = entry.creditor_bank_branch_name
                If claim.Iscreditor_bank_is_structuredNull() AndAlso Not entry.Iscreditor_bank_is_structuredNull() Then claim.creditor_bank_is_structured = entry.creditor_bank_is_structured.ToString()
                If claim.Iscreditor_bank_requisitesNull() Then
                    If Not entry.Iscreditor_bank_requisitesNull() AndAlso entry.creditor_bank_requisites <> String.Empty Then
                        claim.creditor_bank_requisites = entry.creditor_bank_requisites
                    ElseIf Not claim.Iscreditor_bank_schetNull() Then
                        claim.creditor_bank_requisites = String.Format("р/с {0} в {1}, БИК {2}, к/с {3}", claim.creditor_bank_schet,
                            If(claim.Iscreditor_bank_nameNull(), "", claim.creditor_bank_name), If(claim.Iscreditor_bank_bikNull(), "", claim.creditor_bank_bik), If(claim.Iscreditor_bank_korrschetNull(), "", claim.creditor_bank_korrschet))
                    End If
                End If
            Next
            ds.CreditorClaim.AcceptChanges()
        End Sub

#End Region

#Region "Creating and saving"

        ''' <summary>A new claim row of the data set (not yet added): new id, its own claim group, not archived.</summary>
        Public Shared Function NewCreditorClaimRow(ByVal ds As CreditorRegistryDS) As CreditorClaimRow
            Dim row As CreditorClaimRow = ds.CreditorClaim.NewCreditorClaimRow()
            row.claim_id = Guid.NewGuid()
            row.claim_group_id = row.claim_id
            row.root_id = row.claim_id
            row.is_archive = False
            row.datetime_added = Date.Now
            Return row
        End Function

        ''' <summary>
        ''' Saves the new creditor entries and the new claims of the data set; a claim takes its
        ''' procedure from its entry, and one without a line number gets the next one of its procedure
        ''' and part. The note is kept with each new claim that has none.
        ''' </summary>
        Public Shared Sub Create(ByVal ds As CreditorRegistryDS, ByVal note As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim registry As New CreditorRegistryTableAdapter() With {.Transaction = transaction}
            registry.Update(ds.CreditorRegistry)
            Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
            Dim lastNumbers As New Dictionary(Of String, Integer)
            For Each row As CreditorClaimRow In ds.CreditorClaim
                If row.RowState <> DataRowState.Added Then Continue For
                If row.Ismanproc_idNull() AndAlso Not row.Isregistry_idNull() Then
                    Dim entry As CreditorRegistryRow = ds.CreditorRegistry.FindByregistry_id(row.registry_id)
                    If entry Is Nothing Then entry = CreditorRegistryBO.GetRegistryRowById(row.registry_id, transaction)
                    If entry IsNot Nothing AndAlso Not entry.Ismanproc_idNull() Then row.manproc_id = entry.manproc_id
                End If
                If row.Isnumber_lineNull() AndAlso Not row.Ismanproc_idNull() Then
                    Dim part As Integer = If(row.IspartNull(), 0, row.part)
                    Dim key As String = row.manproc_id.ToString() & "|" & part
                    Dim last As Integer
                    If Not lastNumbers.TryGetValue(key, last) Then last = adapter.GetMaxNumberLine(row.manproc_id, part)
                    row.number_line = last + 1
                    lastNumbers(key) = row.number_line
                End If
                If row.IsnoteNull() AndAlso Not String.IsNullOrEmpty(note) Then row.note = note
                If row.Issave_changed_dateNull() Then row.save_changed_date = Date.Now
            Next
            adapter.Update(ds.CreditorClaim)
        End Sub

        ''' <summary>Saves the new claims of the data set in the given transaction.</summary>
        Public Shared Sub CreateWithTransaction(ByVal ds As CreditorRegistryDS, ByVal note As String, ByVal transaction As IDbTransaction)
            Create(ds, note, transaction)
        End Sub

        ''' <summary>Writes every change of the claims of the data set (as an import or a copy brings them).</summary>
        Public Shared Sub UpdateAll(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(transaction, connection).Update(ds.CreditorClaim)
        End Sub

        ''' <summary>
        ''' Saves an edited claim. With createArchive the version before the edit is kept as an
        ''' archived row of the same claim group (a new id, pointing at the edited claim by next_id,
        ''' which in turn points back by prev_id). With commit the transaction (when one is given)
        ''' is committed afterwards, and rolled back on failure. Returns the id of the saved claim.
        ''' </summary>
        Public Shared Function Update(ByVal row As CreditorClaimRow, ByVal originalRow As CreditorClaimRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal commit As Boolean = True) As Guid
            Try
                Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
                If createArchive Then
                    Dim archive As New CreditorRegistryDS()
                    Dim archived As CreditorClaimRow = archive.CreditorClaim.NewCreditorClaimRow()
                    Dim source As DataRow = originalRow
                    Dim version As DataRowVersion = If(originalRow.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
                    For Each column As DataColumn In archive.CreditorClaim.Columns
                        If ds.CreditorClaim.Columns.Contains(column.ColumnName) AndAlso originalRow.Table.Columns.Contains(column.ColumnName) Then archived(column) = source(column.ColumnName, version)
                    Next
                    archived.claim_id = Guid.NewGuid()
                    archived.is_archive = True
                    archived.next_id = row.claim_id
                    archive.CreditorClaim.AddCreditorClaimRow(archived)
                    adapter.Update(archive.CreditorClaim)
                    row.prev_id = archived.claim_id
                End If
                row.save_changed_date = Date.Now
                adapter.Update(ds.CreditorClaim)
                If commit AndAlso transaction IsNot Nothing Then transaction.Commit()
                Return row.claim_id
            Catch
                If commit AndAlso transaction IsNot Nothing Then transaction.Rollback()
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Saves an edited claim of co-creditors: as Update, and the other current claims of its group
        ''' take the sums, dates and numbers of the claim they share.
        ''' </summary>
        Public Shared Function UpdateForCoOwners(ByVal row As CreditorClaimRow, ByVal originalRow As CreditorClaimRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal commit As Boolean = True) As Guid
            Dim id As Guid = Update(row, originalRow, createArchive, ds, transaction, False)
            Try
                If Not row.Isclaim_group_idNull() Then
                    Dim others As CreditorRegistryDS = GetByClaimGroupIdWithoutCurrent(row.claim_group_id, row.claim_id)
                    For Each other As CreditorClaimRow In others.CreditorClaim
                        CloneFieldValue(row, other)
                        If Not row.Isclaim_sumNull() Then other.claim_sum = row.claim_sum
                        If Not row.Isclaim_noNull() Then other.claim_no = row.claim_no
                        If Not row.Isnumber_lineNull() Then other.number_line = row.number_line
                        other.save_changed_date = Date.Now
                    Next
                    Adapter(transaction).Update(others.CreditorClaim)
                End If
                If commit AndAlso transaction IsNot Nothing Then transaction.Commit()
                Return id
            Catch
                If commit AndAlso transaction IsNot Nothing Then transaction.Rollback()
                Throw
            End Try
        End Function

        ''' <summary>Copies what a claim says (kind, basis, dates, inclusion, interest, comment) to another claim.</summary>
        Public Shared Sub CloneFieldValue(ByVal source As CreditorClaimRow, ByVal target As CreditorClaimRow)
            For Each name As String In {"commitment", "commitment_id", "claim", "claim_date", "reason", "about_receiving", "receipt_date", "date_in", "include",
                                        "canvote", "claim_is_note_vote", "perc_rate", "perc_period", "comment", "note", "status", "exclude_date", "exclude_reason",
                                        "is_mortgaged_property", "stated_claim_amount", "dont_take_in_mass_repayment", "casebook_doc_id"}
                target(name) = source(name)
            Next
        End Sub

        ''' <summary>Copies what a claim of a participant of the construction says of the premises and sums.</summary>
        Public Shared Sub CloneBuildingClaimFieldValue(ByVal source As CreditorClaimRow, ByVal target As CreditorClaimRow)
            CloneFieldValue(source, target)
            For Each name As String In {"building_id", "building_info", "building_premise_info", "building_sum", "building_rest", "claim_sum", "claim_no", "number_line", "_queue", "_part"}
                target(name) = source(name)
            Next
        End Sub

        ''' <summary>Marks the review of a claim as sent (with its date) or not sent.</summary>
        Public Shared Sub UpdateReviewSentByClaimId(ByVal claimId As Guid, ByVal sent As Boolean, ByVal [date] As Date, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET review_sent = @p0, date_review_sent = @p1 WHERE claim_id = @p2",
                CShort(If(sent, 2, 0)), If(sent AndAlso [date] <> Date.MinValue, CObj([date]), DBNull.Value), claimId)
        End Sub

        ''' <summary>The claims of a team member no longer belong to one.</summary>
        Public Shared Sub CleareManagerProcedureTeamIdByTeamId(ByVal teamId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET man_proc_team_id = NULL WHERE man_proc_team_id = @p0", teamId)
        End Sub

        ''' <summary>A current claim paid by a money transaction: its kind from the transaction's category.</summary>
        Public Shared Sub UpdateCurrentClaimCommitmentByTransaction(ByVal claimId As Guid, ByVal category As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET commitment = @p0, save_changed_date = @p1 WHERE claim_id = @p2", category, Date.Now, claimId)
        End Sub

        ''' <summary>A current claim a money transaction created: its date, sum, kind and pledge from the transaction.</summary>
        Public Shared Sub UpdateCurrentClaimByTransaction(ByVal claimId As Guid, ByVal paymentDate As Date, ByVal amount As Double, ByVal category As String, ByVal mortgagedProperty As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET claim_date = @p0, claim_sum = @p1, commitment = @p2, is_mortgaged_property = @p3, save_changed_date = @p4 WHERE claim_id = @p5",
                paymentDate, CDec(amount), category, mortgagedProperty, Date.Now, claimId)
        End Sub

        ''' <summary>The next/previous version links of an imported claim: the previous one points at the new one and is archived.</summary>
        Public Shared Sub UpdateClaimNextAndPrevIdForImport(ByVal prevClaimId As Guid, ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim query As New BOQuery(transaction)
            query.Run("UPDATE CreditorClaim SET next_id = @p0 WHERE claim_id = @p1", claimId, prevClaimId)
            query.Run("UPDATE CreditorClaim SET prev_id = @p0 WHERE claim_id = @p1", prevClaimId, claimId)
        End Sub

        ''' <summary>An imported claim replaced by a newer version becomes an archived one.</summary>
        Public Shared Sub UpdateClaimStatusForImport(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET is_archive = @p0 WHERE claim_id = @p1", True, claimId)
        End Sub

        ''' <summary>The claim on interest of co-creditors moves to the creditor entry of the main claim.</summary>
        Public Shared Sub SetNewRegistryIdForPercentCoOwner(ByVal queue As Byte, ByVal claimId As Guid, ByVal registryId As Guid)
            Call New BOQuery().Run("UPDATE CreditorClaim SET registry_id = @p0, save_changed_date = @p1 WHERE claim_id = @p2", registryId, Date.Now, claimId)
        End Sub

        ''' <summary>The claim on interest of co-creditors points at the new group of the main claim.</summary>
        Public Shared Sub SetNewGroupIdForPercent(ByVal queue As Byte, ByVal claimId As Guid, ByVal groupId As Guid)
            Call New BOQuery().Run("UPDATE CreditorClaim SET claim_ref_id = @p0, save_changed_date = @p1 WHERE claim_id = @p2", groupId, Date.Now, claimId)
        End Sub

        ''' <summary>
        ''' Saves the claims of an import: the creditor entries that are new, then the claims, each
        ''' numbered in its queue and part when it has no line number; with isInterest the claims on
        ''' interest keep the numbers they came with.
        ''' </summary>
        Public Shared Sub CreateImportData(ByVal ds As CreditorRegistryDS, ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, ByVal isInterest As Boolean)
            BOQuery.InTransaction(Nothing, Sub(transaction)
                                               For Each entry As CreditorRegistryRow In ds.CreditorRegistry
                                                   If entry.RowState = DataRowState.Added AndAlso entry.Ismanproc_idNull() Then entry.manproc_id = manProcRow.manproc_id
                                               Next
                                               For Each claim As CreditorClaimRow In ds.CreditorClaim
                                                   If claim.RowState <> DataRowState.Added Then Continue For
                                                   If claim.Ismanproc_idNull() Then claim.manproc_id = manProcRow.manproc_id
                                                   If Not isInterest AndAlso claim.Isnumber_lineNull() AndAlso Not claim.Is_queueNull() Then
                                                       claim.number_line = GetNextNumberLine(manProcRow.manproc_id, claim._queue, If(claim.Is_partNull(), CByte(0), claim._part), Guid.Empty, transaction)
                                                   End If
                                               Next
                                               Create(ds, String.Empty, transaction)
                                           End Sub)
        End Sub

#End Region

#Region "Moving between queues"

        ''' <summary>
        ''' The creditor entry of the claim's creditor in a queue and part: the existing one, the one
        ''' made for a claim moved before (entryId), or a new one with the next numbers.
        ''' </summary>
        Private Shared Function TargetEntry(ByVal claim As CreditorClaimRow, ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByRef entryId As Guid, ByVal transaction As IDbTransaction) As Guid
            Dim source As CreditorRegistryRow = If(claim.Isregistry_idNull(), Nothing, CreditorRegistryBO.GetRegistryRowById(claim.registry_id, transaction))
            Dim contactId As Guid = If(source Is Nothing OrElse source.Iscontact_idNull(), If(claim.Is_contact_idNull(), Guid.Empty, claim._contact_id), source.contact_id)
            Dim ds As New CreditorRegistryDS()
            CreditorRegistryBO.GetByCreditor(manProcId, queue, part, contactId, ds, False, transaction)
            Dim found As CreditorRegistryRow = ds.CreditorRegistry.FirstOrDefault(Function(r) r.Isroot_idNull() OrElse r.root_id = r.registry_id)
            If found IsNot Nothing Then Return found.registry_id
            If entryId <> Guid.Empty AndAlso contactId = Guid.Empty Then Return entryId
            Dim entry As CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(ds)
            If source IsNot Nothing Then
                For Each column As DataColumn In ds.CreditorRegistry.Columns
                    If Not column.ColumnName.StartsWith("_") AndAlso column.ColumnName <> "registry_id" Then entry(column) = source(column.ColumnName)
                Next
            End If
            entry.root_id = entry.registry_id
            entry.manproc_id = manProcId
            entry.queue = queue
            entry.part = part
            If contactId <> Guid.Empty Then entry.contact_id = contactId
            If entry.Iscreditor_noNull() Then entry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcId, contactId, transaction)
            entry.number_line = CreditorRegistryBO.GetNextNumberLine(manProcId, queue, part, Guid.Empty, transaction)
            entry.save_changed_date = Date.Now
            ds.CreditorRegistry.AddCreditorRegistryRow(entry)
            CreditorRegistryBO.CreateCreditorRegistry(ds, transaction)
            entryId = entry.registry_id
            Return entry.registry_id
        End Function

        ''' <summary>A claim not yet in the registry (a draft) moves to the creditor's entry in another queue and part.</summary>
        Public Shared Sub MoveDraftToOtherQueue(ByVal claim As CreditorClaimRow, ByVal queue As Byte, ByVal part As Byte, ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.IWin32Window, ByRef rootGuid As Guid)
            Dim registryId As Guid = TargetEntry(claim, manProcId, queue, part, rootGuid, Nothing)
            Call New BOQuery().Run("UPDATE CreditorClaim SET registry_id = @p0, number_line = @p1, save_changed_date = @p2 WHERE claim_id = @p3",
                registryId, GetNextNumberLine(manProcId, queue, part), Date.Now, claim.claim_id)
        End Sub

        Public Shared Sub MoveToFirstQueue(ByVal claim As CreditorClaimRow)
            MoveToQueue(claim, 1)
        End Sub

        Public Shared Sub MoveToSecondQueue(ByVal claim As CreditorClaimRow)
            MoveToQueue(claim, 2)
        End Sub

        Private Shared Sub MoveToQueue(ByVal claim As CreditorClaimRow, ByVal queue As Byte)
            Dim manProcId As Guid = If(claim.Ismanproc_idNull(), CreditorRegistryBO.GetRegistryRowById(claim.registry_id, Nothing).manproc_id, claim.manproc_id)
            Dim start As Long, [end] As Long, group As Guid
            MoveClaim(claim, manProcId, Guid.Empty, String.Empty, Date.Now, queue, 1, start, [end], group)
        End Sub

        ''' <summary>
        ''' Moves what is left of a claim to another part (or queue): the claim is excluded from its
        ''' part at once, and a new claim for the rest is entered in the creditor's entry there. The
        ''' claims of co-creditors moved together share the numbers (numberStart, numberEnd) and the
        ''' new group (groupId). Pledges stay only for a secured part.
        ''' </summary>
        Public Shared Function MoveClaimToOtherPart(ByVal claim As CreditorClaimRow, ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByRef numberStart As Long, ByRef numberEnd As Long, ByRef groupId As Guid) As Boolean
            Return MoveClaim(claim, manProcId, Guid.Empty, "Перенос в " & queue & " очередь", Date.Now, queue, part, numberStart, numberEnd, groupId)
        End Function

        ''' <summary>As MoveClaimToOtherPart, for a reason given by the user and on the date it gives.</summary>
        Public Shared Function MoveClaimToOtherQueueWithReason(ByVal claim As CreditorClaimRow, ByVal manProcId As Guid, ByVal userId As Guid, ByVal reason As String, ByVal includeDate As Date, ByVal queue As Byte, ByVal part As Byte, ByRef numberStart As Long, ByRef numberEnd As Long, ByRef groupId As Guid) As Boolean
            Return MoveClaim(claim, manProcId, userId, reason, includeDate, queue, part, numberStart, numberEnd, groupId)
        End Function

        Private Shared Function MoveClaim(ByVal claim As CreditorClaimRow, ByVal manProcId As Guid, ByVal userId As Guid, ByVal reason As String, ByVal [date] As Date, ByVal queue As Byte, ByVal part As Byte, ByRef numberStart As Long, ByRef numberEnd As Long, ByRef groupId As Guid) As Boolean
            Dim rootId As Guid = If(claim.Isroot_idNull(), claim.claim_id, claim.root_id)
            Dim rest As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum) - CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, Date.Now, rootId, True)
            If rest <= 0 Then Return False
            Dim moved As Boolean = False
            Dim entryId As Guid = Guid.Empty
            Dim group As Guid = groupId
            Dim start As Long = numberStart, [end] As Long = numberEnd
            BOQuery.InTransaction(Nothing, Sub(transaction)
                                               Dim ds As New CreditorRegistryDS()
                                               Dim current As CreditorClaimRow = GetById(claim.claim_id, ds, transaction)
                                               If current Is Nothing Then Return
                                               Dim registryId As Guid = TargetEntry(current, manProcId, queue, part, entryId, transaction)
                                               Dim added As CreditorClaimRow = NewCreditorClaimRow(ds)
                                               CloneFieldValue(current, added)
                                               added.registry_id = registryId
                                               added.manproc_id = manProcId
                                               added.claim_sum = rest
                                               added.include = True
                                               added.date_in = [date]
                                               added.SetstatusNull()
                                               added.Setexclude_dateNull()
                                               added.Setexclude_reasonNull()
                                               If Not String.IsNullOrEmpty(reason) Then added.reason = reason
                                               If userId <> Guid.Empty Then added.author = userId
                                               If start = 0 Then start = GetNextNumber(manProcId, Guid.Empty, queue, transaction)
                                               If [end] = 0 Then [end] = GetNextNumberLine(manProcId, queue, part, Guid.Empty, transaction)
                                               added.claim_no = CInt(start)
                                               added.number_line = CInt([end])
                                               If Not current.Isclaim_group_idNull() AndAlso current.claim_group_id <> current.claim_id Then
                                                   If group = Guid.Empty Then group = Guid.NewGuid()
                                                   added.claim_group_id = group
                                                   added.prev_group_id = current.claim_group_id
                                               End If
                                               added.prev_id = current.claim_id
                                               ds.CreditorClaim.AddCreditorClaimRow(added)
                                               current.exclude_date = [date]
                                               current.exclude_reason = If(String.IsNullOrEmpty(reason), "Перенос в другую очередь", reason)
                                               current.save_changed_date = Date.Now
                                               Adapter(transaction).Update(ds.CreditorClaim)
                                               If Not (part = 1 AndAlso (queue = 3 OrElse queue = 10)) Then Call New BOQuery(transaction).Run("DELETE FROM CreditorClaimPawn WHERE claim_id = @p0", current.claim_id)
                                               moved = True
                                           End Sub)
            numberStart = start
            numberEnd = [end]
            groupId = group
            Return moved
        End Function

        ''' <summary>
        ''' A current claim moves to another of the current queues: to the creditor's entry there
        ''' (made when missing), keeping its data.
        ''' </summary>
        Public Shared Sub MoveCurrentClaimToOtherQueue(ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal manProcId As Guid)
            If ds.CreditorClaim.Count = 0 Then Return
            Dim claim As CreditorClaimRow = ds.CreditorClaim(0)
            Dim entryId As Guid = Guid.Empty
            BOQuery.InTransaction(Nothing, Sub(transaction)
                                               Dim registryId As Guid = TargetEntry(claim, manProcId, queue, 0, entryId, transaction)
                                               Call New BOQuery(transaction).Run("UPDATE CreditorClaim SET registry_id = @p0, is_mortgaged_property = @p1, number_line = @p2, save_changed_date = @p3 WHERE claim_id = @p4",
                                                   registryId, Not claim.Isis_mortgaged_propertyNull() AndAlso claim.is_mortgaged_property, GetNextNumberLine(manProcId, queue, 0, Guid.Empty, transaction), Date.Now, claim.claim_id)
                                           End Sub)
        End Sub

        ''' <summary>
        ''' A claim of a participant of the construction moves from the register of the building to
        ''' the registry (a queue and variant of a part): a new claim for the money is entered on the
        ''' date for the reason given, and the building's claim is excluded. The numbers the new claims
        ''' of a group share come back in leadId and claimId, the new claim's id in claimGuid.
        ''' </summary>
        Public Shared Function MoveToRegistryFromBuilding(ByVal claim As CreditorClaimRow, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, ByVal reason As String, ByRef leadId As Long, ByRef claimId As Long, ByRef claimGuid As Guid) As CreditorClaimRow
            Dim manProcId As Guid = If(claim.Ismanproc_idNull(), CreditorRegistryBO.GetRegistryRowById(claim.registry_id, Nothing).manproc_id, claim.manproc_id)
            Dim group As Guid = claimGuid
            MoveClaim(claim, manProcId, Guid.Empty, reason, [date], queue, part, leadId, claimId, group)
            claimGuid = group
            Dim moved As New CreditorRegistryDS()
            Fill(moved, "CC.prev_id = @p0 ORDER BY CC.datetime_added DESC", claim.claim_id)
            Return moved.CreditorClaim.FirstOrDefault()
        End Function

        ''' <summary>
        ''' Fills a queue's repayments for the registry print: as GetCreditorClaimHistoryListByQueue,
        ''' only of the given claims, and (withComments) the comments of their last repayments.
        ''' </summary>
        Public Shared Function GetCreditorClaimHistoryByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal hasLinkToNext As Boolean, ByVal [date] As Date, ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal comments As List(Of ManagerProcedureLastComment), ByVal withComments As Boolean, ByVal transaction As IDbTransaction) As List(Of CreditorRegistryDS.CreditorClaimHistoryRow)
            Dim roots As New HashSet(Of Guid)(claims.Select(Function(c) If(c.Isroot_idNull(), c.claim_id, c.root_id)))
            Dim result As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = RegistryFacade.GetCreditorClaimHistoryListByQueue(args, queue, part, hasLinkToNext, [date], True, transaction).Where(Function(h) Not h.Isclaim_idNull() AndAlso roots.Contains(h.claim_id)).ToList()
            If withComments AndAlso comments IsNot Nothing Then
                For Each history As CreditorRegistryDS.CreditorClaimHistoryRow In RegistryFacade.GetRootHistories(result).Where(Function(h) Not h.IscommentNull() AndAlso h.comment <> String.Empty)
                    comments.RemoveAll(Function(c) c.ClaimId = history.claim_id)
                    comments.Add(New ManagerProcedureLastComment With {.ClaimId = history.claim_id, .HistoryId = history.hist_id, .Comment = history.comment})
                Next
            End If
            Return result
        End Function

#End Region

#Region "Deleting"

        ''' <summary>
        ''' Deletes the claims with their archived versions, repayments and pledges (cascade also the
        ''' claims on interest that point at them).
        ''' </summary>
        Public Shared Sub Delete(ByVal claims As IEnumerable, Optional ByVal cascade As Boolean = True)
            Dim rows As List(Of CreditorClaimRow) = claims.OfType(Of CreditorClaimRow)().ToList()
            If rows.Count = 0 Then Return
            Dim ids As List(Of Guid) = rows.Select(Function(r) r.claim_id).ToList()
            BOQuery.InTransaction(Nothing, Sub(transaction)
                                               Dim query As New BOQuery(transaction)
                                               For Each id As Guid In ids
                                                   If cascade Then
                                                       Dim refs As New CreditorRegistryDS()
                                                       FillIn(refs, transaction, "CC.claim_ref_id = @p0", id)
                                                       For Each ref As CreditorClaimRow In refs.CreditorClaim
                                                           DeleteOne(query, ref.claim_id)
                                                       Next
                                                   End If
                                                   DeleteOne(query, id)
                                               Next
                                           End Sub)
        End Sub

        Private Shared Sub DeleteOne(ByVal query As BOQuery, ByVal claimId As Guid)
            query.Run("DELETE FROM CreditorClaimHistory WHERE claim_id = @p0", claimId)
            query.Run("DELETE FROM CreditorClaimPawn WHERE claim_id = @p0", claimId)
            query.Run("DELETE FROM ItemListCreditorClaim WHERE claim_id = @p0", claimId)
            query.Run("DELETE FROM CreditorClaim WHERE claim_id <> @p0 AND root_id = @p1 AND is_archive = @p2", claimId, claimId, True)
            query.Run("DELETE FROM CreditorClaim WHERE claim_id = @p0", claimId)
        End Sub

        ''' <summary>Deletes the claims the money transactions created.</summary>
        Public Shared Sub DeleteByTransactionId(ByVal transactionIds As IEnumerable(Of Guid), Optional ByVal transaction As IDbTransaction = Nothing)
            For Each id As Guid In transactionIds
                Dim ds As CreditorRegistryDS = GetByTransactionId(id, transaction)
                BOQuery.InTransaction(transaction, Sub(tr)
                                                       Dim query As New BOQuery(tr)
                                                       For Each claim As CreditorClaimRow In ds.CreditorClaim
                                                           DeleteOne(query, claim.claim_id)
                                                       Next
                                                   End Sub)
            Next
        End Sub

        ''' <summary>
        ''' Deletes a claim a money transaction created, with the other transactions that paid it;
        ''' those are handed back in deletedTransactions.
        ''' </summary>
        Public Shared Sub DeleteByTransactionId(ByVal claimId As Guid, ByVal transactionId As Guid, ByVal deletedTransactions As List(Of AccountDS.AccountTransactionRow), Optional ByVal transaction As IDbTransaction = Nothing)
            Dim paid As New AccountDS()
            Call New BOQuery(transaction).Fill(paid.AccountTransaction, "SELECT * FROM AccountTransaction WHERE cur_claim_id = @p0 AND transaction_id <> @p1", claimId, transactionId)
            BOQuery.InTransaction(transaction, Sub(tr)
                                                   Dim query As New BOQuery(tr)
                                                   DeleteOne(query, claimId)
                                                   For Each row As AccountDS.AccountTransactionRow In paid.AccountTransaction
                                                       query.Run("DELETE FROM AccountTransaction WHERE transaction_id = @p0", row.transaction_id)
                                                   Next
                                               End Sub)
            If deletedTransactions IsNot Nothing Then deletedTransactions.AddRange(paid.AccountTransaction)
        End Sub

#End Region

    End Class

End Namespace
