Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data.AssemblyRepresentativeDSTableAdapters

Namespace BO

    ''' <summary>The participants of the procedures' meetings (AssemblyRepresentative) and the creditors they represent.</summary>
    Public NotInheritable Class AssemblyRepresentativeBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter() As AssemblyRepresentativeTableAdapter
            Return New AssemblyRepresentativeTableAdapter()
        End Function

        ''' <summary>A new participant row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewAssemblyRepresentativeRow(ByVal ds As AssemblyRepresentativeDS) As AssemblyRepresentativeDS.AssemblyRepresentativeRow
            Dim row As AssemblyRepresentativeDS.AssemblyRepresentativeRow = ds.AssemblyRepresentative.NewAssemblyRepresentativeRow()
            row.repr_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Function Create(ByVal ds As AssemblyRepresentativeDS) As Guid
            Return SaveNew(Adapter(), ds.AssemblyRepresentative, "repr_id")
        End Function

        Public Shared Sub Update(ByVal ds As AssemblyRepresentativeDS)
            Adapter().Update(ds.AssemblyRepresentative)
        End Sub

        Public Shared Sub Delete(ByVal reprId As Guid)
            Adapter().DeleteById(reprId)
        End Sub

        Public Shared Function GetByID(ByVal reprId As Guid) As AssemblyRepresentativeDS
            Dim result As New AssemblyRepresentativeDS()
            Adapter().FillById(result.AssemblyRepresentative, reprId)
            Return result
        End Function

        Public Shared Function GetForProcedure(ByVal manProcId As Guid) As AssemblyRepresentativeDS
            Dim result As New AssemblyRepresentativeDS()
            Adapter().FillByManProcId(result.AssemblyRepresentative, manProcId)
            Return result
        End Function

        ''' <summary>The participants who represent the debtor's owner, founders or workers.</summary>
        Public Shared Function GetForProcedureByStatusPartyOwnerWorker(ByVal manProcId As Guid) As AssemblyRepresentativeDS
            Dim result As New AssemblyRepresentativeDS()
            Adapter().FillByStatuses(result.AssemblyRepresentative, manProcId, {StatusRepr.ПредставительУнитарногоПредприятия, StatusRepr.ПредставительУчредителей, StatusRepr.ПредставительРаботников})
            Return result
        End Function

        ''' <summary>A column of the procedure's first participant of a status, else the given value.</summary>
        Public Shared Function GetForProcedureByStatusRow(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal status As StatusRepr, ByVal column As String, ByVal defaultValue As Object) As Object
            Dim ds As New AssemblyRepresentativeDS()
            Adapter().FillByStatuses(ds.AssemblyRepresentative, procedure.manproc_id, {CInt(status)})
            Dim row As AssemblyRepresentativeDS.AssemblyRepresentativeRow = ds.AssemblyRepresentative.FirstOrDefault()
            Return If(row Is Nothing OrElse row.IsNull(column), defaultValue, row(column))
        End Function

        ''' <summary>The text of a status; "Иной" shows the text the user gave.</summary>
        Public Shared Function GetTextStatus(ByVal status As StatusRepr, ByVal customStatus As String) As String
            If status = StatusRepr.Иной AndAlso Not String.IsNullOrEmpty(customStatus) Then Return customStatus
            If Not [Enum].IsDefined(GetType(StatusRepr), status) Then Return If(customStatus, String.Empty)
            Return CodeAndDescriptionAttribute.GetDescription(status)
        End Function

        ''' <summary>The status a text stands for; a text of no status is "Иной".</summary>
        Public Shared Function GetStatus(ByVal text As String) As StatusRepr
            For Each status As StatusRepr In [Enum].GetValues(GetType(StatusRepr))
                If CodeAndDescriptionAttribute.GetDescription(status) = text Then Return status
            Next
            Return StatusRepr.Иной
        End Function

        ''' <summary>
        ''' The creditors of the procedure's registry a participant can represent (the creditors of a
        ''' queue, all for 0), only those with claims to vote with when asked.
        ''' </summary>
        Public Shared Function GetCreditorsForRepresentatives(ByVal withClaimSum As Boolean, ByVal manProcId As Guid, ByVal queue As Byte) As ContactDS
            Dim result As New ContactDS()
            Call New BOQuery().Fill(result.Contact, "SELECT C.* FROM Contact AS C WHERE C.contact_id IN (SELECT CR.contact_id FROM CreditorRegistry AS CR" &
                " WHERE CR.manproc_id = @p0 AND (@p1 = 0 OR CR.queue = @p1))" &
                " AND (@p2 = FALSE OR EXISTS (SELECT 1 FROM CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR2 ON CR2.registry_id = CC.registry_id" &
                " WHERE CR2.manproc_id = @p0 AND CR2.contact_id = C.contact_id AND CC.is_archive IS NOT TRUE AND CC.claim_sum > 0))" &
                " ORDER BY C.lastname", manProcId, CInt(queue), withClaimSum)
            Return result
        End Function

        ''' <summary>
        ''' The share (a fraction, 0 without votes) the creditor's voting claims have among the voting
        ''' claims of the procedure's registry (AssemblyBO.GetReprSumma over all creditors).
        ''' </summary>
        Public Shared Function GetReprPercent(ByVal totalsArgs As RegistryTotalsArgs, ByVal assemblyId As Guid, ByVal contactId As Guid) As Decimal
            Dim total As Decimal = AssemblyBO.VotingSum(totalsArgs.ManProcId, Nothing)
            If total = 0 Then Return 0D
            Return AssemblyBO.GetReprSumma(totalsArgs.ManProcId, assemblyId, contactId) / total
        End Function

    End Class

End Namespace
