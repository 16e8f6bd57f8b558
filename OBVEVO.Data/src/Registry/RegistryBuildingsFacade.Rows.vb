Imports OBVEVO.Data.BO
Imports CreditorClaimRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
Imports CreditorClaimHistoryRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow

''' <summary>
''' The building rows of the registry of the claims for premises: per building of the procedure its
''' creditors, its claims (those entered by the registry date) with the sums paid for the premises and
''' the rest, the repayments and exclusions of the claims, and the totals. In a creditor's extract every row stays, and Show marks the creditor's own.
''' </summary>
Partial Public Class RegistryBuildingsFacade

    Private _data As List(Of BuildingRegistryData)

    ''' <summary>One entry per building of the procedure, in the order of the building numbers.</summary>
    Public ReadOnly Property BuildingsRegistryData As IEnumerable(Of BuildingRegistryData)
        Get
            If _data Is Nothing Then _data = Load()
            Return _data
        End Get
    End Property

    Private Function Load() As List(Of BuildingRegistryData)
        Dim claims As New CreditorRegistryDS()
        CreditorClaimBO.GetListBuildings(ManProcId, claims, Transaction)
        Dim histories As New CreditorRegistryDS()
        CreditorClaimHistoryBO.GetList(ManProcId, histories, Transaction)
        Dim entered = claims.CreditorClaim.Where(Function(c) Not c.Isbuilding_idNull AndAlso
                                                     (c.Isdate_inNull OrElse c.date_in <= RegistryDate)).ToList()
        Return BuildingBO.GetByManProc(ManProcId).Building.OrderBy(Function(b) If(b.IsnumberNull, 0, b.number)).
            Select(Function(b) New BuildingRegistryData(b, entered.Where(Function(c) c.building_id = b.building_id).ToList(),
                                                        histories.CreditorClaimHistory, RegistryDate, CreditorId)).ToList()
    End Function

End Class

''' <summary>One building of the registry with its claims.</summary>
Public Class BuildingRegistryData

    Public ReadOnly BuildingRow As BuildingDS.BuildingRow
    Private ReadOnly _claims As List(Of CreditorClaimRow)
    Private ReadOnly _histories As List(Of CreditorClaimHistoryRow)
    Private ReadOnly _creditorId As Guid
    Private ReadOnly _creditorNumbers As Dictionary(Of Guid, Integer)

    Public Sub New(building As BuildingDS.BuildingRow, claims As List(Of CreditorClaimRow),
                   histories As IEnumerable(Of CreditorClaimHistoryRow), registryDate As Date, creditorId As Guid)
        BuildingRow = building
        _claims = claims.OrderBy(Function(c) If(c.Isnumber_lineNull, Integer.MaxValue, c.number_line)).ToList()
        Dim ids As New HashSet(Of Guid)(_claims.Select(Function(c) c.claim_id))
        _histories = histories.Where(Function(h) ids.Contains(h.claim_id) AndAlso (h.Isdate_paidNull OrElse h.date_paid <= registryDate)).
            OrderBy(Function(h) If(h.Isnumber_lineNull, Integer.MaxValue, h.number_line)).ToList()
        _creditorId = creditorId
        _creditorNumbers = New Dictionary(Of Guid, Integer)
        For Each c In _claims
            If Not _creditorNumbers.ContainsKey(c._contact_id) Then _creditorNumbers.Add(c._contact_id, _creditorNumbers.Count + 1)
        Next
    End Sub

    Public ReadOnly Property BuildingID As Guid
        Get
            Return BuildingRow.building_id
        End Get
    End Property

    Private Function Prefix() As String
        Return If(BuildingRow.IsnumberNull, "", BuildingRow.number & ".")
    End Function

    Private Function IsShown(contactId As Guid) As Boolean
        Return _creditorId = Guid.Empty OrElse contactId = _creditorId
    End Function

    Private Shared Function Money(value As Decimal) As String
        Return value.ToString("N2", Globalization.CultureInfo.GetCultureInfo("ru-RU"))
    End Function

    Private Shared Function Excluded(claim As CreditorClaimRow) As Boolean
        Return Not claim.Isexclude_dateNull OrElse (Not claim.IsincludeNull AndAlso Not claim.include)
    End Function

    ''' <summary>The creditors of the building in the order of their first claim, numbered "building.n".</summary>
    Public Function GetCreditorRows() As IEnumerable(Of BuildingCreditorRow)
        Dim result As New List(Of BuildingCreditorRow)
        For Each pair In _creditorNumbers
            Dim first = _claims.First(Function(c) c._contact_id = pair.Key)
            Dim contact As ContactDS.ContactRow = ContactBO.GetById(pair.Key, Nothing, Nothing).Contact.FirstOrDefault()
            Dim row As New BuildingCreditorRow With {
                .LineNumber = pair.Value, .NumberStr = Prefix() & pair.Value,
                .DateIn = If(first.Isdate_inNull, "", first.date_in.ToShortDateString()),
                .Name = If(first.Is_nameNull, "", first._name), .Show = IsShown(pair.Key)}
            If contact IsNot Nothing Then
                row.Requisites = String.Join(", ", {If(contact.IsinnNull OrElse contact.inn = "", "", "ИНН " & contact.inn),
                                                   If(contact.IsogrnNull OrElse contact.ogrn = "", "", "ОГРН " & contact.ogrn)}.Where(Function(p) p <> ""))
                row.RegAddress = If(contact.Isa_addressNull, "", contact.a_address)
                row.PostAddress = If(contact.Isa_address2Null, "", contact.a_address2)
            End If
            If Not first.Iscreditor_bank_requisitesNull AndAlso first.creditor_bank_requisites <> "" Then
                row.BankAccount = first.creditor_bank_requisites
            ElseIf Not first.Iscreditor_bank_schetNull Then
                row.BankAccount = "р/с " & first.creditor_bank_schet & If(first.Iscreditor_bank_nameNull, "", " в " & first.creditor_bank_name)
            End If
            result.Add(row)
        Next
        Return result
    End Function

    ''' <summary>The claims of the building, numbered "building.n", with the premises, paid and remaining sums.</summary>
    Public Function GetClaimRows() As IEnumerable(Of BuildingClaimRow)
        Dim result As New List(Of BuildingClaimRow)
        Dim n = 1
        For Each c In _claims
            result.Add(New BuildingClaimRow With {
                .LineNumber = n, .NumberStr = Prefix() & n, .CreditorNumberStr = Prefix() & _creditorNumbers(c._contact_id),
                .DateIn = If(c.Isdate_inNull, "", c.date_in.ToShortDateString()),
                .Grounds = If(c.IsclaimNull, "", c.claim),
                .BuildingInfo = String.Join(", ", {If(c.Isbuilding_infoNull, "", c.building_info),
                                                  If(c.Isbuilding_premise_infoNull, "", c.building_premise_info)}.Where(Function(p) p <> "")),
                .SumPaidStr = Money(If(c.Isbuilding_sumNull, 0D, c.building_sum)),
                .SumRestStr = Money(If(c.Isbuilding_restNull, 0D, c.building_rest)),
                .Reason = If(c.IsreasonNull, "", c.reason), .Show = IsShown(c._contact_id)})
            n += 1
        Next
        Return result
    End Function

    ''' <summary>The repayments of the claims, then one row for each excluded claim.</summary>
    Public Function GetHistoryRows() As IEnumerable(Of ClaimHistoryBuildingRow)
        Dim result As New List(Of ClaimHistoryBuildingRow)
        For Each h In _histories
            Dim c = _claims.First(Function(x) x.claim_id = h.claim_id)
            result.Add(New ClaimHistoryBuildingRow With {
                .HistoryId = h.hist_id, .LineNumber = If(h.Isnumber_lineNull, 0, h.number_line),
                .CreditorNumber = _creditorNumbers(c._contact_id), .ClaimNumber = _claims.IndexOf(c) + 1,
                .DateIn = If(h.Isdate_inNull, "", h.date_in.ToShortDateString()),
                .RetainmentDate = If(h.Isdate_paidNull, "", h.date_paid.ToShortDateString()),
                .RetainmentGrounds = If(h.IscommentNull, "", h.comment), .Show = IsShown(c._contact_id)})
        Next
        For Each c In _claims.Where(Function(x) Excluded(x))
            result.Add(New ClaimHistoryBuildingRow With {
                .LineNumber = If(c.Isnumber_lineNull, 0, c.number_line), .IsExclude = True,
                .CreditorNumber = _creditorNumbers(c._contact_id), .ClaimNumber = _claims.IndexOf(c) + 1,
                .ExcludeDate = If(c.Isexclude_dateNull, Date.MinValue, c.exclude_date),
                .ExcludeGrounds = If(c.Isexclude_reasonNull, "", c.exclude_reason), .Show = IsShown(c._contact_id)})
        Next
        Return result
    End Function

    Public Function GetSummary() As BuildingRegistrySummary
        Return New BuildingRegistrySummary With {
            .CreditorCount = _creditorNumbers.Count, .ClaimCount = _claims.Count,
            .SumPaidStr = Money(_claims.Sum(Function(c) If(c.Isbuilding_sumNull, 0D, c.building_sum))),
            .SumRestStr = Money(_claims.Sum(Function(c) If(c.Isbuilding_restNull, 0D, c.building_rest))),
            .ExcludedClaimCount = _claims.Where(Function(c) Excluded(c)).Count(),
            .PaidOffClaimCount = _claims.Where(Function(c) _histories.Any(Function(h) h.claim_id = c.claim_id AndAlso Not h.Issum_restNull AndAlso h.sum_rest <= 0D)).Count()}
    End Function

End Class

''' <summary>A creditor of a building.</summary>
Public Class BuildingCreditorRow
    Public LineNumber As Integer
    Public DateIn, NumberStr, Name, Requisites, RegAddress, PostAddress, BankAccount, ChangeGrounds As String
    Public Show As Boolean
    Public ReadOnly Property LineNumberStr As String
        Get
            Return LineNumber.ToString()
        End Get
    End Property
End Class

''' <summary>A claim for premises of a building.</summary>
Public Class BuildingClaimRow
    Public LineNumber As Integer
    Public DateIn, CreditorNumberStr, NumberStr, Grounds, BuildingInfo, SumPaidStr, SumRestStr, Reason, ChangeGrounds As String
    Public Show As Boolean
End Class

''' <summary>A repayment or an exclusion of a claim for premises.</summary>
Public Class ClaimHistoryBuildingRow
    Public HistoryId As Guid
    Public LineNumber, CreditorNumber, ClaimNumber As Integer
    Public GroupCreditorNumbers, DateIn, RetainmentDate, RetainmentGrounds, ExcludeGrounds, ChangeGrounds As String
    Public IsExclude, Show As Boolean
    Public ExcludeDate As Date
End Class

''' <summary>The totals of a building.</summary>
Public Class BuildingRegistrySummary
    Public CreditorCount, ClaimCount, ExcludedClaimCount, PaidOffClaimCount As Integer
    Public SumPaidStr, SumRestStr As String
End Class
