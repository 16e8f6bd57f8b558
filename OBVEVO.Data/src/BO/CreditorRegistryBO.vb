Imports System.Text
Imports OBVEVO.Data.CreditorRegistryDSTableAdapters
Imports CreditorClaimRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
Imports CreditorRegistryRow = OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow

Namespace BO

    ''' <summary>Which creditors of a queue a list shows: all, those with a claim in the registry, or only excluded ones.</summary>
    Public Enum RegistryFilter
        All = 0
        Included = 1
        Excluded = 2
    End Enum

    ''' <summary>
    ''' The creditors of the registry (CreditorRegistry rows): a creditor's entry in a queue and part
    ''' of a procedure, with its creditor number (one per creditor of the procedure, or per building
    ''' for the participants of a construction) and line number; an edit may keep the old version as
    ''' an archived entry (a new id with root_id the entry's own).
    ''' </summary>
    Public NotInheritable Class CreditorRegistryBO

        ''' <summary>The queues of the claims arising after the petition.</summary>
        Private Const CurrentQueues As String = "CR.queue >= 11 AND CR.queue <= 15"
        ''' <summary>The queues of the registry proper.</summary>
        Private Const RegistryQueues As String = "CR.queue IN (1, 2, 3, 10)"

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As CreditorRegistryTableAdapter
            Return New CreditorRegistryTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Fill(ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter(transaction).FillBy(ds.CreditorRegistry, condition, values)
            Return ds
        End Function

#Region "Reading"

        Public Shared Sub GetById(ByVal registryId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).FillById(ds.CreditorRegistry, registryId)
        End Sub

        ''' <summary>A creditor entry with its building (the register of a construction).</summary>
        Public Shared Sub GetByIdBuildings(ByVal registryId As Guid, ByVal ds As CreditorRegistryDS)
            GetById(registryId, ds)
        End Sub

        ''' <summary>The entry's row, or Nothing.</summary>
        Public Shared Function GetRegistryRowById(ByVal registryId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryRow
            Dim ds As New CreditorRegistryDS()
            GetById(registryId, ds, transaction)
            Return ds.CreditorRegistry.FirstOrDefault()
        End Function

        Public Shared Sub GetAllByManProcId(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(Nothing, connection).FillByManProcId(ds.CreditorRegistry, manProcId)
        End Sub

        ''' <summary>The entries of the registry proper (not the current claims).</summary>
        Public Shared Sub GetAllByManProcIdWithoutCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, Nothing, "CR.manproc_id = @p0 AND NOT (" & CurrentQueues & ") ORDER BY CR.queue, CR.part, CR.number_line", manProcId)
        End Sub

        ''' <summary>The entries of the registry of creditors' claims (RTK): every queue but the current claims.</summary>
        Public Shared Sub GetAllByManProcIdRTK(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS)
            GetAllByManProcIdWithoutCurrent(manProcId, ds)
        End Sub

        ''' <summary>The entries of the register of current claims (RTT): the queues 11-15.</summary>
        Public Shared Sub GetAllByManProcIdRTT(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, Nothing, "CR.manproc_id = @p0 AND " & CurrentQueues & " ORDER BY CR.queue, CR.number_line", manProcId)
        End Sub

        ''' <summary>
        ''' The entries of a creditor (contact) in a queue and part; with anyBuilding also those made
        ''' for a building, else only those without one.
        ''' </summary>
        Public Shared Sub GetByCreditor(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal contactId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal anyBuilding As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CR.manproc_id = @p0 AND CR.queue = @p1 AND COALESCE(CR.part, 0) = @p2 AND CR.contact_id = @p3" &
                If(anyBuilding, "", " AND CR.building_id IS NULL") & " ORDER BY CR.number_line", manProcId, queue, part, contactId)
        End Sub

        ''' <summary>The entries of a creditor in a queue and part for a building.</summary>
        Public Shared Sub GetByCreditorForBuildings(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal withArchive As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CR.manproc_id = @p0 AND CR.contact_id = @p1 AND CR.building_id = @p2" &
                If(withArchive, "", " AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)"), manProcId, contactId, buildingId)
        End Sub

        Public Shared Function GetRegistryByBuildingAndContactId(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal part As Byte) As CreditorRegistryDS
            Return Fill(Nothing, Nothing, "CR.manproc_id = @p0 AND CR.building_id = @p1 AND CR.contact_id = @p2 AND CR.queue = @p3 AND COALESCE(CR.part, 0) = @p4", manProcId, buildingId, contactId, queue, part)
        End Function

        ''' <summary>The entries of a creditor in a queue (and part, when one is given).</summary>
        Public Shared Function GetRegistryByContactId(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal part As Byte) As CreditorRegistryDS
            Return Fill(Nothing, Nothing, "CR.manproc_id = @p0 AND CR.contact_id = @p1 AND CR.queue = @p2" & If(part = 0, "", " AND CR.part = @p3"), manProcId, contactId, queue, part)
        End Function

        ''' <summary>All entries of a creditor in the procedure.</summary>
        Public Shared Function GetByManProcIdAndContactId(ByVal manProcId As Guid, ByVal contactId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, Nothing, "CR.manproc_id = @p0 AND CR.contact_id = @p1 ORDER BY CR.queue, CR.part", manProcId, contactId)
        End Function

        ''' <summary>
        ''' The entries of a queue and part (0: all parts) entered by the date (none: any); archived
        ''' ones only with includeArchive; a user's filter narrows the list.
        ''' </summary>
        Public Shared Sub GetList(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal ds As CreditorRegistryDS, Optional ByVal includeArchive As Boolean = False, Optional ByVal filterParams As BaseFilterParams = Nothing, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal [date] As Date = Nothing)
            Dim condition As New StringBuilder("CR.manproc_id = @p0 AND CR.queue = @p1")
            If part > 0 Then condition.Append(" AND CR.part = @p2")
            If Not includeArchive Then condition.Append(" AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)")
            If [date] <> Date.MinValue AndAlso [date] <> Date.MaxValue Then condition.Append(" AND (CR.date_in IS NULL OR CR.date_in <= @p3)")
            FillFiltered(ds, condition.ToString(), filterParams, transaction, manProcId, queue, part, CreditorClaimBO.EndOfDay(If([date] = Date.MinValue, Date.MaxValue, [date])))
        End Sub

        Private Shared Sub FillFiltered(ByVal ds As CreditorRegistryDS, ByVal condition As String, ByVal filterParams As BaseFilterParams, ByVal transaction As IDbTransaction, ByVal ParamArray values As Object())
            Dim filter As String = BaseFilterParams.Condition(filterParams, "CreditorRegistry", "CR", "Contact", "C")
            If filter = String.Empty Then
                Fill(ds, transaction, condition & " ORDER BY CR.queue, CR.part, CR.number_line", values)
            Else
                Dim text As String = "SELECT CR.*, " & RegistrySql.ContactName("C") & " AS _name FROM CreditorRegistry AS CR LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id WHERE " &
                    condition & " AND (" & filter & ") ORDER BY CR.queue, CR.part, CR.number_line"
                BaseFilterParams.Fill(ds.CreditorRegistry, text, filterParams.FilterParams, transaction, Nothing, values)
                ds.CreditorRegistry.AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' The creditors of a queue and part (0: all) for the registry list: with includeArchive the
        ''' archived entries too, narrowed by which creditors (filter) and a user's filter, with the
        ''' claims' sums when asked.
        ''' </summary>
        Public Shared Sub GetList2(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal part As Byte, ByVal includeArchive As Boolean, ByVal filter As RegistryFilter, ByVal transaction As IDbTransaction, ByVal withCurrent As Boolean, ByVal filterParams As BaseFilterParams, Optional ByVal withClaims As Boolean = False)
            Dim condition As New StringBuilder("CR.manproc_id = @p0")
            If queue > 0 Then condition.Append(" AND CR.queue = @p1")
            If part > 0 Then condition.Append(" AND CR.part = @p2")
            If Not withCurrent Then condition.Append(" AND NOT (" & CurrentQueues & ")")
            If Not includeArchive Then condition.Append(" AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)")
            Select Case filter
                Case RegistryFilter.Included
                    condition.Append(" AND EXISTS (SELECT 1 FROM CreditorClaim AS F WHERE F.registry_id = CR.registry_id AND F.include = @p3 AND F.exclude_date IS NULL)")
                Case RegistryFilter.Excluded
                    condition.Append(" AND NOT EXISTS (SELECT 1 FROM CreditorClaim AS F WHERE F.registry_id = CR.registry_id AND F.include = @p3 AND F.exclude_date IS NULL)")
            End Select
            FillFiltered(ds, condition.ToString(), filterParams, transaction, manProcId, queue, part, True)
            For Each row As CreditorRegistryRow In ds.CreditorRegistry
                row._isPercent = Not row.IspartNull() AndAlso row.part = 3 AndAlso Not row.IsqueueNull() AndAlso {3, 10, 43, 44, 50}.Contains(row.queue)
            Next
            ds.CreditorRegistry.AcceptChanges()
        End Sub

        ''' <summary>The entries of the builders' register (queue 100 and entries with a building), archived ones when asked.</summary>
        Public Shared Sub GetListBuildings(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal withCurrent As Boolean, ByVal includeArchive As Boolean, ByVal withClaims As Boolean)
            Fill(ds, transaction, "CR.manproc_id = @p0 AND (CR.queue = @p1 OR CR.building_id IS NOT NULL)" &
                If(includeArchive, "", " AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)") & " ORDER BY CR.building_id, CR.number_line", manProcId, CByte(100))
            If withClaims Then CreditorClaimBO.GetListBuildings(manProcId, ds, transaction, includeArchive)
        End Sub

        ''' <summary>The entries of one building.</summary>
        Public Shared Sub GetListBuildingsByBuildingsId(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, Nothing, "CR.manproc_id = @p0 AND CR.building_id = @p1 ORDER BY CR.number_line", manProcId, buildingId)
        End Sub

        ''' <summary>The creditors that vote at a meeting of the participants of the construction: queue 100 and the secured and unsecured parts of the queues 3 and 10.</summary>
        Public Shared Sub GetAllForBuildingAssembly(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal onlyCurrent As Boolean = False)
            Fill(ds, Nothing, "CR.manproc_id = @p0 AND (CR.queue = 100 OR ((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2)))" &
                If(onlyCurrent, " AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)", "") & " ORDER BY CR.queue, CR.part, CR.number_line", manProcId)
        End Sub

        ''' <summary>The creditors of the secured and unsecured parts of a queue (3, or 10 for a developer).</summary>
        Public Shared Sub GetAllFirstSecondParts(ByVal manProcId As Guid, ByVal queue As Byte, ByVal ds As CreditorRegistryDS, Optional ByVal onlyCurrent As Boolean = False)
            Fill(ds, Nothing, "CR.manproc_id = @p0 AND CR.queue = @p1 AND (CR.part = 1 OR CR.part = 2)" &
                If(onlyCurrent, " AND (CR.root_id IS NULL OR CR.root_id = CR.registry_id)", "") & " ORDER BY CR.part, CR.number_line", manProcId, queue)
        End Sub

        ''' <summary>
        ''' The contacts of the creditors of a queue and part with a claim in the registry at the date
        ''' (included by then, not excluded by then).
        ''' </summary>
        Public Shared Function GetIncludedByQueuePartAndDate(ByVal manProcId As Guid, ByVal [date] As Date, ByVal part As Byte, ByVal queue As Byte) As ContactDS.ContactDataTable
            Dim ds As New ContactDS()
            Dim text As String = "SELECT C.*, CT.name AS ContactTypeName FROM Contact AS C LEFT JOIN ContactType AS CT ON CT.type_id = C.type_id WHERE C.contact_id IN (" &
                "SELECT CR.contact_id FROM CreditorRegistry AS CR INNER JOIN CreditorClaim AS CC ON CC.registry_id = CR.registry_id " &
                "WHERE CR.manproc_id = @p0 AND CR.queue = @p1 AND CR.part = @p2 AND CC.include = @p3 AND CC.date_in <= @p4 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p5) " &
                "AND (CC.is_archive IS NULL OR CC.is_archive = @p6)) ORDER BY C.lastname"
            Call New BOQuery().Fill(ds.Contact, text, manProcId, queue, part, True, [date], [date], False)
            For Each row As ContactDS.ContactRow In ds.Contact
                row.ContactFullName = ContactBO.GetFullName(row)
            Next
            ds.Contact.AcceptChanges()
            Return ds.Contact
        End Function

        ''' <summary>
        ''' The contacts of the participants of the construction (the builder's registry, queue 100)
        ''' with a claim in it at the date (included by then, not excluded by then).
        ''' </summary>
        Public Shared Function GetIncludedBuildingByDate(ByVal manProcId As Guid, ByVal [date] As Date) As ContactDS.ContactDataTable
            Dim ds As New ContactDS()
            Dim text As String = "SELECT C.*, CT.name AS ContactTypeName FROM Contact AS C LEFT JOIN ContactType AS CT ON CT.type_id = C.type_id WHERE C.contact_id IN (" &
                "SELECT CR.contact_id FROM CreditorRegistry AS CR INNER JOIN CreditorClaim AS CC ON CC.registry_id = CR.registry_id " &
                "WHERE CR.manproc_id = @p0 AND CR.queue = @p1 AND CC.include = @p2 AND CC.date_in <= @p3 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p4) " &
                "AND (CC.is_archive IS NULL OR CC.is_archive = @p5)) ORDER BY C.lastname"
            Call New BOQuery().Fill(ds.Contact, text, manProcId, CByte(100), True, [date], [date], False)
            For Each row As ContactDS.ContactRow In ds.Contact
                row.ContactFullName = ContactBO.GetFullName(row)
            Next
            ds.Contact.AcceptChanges()
            Return ds.Contact
        End Function

        ''' <summary>The creditors of the registry (queues 1, 2, 3, 10) with a claim in it at the date.</summary>
        Public Shared Function GetIncludedCreditorCountByDate(ByVal manProcId As Guid, ByVal [date] As Date) As Long
            Dim text As String = "SELECT COUNT(DISTINCT CR.contact_id) FROM CreditorRegistry AS CR INNER JOIN CreditorClaim AS CC ON CC.registry_id = CR.registry_id " &
                "WHERE CR.manproc_id = @p0 AND " & RegistryQueues & " AND CC.include = @p1 AND CC.date_in <= @p2 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p3) AND (CC.is_archive IS NULL OR CC.is_archive = @p4)"
            Return Convert.ToInt64(New BOQuery().Value(text, manProcId, True, [date], [date], False))
        End Function

        ''' <summary>The creditors of a building with a claim in the register at the date.</summary>
        Public Shared Function GetCountCreditorBuilding(ByVal buildingId As Guid, ByVal [date] As Date) As Integer
            Dim text As String = "SELECT COUNT(DISTINCT CR.contact_id) FROM CreditorRegistry AS CR INNER JOIN CreditorClaim AS CC ON CC.registry_id = CR.registry_id " &
                "WHERE (CR.building_id = @p0 OR CC.building_id = @p1) AND CC.include = @p2 AND CC.date_in <= @p3 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p4) AND (CC.is_archive IS NULL OR CC.is_archive = @p5)"
            Return Convert.ToInt32(New BOQuery().Value(text, buildingId, buildingId, True, [date], [date], False))
        End Function

        ''' <summary>
        ''' The sum of the claims in the registry (queues 1, 2, 3, 10) at the date, a group of
        ''' co-creditors once: what the report of an observation or a restructuring of debts shows.
        ''' </summary>
        Public Shared Function GetClaimSummByDateForReportNandRD(ByVal manProcId As Guid, ByVal [date] As Date) As Decimal
            Return IncludedClaims(manProcId, [date]).Sum(Function(c) If(c.Isclaim_sumNull(), 0D, c.claim_sum))
        End Function

        ''' <summary>What is left at the date of the claims in the registry (the claimed sum less the repayments by then).</summary>
        Public Shared Function GetClaimSummByDateForReport(ByVal manProcId As Guid, ByVal [date] As Date) As Decimal
            Dim claims As List(Of CreditorClaimRow) = IncludedClaims(manProcId, [date])
            Return claims.Sum(Function(c) If(c.Isclaim_sumNull(), 0D, c.claim_sum) - CreditorClaimHistoryBO.GetSumPaid(c.claim_id, [date], If(c.Isroot_idNull(), c.claim_id, c.root_id), True))
        End Function

        Private Shared Function IncludedClaims(ByVal manProcId As Guid, ByVal [date] As Date) As List(Of CreditorClaimRow)
            Dim ds As New CreditorRegistryDS()
            CreditorClaimBO.GetListIncludedByManProcId(ds, [date], manProcId)
            Dim groups As New HashSet(Of Guid)
            Return RegistryFacade.GetRootClaims(ds.CreditorClaim.Where(Function(c) Not c.Is_queueNull() AndAlso {1, 2, 3, 10}.Contains(c._queue))).
                Where(Function(c) c.Isclaim_group_idNull() OrElse groups.Add(c.claim_group_id)).ToList()
        End Function

        ''' <summary>
        ''' What the registry's note says of a creditor: the entry's own note, else the grounds of its
        ''' claims in the queue, else the court's ruling (verdict) or the manager who included them.
        ''' </summary>
        Public Shared Function GetNote(ByVal row As CreditorRegistryRow, ByVal claims As CreditorRegistryDS, ByVal verdictDefId As String, ByVal managerName As String, ByVal queue As Integer, ByVal part As Integer) As String
            Dim note As New StringBuilder()
            If Not row.IsnoteNull() AndAlso row.note.Trim() <> String.Empty Then note.Append(row.note.Trim())
            If note.Length = 0 AndAlso claims IsNot Nothing Then
                Dim reasons As IEnumerable(Of String) = claims.CreditorClaim.Where(Function(c) Not c.Isregistry_idNull() AndAlso c.registry_id = row.registry_id AndAlso
                    (c.Isis_archiveNull() OrElse Not c.is_archive) AndAlso Not c.IsreasonNull() AndAlso c.reason.Trim() <> String.Empty).Select(Function(c) c.reason.Trim()).Distinct()
                note.Append(String.Join("; ", reasons))
            End If
            If note.Length = 0 Then
                If Not String.IsNullOrEmpty(verdictDefId) Then
                    note.Append("Определение арбитражного суда ").Append(verdictDefId)
                ElseIf Not String.IsNullOrEmpty(managerName) Then
                    note.Append(managerName)
                End If
            End If
            If Not row.Isis_movedNull() AndAlso row.is_moved AndAlso Not row.Ismove_noteNull() AndAlso row.move_note.Trim() <> String.Empty Then
                If note.Length > 0 Then note.Append(". ")
                note.Append(row.move_note.Trim())
            End If
            Return note.ToString()
        End Function

#End Region

#Region "Numbers"

        ''' <summary>The next line number of a queue and part (of a building when one is given).</summary>
        Public Shared Function GetNextNumberLine(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, Optional ByVal buildingId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Dim value As Object = New BOQuery(transaction).Value("SELECT MAX(CR.number_line) FROM CreditorRegistry AS CR WHERE CR.manproc_id = @p0 AND CR.queue = @p1 AND COALESCE(CR.part, 0) = @p2" &
                If(buildingId = Guid.Empty, "", " AND CR.building_id = @p3"), manProcId, queue, part, buildingId)
            Return If(value Is Nothing, 0, Convert.ToInt32(value)) + 1
        End Function

        ''' <summary>The largest creditor number of the entries the condition finds (0 for none).</summary>
        Private Shared Function MaxCreditorNumber(ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As Long
            Dim ds As New CreditorRegistryDS()
            Call New BOQuery(transaction).Fill(ds.CreditorRegistry, "SELECT CR.registry_id, CR.creditor_no FROM CreditorRegistry AS CR WHERE " & condition, values)
            Dim max As Long = 0
            For Each row As CreditorRegistryRow In ds.CreditorRegistry
                If Not row.Iscreditor_noNull() AndAlso row.creditor_no > max Then max = row.creditor_no
            Next
            Return max
        End Function

        ''' <summary>The creditor number the creditor already has in the entries the condition finds (0 for none).</summary>
        Private Shared Function OwnCreditorNumber(ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As Long
            Dim ds As New CreditorRegistryDS()
            Call New BOQuery(transaction).Fill(ds.CreditorRegistry, "SELECT CR.registry_id, CR.creditor_no FROM CreditorRegistry AS CR WHERE " & condition & " ORDER BY CR.creditor_no", values)
            For Each row As CreditorRegistryRow In ds.CreditorRegistry
                If Not row.Iscreditor_noNull() AndAlso row.creditor_no > 0 Then Return row.creditor_no
            Next
            Return 0
        End Function

        ''' <summary>
        ''' The creditor number for a new entry of the procedure: the one the creditor (a contact id)
        ''' already has in it, else the next free one. The second argument is the contact or the
        ''' transaction.
        ''' </summary>
        Public Shared Function GetNextCreditorNumber(ByVal manProcId As Guid, Optional ByVal contactOrTransaction As Object = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim contactId As Guid = Guid.Empty
            If TypeOf contactOrTransaction Is IDbTransaction Then
                transaction = DirectCast(contactOrTransaction, IDbTransaction)
            ElseIf TypeOf contactOrTransaction Is Guid Then
                contactId = DirectCast(contactOrTransaction, Guid)
            End If
            If contactId <> Guid.Empty Then
                Dim own As Long = OwnCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.contact_id = @p1 AND CR.building_id IS NULL AND NOT (" & CurrentQueues & ")", manProcId, contactId)
                If own > 0 Then Return own
            End If
            Return MaxCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.building_id IS NULL AND NOT (" & CurrentQueues & ")", manProcId) + 1
        End Function

        ''' <summary>The next creditor number within a queue.</summary>
        Public Shared Function GetNextCreditorNumberByQueue(ByVal manProcId As Guid, ByVal queue As Byte, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Return MaxCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.queue = @p1", manProcId, queue) + 1
        End Function

        ''' <summary>The creditor's number in a queue, else the next one of the queue.</summary>
        Public Shared Function GetCreditorNumberByQueue(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim own As Long = OwnCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.contact_id = @p1 AND CR.queue = @p2", manProcId, contactId, queue)
            Return If(own > 0, own, GetNextCreditorNumberByQueue(manProcId, queue, transaction))
        End Function

        ''' <summary>The creditor's number at a building, else the next one of the building.</summary>
        Public Shared Function GetNextCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim own As Long = GetCreditorNumberForBuilding(manProcId, contactId, buildingId, transaction)
            Return If(own > 0, own, GetNextAvailableCreditorNumberForBuilding(manProcId, buildingId, transaction))
        End Function

        ''' <summary>The creditor's number at a building (0 when it has none).</summary>
        Public Shared Function GetCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Return OwnCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.contact_id = @p1 AND CR.building_id = @p2", manProcId, contactId, buildingId)
        End Function

        ''' <summary>The next free creditor number at a building.</summary>
        Public Shared Function GetNextAvailableCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal buildingId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Return MaxCreditorNumber(transaction, "CR.manproc_id = @p0 AND CR.building_id = @p1", manProcId, buildingId) + 1
        End Function

        ''' <summary>The date the previous version of the entry was entered (Date.MinValue without one); with createArchive the entry itself becomes the previous one.</summary>
        Public Shared Function GetPrevDate(ByVal row As CreditorRegistryRow, ByVal createArchive As Boolean) As Date
            If createArchive AndAlso Not row.Isdate_inNull() Then Return row.date_in
            Dim versions As CreditorRegistryDS = Fill(Nothing, Nothing, "CR.root_id = @p0 AND CR.registry_id <> @p1", If(row.Isroot_idNull(), row.registry_id, row.root_id), row.registry_id)
            Dim dates As IEnumerable(Of Date) = versions.CreditorRegistry.Where(Function(r) Not r.Isdate_inNull()).Select(Function(r) r.date_in)
            Return If(dates.Any(), dates.Max(), Date.MinValue)
        End Function

        ''' <summary>The date the next version of the entry was entered (Date.MaxValue without one).</summary>
        Public Shared Function GetNextDate(ByVal row As CreditorRegistryRow) As Date
            Dim versions As CreditorRegistryDS = Fill(Nothing, Nothing, "CR.root_id = @p0 AND CR.registry_id <> @p1", row.registry_id, row.registry_id)
            Dim dates As IEnumerable(Of Date) = versions.CreditorRegistry.Where(Function(r) Not r.Isdate_inNull() AndAlso (row.Isdate_inNull() OrElse r.date_in > row.date_in)).Select(Function(r) r.date_in)
            Return If(dates.Any(), dates.Min(), Date.MaxValue)
        End Function

#End Region

#Region "Creating, saving, deleting"

        ''' <summary>A new entry of the data set (not yet added): a new id that is its own root.</summary>
        Public Shared Function NewCreditorRegistryRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryRow
            Dim row As CreditorRegistryRow = ds.CreditorRegistry.NewCreditorRegistryRow()
            row.registry_id = Guid.NewGuid()
            row.root_id = row.registry_id
            row.is_moved = False
            Return row
        End Function

        ''' <summary>Saves the new entries of the data set.</summary>
        Public Shared Sub CreateCreditorRegistry(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            For Each row As CreditorRegistryRow In ds.CreditorRegistry
                If row.RowState = DataRowState.Added AndAlso row.Issave_changed_dateNull() Then row.save_changed_date = Date.Now
            Next
            Adapter(transaction).Update(ds.CreditorRegistry)
        End Sub

        ''' <summary>Writes every change of the entries of the data set.</summary>
        Public Shared Sub UpdateAll(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.CreditorRegistry)
        End Sub

        ''' <summary>
        ''' Saves an edited entry; with createArchive the version before the edit stays as an archived
        ''' entry (a new id whose root is the entry).
        ''' </summary>
        Public Shared Sub Update(ByVal row As CreditorRegistryRow, ByVal originalRow As CreditorRegistryRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            BOQuery.InTransaction(transaction, Sub(tr)
                                                   If createArchive Then
                                                       Dim archive As New CreditorRegistryDS()
                                                       Dim archived As CreditorRegistryRow = archive.CreditorRegistry.NewCreditorRegistryRow()
                                                       Dim version As DataRowVersion = If(originalRow.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
                                                       For Each column As DataColumn In archive.CreditorRegistry.Columns
                                                           If originalRow.Table.Columns.Contains(column.ColumnName) Then archived(column) = originalRow(column.ColumnName, version)
                                                       Next
                                                       archived.registry_id = Guid.NewGuid()
                                                       archived.root_id = row.registry_id
                                                       archive.CreditorRegistry.AddCreditorRegistryRow(archived)
                                                       Adapter(tr).Update(archive.CreditorRegistry)
                                                   End If
                                                   row.save_changed_date = Date.Now
                                                   Adapter(tr).Update(ds.CreditorRegistry)
                                               End Sub)
        End Sub

        ''' <summary>Marks the entry as moved from another queue, or no longer.</summary>
        Public Shared Sub SetCreditorStatusMoved(ByVal registryId As Guid, ByVal moved As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorRegistry SET is_moved = @p0 WHERE registry_id = @p1", moved, registryId)
        End Sub

        ''' <summary>Deletes the entries left without claims.</summary>
        Public Shared Sub DeleteWithNoClaimCommand(Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("DELETE FROM CreditorRegistry WHERE NOT EXISTS (SELECT 1 FROM CreditorClaim AS CC WHERE CC.registry_id = CreditorRegistry.registry_id)")
        End Sub

        ''' <summary>
        ''' Deletes creditor entries with their archived versions and their claims (with the claims'
        ''' repayments and pledges); for the entry of interest claims (isPercent) the claims on
        ''' interest go too. The claimed sum and what was left of it come back in deletedSum and
        ''' deletedRest. False when there was nothing to delete.
        ''' </summary>
        Public Shared Function Delete(ByVal rows As List(Of CreditorRegistryRow), ByVal isPercent As Boolean, ByVal transaction As IDbTransaction, ByVal cascade As Boolean, ByRef deletedSum As Decimal, ByRef deletedRest As Decimal) As Boolean
            If rows Is Nothing OrElse rows.Count = 0 Then Return False
            Dim sum As Decimal = 0, rest As Decimal = 0
            Dim claims As New List(Of CreditorClaimRow)
            For Each row As CreditorRegistryRow In rows
                Dim ds As New CreditorRegistryDS()
                CreditorClaimBO.GetListByRegistryID(row.registry_id, True, ds, True)
                For Each claim As CreditorClaimRow In ds.CreditorClaim
                    If claim.Isis_archiveNull() OrElse Not claim.is_archive Then
                        sum += If(claim.Isbuilding_sumNull(), If(claim.Isclaim_sumNull(), 0D, claim.claim_sum), claim.building_sum)
                        rest += If(claim.Isbuilding_restNull(), If(claim.Is_sum_restNull(), 0D, claim._sum_rest), claim.building_rest)
                    End If
                    claims.Add(claim)
                Next
            Next
            CreditorClaimBO.Delete(claims, isPercent OrElse cascade)
            BOQuery.InTransaction(transaction, Sub(tr)
                                                   Dim query As New BOQuery(tr)
                                                   For Each row As CreditorRegistryRow In rows
                                                       query.Run("DELETE FROM CreditorRegistry WHERE root_id = @p0 OR registry_id = @p1", row.registry_id, row.registry_id)
                                                   Next
                                               End Sub)
            deletedSum = sum
            deletedRest = rest
            Return True
        End Function

#End Region

    End Class

End Namespace
