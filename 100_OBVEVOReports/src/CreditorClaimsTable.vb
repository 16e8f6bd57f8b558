' Builds a five-column report table of a procedure's creditor claims, split into titled sections
' by registry queue and part, each section headed by its totals and paid shares. GetTable drives
' the flow: it loads the debtor and the claims, has the shared SetClaimsSumPaidByManprocId add
' paid amounts and percentages onto the claim rows from payment history, then writes the column
' header and calls SetSection once per queue/part pair in a fixed order. SetSection totals its
' claims, emits a header row through SetSectionHeader and one row per claim through SetClaim. The
' font and table held in fields are created at the start of GetTable, so every row-writing method
' depends on that call having run first.
Imports System.Drawing
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS.ReportLib
Imports System.ComponentModel
Imports System.Text
Imports OBVEVO.Data.BO

Public Class CreditorClaimsTable
#Region "fields"
    ''' <summary>
    ''' Procedure id given to the constructor; GetTable loads both the debtor and the claims by it.
    ''' </summary>
    Private Property _manProcId As Guid
    Private Property _textFont As Font
    Private Property _dt As HtmlTable
    ''' <summary>
    ''' Header captions; index i pairs with _columnWidth(i), and both arrays must stay at five
    ''' entries to match the table's Columns value.
    ''' </summary>
    Private ReadOnly _columnNames() As String = {"№", "Кредитор", "Назначение", "Размер, руб.", "Дата включения"}
    ''' <summary>
    ''' Column widths; their sum is also the width of the merged section header cell.
    ''' </summary>
    Private ReadOnly _columnWidth() As Single = {26.65,141.73,131.53,100.06,100.06}
#End Region
#Region "ctor"
    Public Sub New(manProcId As Guid)
        _manProcId = manProcId
    End Sub
#End Region

    Public Function GetTable() As HtmlTable
        ' Font and table are recreated on each call, so each call builds and returns a new table.
        _textFont = New Font("Times New Roman", 10)
        _dt = New HtmlTable
        _dt.Columns = 5
        Dim dsDeptor = DeptorBO.GetByManprocId(_manProcId, Nothing)
        Dim isBuilder As Boolean = False
        ' Builder status is read only from the first debtor row; with no debtor rows it stays
        ' False and the non-builder section layout is used.
        If dsDeptor.Deptor.Any Then
            isBuilder = DeptorBO.IsBuilder(dsDeptor.Deptor(0))
        End If

        Dim creditorRegistryDS As New CreditorRegistryDS
        CreditorClaimBO.GetList2(_manProcId, creditorRegistryDS, 0, 0, True, False, True, Nothing)
        ' Date.MaxValue lets history rows with any payment date count, so the totals reflect all
        ' recorded payments.
        SetClaimsSumPaidByManprocId(creditorRegistryDS, _manProcId, Date.MaxValue)

        Me.SetHeader()
        ' Sections are written in this order; SetSection adds nothing for a filter that matches no
        ' claim, so absent queues leave no header.
        If creditorRegistryDS.CreditorClaim.Any Then
            '1-ая очередь
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 1 AndAlso x._part = 1, "1-я очередь")
            '2-ая очередь
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 2 AndAlso x._part = 1, "2-я очередь")
            '3-ая очередь
            If isBuilder Then
                ' For builders queue 10 is shown as the third queue and queue 3 moves to the
                ' fourth; otherwise queue 3 is the third queue and queue 10 gets no section.
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 10 AndAlso x._part = 1, "3-я очередь, обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 10 AndAlso x._part = 2, "3-я очередь, не обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 10 AndAlso x._part = 3, "3-я очередь, мораторные проценты")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 10 AndAlso x._part = 4, "3-я очередь, штрафные санкции")
                '4-ая очередь
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 1, "4-я очередь, обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 2, "4-я очередь, не обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 3, "4-я очередь, мораторные проценты")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 4, "4-я очередь, штрафные санкции")
            Else
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 1, "3-я очередь, обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 2, "3-я очередь, не обеспеченные залогом")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 3, "3-я очередь, мораторные проценты")
                Me.SetSection(creditorRegistryDS, Function(x) x._queue = 3 AndAlso x._part = 4, "3-я очередь, штрафные санкции")
            End If
            'за реестром
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 41 AndAlso x._part = 1, "За реестром, 1-я очередь")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 42 AndAlso x._part = 1, "За реестром, 2-я очередь")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 43 AndAlso x._part = 1, "За реестром, 3-я очередь, обеспеченные залогом")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 43 AndAlso x._part = 2, "За реестром, 3-я очередь, не обеспеченные залогом")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 43 AndAlso x._part = 3, "За реестром, 3-я очередь, мораторные проценты")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 43 AndAlso x._part = 4, "За реестром, 3-я очередь, штрафные санкции")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 44 AndAlso x._part = 1, "За реестром, 4-я очередь, обеспеченные залогом")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 44 AndAlso x._part = 2, "За реестром, 4-я очередь, не обеспеченные залогом")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 44 AndAlso x._part = 3, "За реестром, 4-я очередь, мораторные проценты")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = 44 AndAlso x._part = 4, "За реестром, 4-я очередь, штрафные санкции")
            'имущественные сертификаты
            Dim manprocQueue As Integer = 50
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = manprocQueue AndAlso x._part = 1, "Перед распределением ликвидационной квоты (1-я часть)")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = manprocQueue AndAlso x._part = 2, "Перед распределением ликвидационной квоты (2-я часть)")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = manprocQueue AndAlso x._part = 3, "Перед распределением ликвидационной квоты (3-я часть)")
            Me.SetSection(creditorRegistryDS, Function(x) x._queue = manprocQueue AndAlso x._part = 4, "Перед распределением ликвидационной квоты (4-я часть)")
        Else
            ' With no claims at all the table gets one blank row under the column header.
            Me.AddEmptyRows()
        End If
        Return _dt
    End Function

    ''' <summary>
    ''' Adds paid, rest and percentage values to each claim row from the procedure's payment history
    ''' up to ToDate; being shared, it needs no instance.
    ''' </summary>
    Public Shared Sub SetClaimsSumPaidByManprocId(registryDS As CreditorRegistryDS, manprocId As Guid, ToDate As Date)
        'Могно вычислять только если есть строки в таблице CreditorClaim
        If Not registryDS.CreditorClaim.Any Then
            ' Without claims there is nothing to fill, so the history and transaction lookups are
            ' skipped.
            Return
        End If
        'заполняем историю
        Dim creditorRegistryHistoryDS As New CreditorRegistryDS
        Data.BO.CreditorClaimHistoryBO.GetList(manprocId, creditorRegistryHistoryDS, Nothing)
        Dim creditorClaimHistoryList = New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)

        'выставляем флаг подтвержденности расходной операции на истории
        Dim accTranInfoId = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(manprocId)
        For Each creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow In creditorRegistryHistoryDS.CreditorClaimHistory
            ' Only root history entries (hist_id equal to root_id) with a payment amount and a
            ' payment date on or before ToDate's date are kept; times of day are ignored.
            If creditorClaimHistoryRow.hist_id = creditorClaimHistoryRow.root_id AndAlso Not creditorClaimHistoryRow.Issum_paidNull AndAlso creditorClaimHistoryRow.date_paid.Date <= ToDate.Date Then
                ' A payment with no outcome id, or one whose outcome id is missing from the
                ' lookup, counts as confirmed; only a lookup entry can make it unconfirmed.
                If creditorClaimHistoryRow.Isoutcome_idNull Then
                    creditorClaimHistoryRow._outcome_is_confirmed = True
                ElseIf accTranInfoId.ContainsKey(creditorClaimHistoryRow.outcome_id) Then
                    creditorClaimHistoryRow._outcome_is_confirmed = accTranInfoId(creditorClaimHistoryRow.outcome_id)
                Else
                    creditorClaimHistoryRow._outcome_is_confirmed = True
                End If
                creditorClaimHistoryList.Add(creditorClaimHistoryRow)
            End If
        Next

        Const KBU_CONFIRMED_STATUS As UShort = 1

        Try
            Dim iStatus As UShort = KBU_CONFIRMED_STATUS
            For Each creditorClaimRow As CreditorRegistryDS.CreditorClaimRow In registryDS.CreditorClaim
                ' A history row applies to a claim when it belongs to the claim itself, or, for
                ' grouped claims, when it shares the claim's group and has no next_id.
                For Each historyRow In creditorClaimHistoryList.Where(Function(x) x.claim_id = creditorClaimRow.claim_id OrElse (Not creditorClaimRow.Isclaim_group_idNull AndAlso Not x.Is_claim_group_idNull AndAlso x._claim_group_id = creditorClaimRow.claim_group_id AndAlso x.Isnext_idNull))
                    ' Adds onto the value already in the row rather than assigning it.
                    creditorClaimRow._sum_paid += historyRow.sum_paid
                    If historyRow._outcome_is_confirmed Then
                        creditorClaimRow._confirmed_sum_paid += historyRow.sum_paid
                    End If
                Next

                creditorClaimRow._sum_rest = creditorClaimRow.claim_sum - creditorClaimRow._sum_paid
                creditorClaimRow._confirmed_sum_rest = creditorClaimRow.claim_sum - creditorClaimRow._confirmed_sum_paid

                Dim iClaimSum As Decimal
                ' A zero claim sum is replaced by 1 only as the divisor, avoiding division by
                ' zero; e.g. claim_sum 1000 and paid 250 give 25.00% paid and 75.00% rest.
                iClaimSum = If(creditorClaimRow.claim_sum = 0, 1, creditorClaimRow.claim_sum)
                creditorClaimRow._paid_percent = Decimal.Round(creditorClaimRow._sum_paid / iClaimSum * 100, 2)
                creditorClaimRow._rest_percent = 100 - creditorClaimRow._paid_percent
                ' Claims with status 1 and any confirmed payment get a confirmed paid percent of
                ' 100, whatever the amounts.
                If Not creditorClaimRow.IsstatusNull AndAlso creditorClaimRow.status = iStatus AndAlso creditorClaimRow._confirmed_sum_paid > 0D Then
                    creditorClaimRow._confirmed_paid_percent = 100D
                Else
                    creditorClaimRow._confirmed_paid_percent = Decimal.Round(creditorClaimRow._confirmed_sum_paid / iClaimSum * 100, 2)
                End If
                creditorClaimRow._confirmed_rest_percent = 100 - creditorClaimRow._confirmed_paid_percent
            Next
        Catch ex As Exception
            ' A failure in the calculation loop is rethrown as BOException with the original as
            ' inner exception; errors from the history and transaction lookups above are not
            ' wrapped.
            Throw New BOException("Произошла ошибка при рассчёте суммы погашения у требований по процедуре", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one section: totals over included matching claims, a header row, then every matching
    ''' claim as a row; no matching claims means no output.
    ''' </summary>
    Private Sub SetSection(dsCreditorClaimList As CreditorRegistryDS, filter As Func(Of CreditorRegistryDS.CreditorClaimRow, Boolean), sectionName As String)
        Dim filteredClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = dsCreditorClaimList.CreditorClaim.Where(filter)
        If filteredClaims.Any Then
            Dim claimSum, claimPaidSumOrig, claimPaidPercent, claimRestPercent, claimRestSumOrig As Decimal

            Dim claimGroupRow As New Dictionary(Of Guid, List(Of CreditorRegistryDS.CreditorClaimRow))
            ' Only included claims enter the totals.
            For Each creditorClaimRow In filteredClaims.Where(Function(x) x.include)
                If creditorClaimRow.Isclaim_group_idNull Then
                    ' For an ungrouped status-1 claim the confirmed paid amount stands in for its
                    ' claim sum, so it adds equally to total and paid and nothing to the rest; it
                    ' only counts when _sum_paid is set.
                    If Not creditorClaimRow.IsstatusNull AndAlso creditorClaimRow.status() = 1 Then
                        If Not creditorClaimRow.Is_sum_paidNull Then
                            claimSum += If(Not creditorClaimRow.Is_confirmed_sum_paidNull, creditorClaimRow._confirmed_sum_paid, 0)
                            claimPaidSumOrig += If(Not creditorClaimRow.Is_confirmed_sum_paidNull, creditorClaimRow._confirmed_sum_paid, 0)
                        End If
                    Else
                        ' Other ungrouped claims add their full claim_sum, and their confirmed
                        ' paid amount once _sum_paid is set.
                        claimSum += creditorClaimRow.claim_sum
                        If Not creditorClaimRow.Is_sum_paidNull Then
                            claimPaidSumOrig += If(Not creditorClaimRow.Is_confirmed_sum_paidNull, creditorClaimRow._confirmed_sum_paid, 0)
                        End If
                    End If
                Else
                    ' Grouped claims are only collected here so that each group is counted once
                    ' below.
                    If Not claimGroupRow.ContainsKey(creditorClaimRow.claim_group_id) Then
                        Dim rows As New List(Of CreditorRegistryDS.CreditorClaimRow)
                        rows.Add(creditorClaimRow)
                        claimGroupRow.Add(creditorClaimRow.claim_group_id, rows)
                    Else
                        claimGroupRow(creditorClaimRow.claim_group_id).Add(creditorClaimRow)
                    End If
                End If
            Next

            For Each claimGroupId In claimGroupRow.Keys
                ' Each group adds the claim_sum of its first row and the confirmed paid amount of
                ' its first row that has one; e.g. two rows of a 500 group add 500, not 1000.
                claimSum += claimGroupRow(claimGroupId).First.claim_sum
                Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = claimGroupRow(claimGroupId).FirstOrDefault(Function(x) Not x.Is_confirmed_sum_paidNull)
                If creditorClaimRow IsNot Nothing Then
                    claimPaidSumOrig += creditorClaimRow._confirmed_sum_paid
                End If
            Next
            claimGroupRow = Nothing
            claimRestSumOrig = claimSum - claimPaidSumOrig
            ' Percentages are 0 when the total is not positive; e.g. total 1500 and paid 250 give
            ' 16.67% paid and a rest of 1250 at 83.33% in the header format.
            claimPaidPercent = If(claimSum > 0, claimPaidSumOrig / claimSum * 100, 0)
            claimRestPercent = If(claimSum > 0, claimRestSumOrig / claimSum * 100, 0)
            SetSectionHeader(sectionName, claimSum, claimPaidSumOrig, claimPaidPercent, claimRestSumOrig, claimRestPercent)
            Dim resultClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = Nothing
            ' Rows are ordered by number_line; excluded claims and those without a line number
            ' sort as -1, so they come before the numbered ones, and OrderBy keeps the original
            ' order among equal keys.
            resultClaims = filteredClaims.OrderBy(Function(x) If(x.include AndAlso Not x.Isnumber_lineNull, x.number_line, -1L))
            Dim i = 1
            Dim prevNum As Integer = 0
            For Each claimRow In resultClaims
                ' Every filtered claim gets a row, including the excluded ones left out of the
                ' totals.
                SetClaim(claimRow)
                If claimRow.include AndAlso claimRow.claim_no <> prevNum Then
                    i += 1
                End If
                If claimRow.include Then
                    prevNum = CInt(claimRow.claim_no)
                End If
            Next
        End If
    End Sub

    Private Sub SetSectionHeader(sectionName As String, claimSum As Decimal, claimPaidSumOrig As Decimal, claimPaidPercent As Decimal, claimRestSumOrig As Decimal, claimRestPercent As Decimal)
        Dim row As New List(Of CellRow)
        row.Add(GetSectionHeaderRow(sectionName, claimSum, claimPaidSumOrig, claimPaidPercent, claimRestSumOrig, claimRestPercent))
        _dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Builds a single cell spanning the whole table: its width is the sum of the column widths and
    ''' MergeColumn is set to the table's column count.
    ''' </summary>
    Private Function GetSectionHeaderRow(sectionName As String, claimSum As Decimal, claimPaidSumOrig As Decimal, claimPaidPercent As Decimal, claimRestSumOrig As Decimal, claimRestPercent As Decimal) As CellRow
        Dim headerText As New StringBuilder()
        headerText.Append("Очередь реестра: ")
        headerText.Append(sectionName)
        headerText.AppendFormat(" - итого: {0:N2} руб., ", claimSum)
        ' Amounts use the two-decimal grouped format; percentages show up to two decimals without
        ' trailing zeros, e.g. 25 or 16.67.
        headerText.AppendFormat("погашено {0:N2} руб. ({1:##0.##}%), ", claimPaidSumOrig, claimPaidPercent)
        headerText.AppendFormat("не погашено {0:N2} руб. ({1:##0.##}%)", claimRestSumOrig, claimRestPercent)
        Dim cell = GetCell(headerText.ToString, _columnWidth.Sum, ContentAlignment.TopLeft)
        cell.MergeColumn = _dt.Columns
        Return cell
    End Function

    ''' <summary>
    ''' Adds one data row with cells in header column order; a null field becomes an empty cell so
    ''' every row still has five cells.
    ''' </summary>
    Private Sub SetClaim(claimRow As CreditorRegistryDS.CreditorClaimRow)
        Dim row As New List(Of CellRow)

        If Not claimRow.Isnumber_lineNull Then
            row.Add(GetCell(CStr(claimRow.number_line), _columnWidth(0), ContentAlignment.TopLeft))
        Else
            row.Add(GetCell("", _columnWidth(0), ContentAlignment.TopLeft))
        End If

        If Not claimRow.Is_nameNull Then
            row.Add(GetCell(claimRow._name, _columnWidth(1), ContentAlignment.TopLeft))
        Else
            row.Add(GetCell("", _columnWidth(1), ContentAlignment.TopLeft))
        End If

        If Not claimRow.IscommitmentNull Then
            row.Add(GetCell(claimRow.commitment, _columnWidth(2), ContentAlignment.TopLeft))
        Else
            row.Add(GetCell("", _columnWidth(2), ContentAlignment.TopLeft))
        End If

        If Not claimRow.Isclaim_sumNull Then
            ' Amounts are right-aligned with two decimals; dates use the day.month.year pattern.
            row.Add(GetCell(claimRow.claim_sum.ToString("N2"), _columnWidth(3), ContentAlignment.TopRight))
        Else
            row.Add(GetCell("", _columnWidth(3), ContentAlignment.TopRight))
        End If

        If Not claimRow.Isdate_inNull Then
            row.Add(GetCell(claimRow.date_in.ToString("dd.MM.yyyy"), _columnWidth(4), ContentAlignment.TopLeft))
        Else
            row.Add(GetCell("", _columnWidth(4), ContentAlignment.TopLeft))
        End If

        _dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Adds one row of blank cells, one per column, so the table is not left with only its header.
    ''' </summary>
    Private Sub AddEmptyRows()
        Dim row As New List(Of CellRow)
        For i As Integer = 0 To _columnNames.Length - 1
            row.Add(GetCell("", _columnWidth(i), ContentAlignment.TopLeft))
        Next
        _dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Data cell in the report font set by GetTable; it differs from header cells only in the third
    ''' constructor argument and the caller-chosen alignment.
    ''' </summary>
    Private Function GetCell(ByVal value As String, ByVal width As Single, ByVal hAlign As ContentAlignment) As CellRow
        Return New CellRow(value, _textFont, 0, 0, hAlign, True, False, 0, width, Office.CellRowMergeType.None)
    End Function

#Region "header"
    ''' <summary>
    ''' Column header row; each caption takes the width at the same index of _columnWidth.
    ''' </summary>
    Private Sub SetHeader()
        Dim row As New List(Of CellRow)
        For i As Integer = 0 To _columnNames.Length - 1
            row.Add(GetHeaderCell(_columnNames(i), _columnWidth(i)))
        Next
        _dt.Rows.Add(row)
    End Sub

    Private Function GetHeaderCell(ByVal value As String, ByVal width As Single) As CellRow
        Return New CellRow(value, _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, width, Office.CellRowMergeType.None)
    End Function

#End Region
End Class
