' Builds a six-column report table that lists a procedure's creditors and their outstanding claim
' sums, grouped into a registry section, an after-registry section and a current-obligation
' section. GetTableRegistryCreditorSubsidiary is the only public function. It copies the
' instance's procedure id and builder flag into shared properties, resets the flags, writes two
' header rows and then calls the three Fill methods in order. Each Fill method writes a title and
' queue headings, and calls AddTypesOfObjectLiabilityRows for each queue and claim part. That
' method queries registry, claim and payment history data and appends one numbered row per
' creditor with a positive balance. The last two sections are built in scratch tables and appended
' only when one of their queries produced a creditor row.
Imports System.Drawing
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.Office

''' <summary>
''' All state is Shared, so concurrent report builds share one table, row counter and set of
''' flags. Each build copies its own instance's procedure id and flag into _manProcId and _isBuilder.
''' </summary>
Public Class SubsidiaryReportTable

    ''' <summary>
    ''' These are per-instance copies of the constructor arguments. The shared helpers see them only
    ''' after the entry function copies them into _manProcId and _isBuilder.
    ''' </summary>
    Private ReadOnly manProcId As Guid
    Private ReadOnly isBuilder As Boolean
    Private Shared Property _manProcId As Guid
    Private Shared Property _isBuilder As Boolean
    ''' <summary>
    ''' Running row number shared by all three sections, so numbering is continuous: if the registry
    ''' section ends at 7, the next creditor shown in a later section is numbered 8. It advances
    ''' only when a creditor row is added, never for dash rows.
    ''' </summary>
    Private Shared Property _numberRow As Integer
    Private Shared Property _dt As CS.ReportLib.DataTable
    Private Shared Property _textFont As Font
    Private Shared Property _arrayOfColumnWidth As Single()
    ''' <summary>
    ''' AddTypesOfObjectLiabilityRows sets these when it adds a creditor row for queues 41-44 or
    ''' 11-15. They decide whether the two optional sections reach the final table, so they must be
    ''' reset before each build.
    ''' </summary>
    Private Shared Property _outOfRegistryHasRows As Boolean
    Private Shared Property _currentRegistryHasRows As Boolean

    Public Sub New(manprocId As Guid, isBuilder As Boolean)
        Me.manProcId = manprocId
        Me.isBuilder = isBuilder
    End Sub

    Public Function GetTableRegistryCreditorSubsidiary() As CS.ReportLib.DataTable
        _manProcId = manProcId
        _isBuilder = isBuilder
        _outOfRegistryHasRows = False
        _currentRegistryHasRows = False
        ' Every cell the helpers create uses this font and the width array, so both must be set
        ' before any Fill method runs.
        _textFont = New Font("Times New Roman", 10)
        _dt = New CS.ReportLib.DataTable With {.Columns = 6}

        ' Widths for the six columns, indexed 0-5 in the order of the second header row's cells.
        _arrayOfColumnWidth = New Single() {29.4, 140.6, 78, 86.8, 92, 80}

        'Заголовок таблицы
        Dim firstCellRowList As New List(Of CellRow)
        ' The first header row has four cells. The first three are marked Start and pair with the
        ' Continue cells of the next row. The fourth holds the heading over the three choice
        ' columns and uses a width of 89.8 instead of an entry from the width array.
        firstCellRowList.Add(New CellRow("№ п/п", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(0), CellRowMergeType.Start))
        firstCellRowList.Add(New CellRow("Кредитор", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(1), CellRowMergeType.Start))
        firstCellRowList.Add(New CellRow("Размер требования кредитора (руб.)", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(2), CellRowMergeType.Start))
        firstCellRowList.Add(New CellRow("Выбор способа распоряжения правом требования о привлечении к субсидиарной ответственности, сделанный кредитором", _textFont, , , ContentAlignment.MiddleCenter, True, True, , 89.8))
        _dt.Rows.Add(firstCellRowList)

        Dim secondCellRowList As New List(Of CellRow)
        ' Blank Continue cells sit under the first three header cells. Only the last three cells
        ' of this row carry text: the headings of the three choice columns.
        secondCellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.MiddleCenter, True, , 2, _arrayOfColumnWidth(0), CellRowMergeType.Continue))
        secondCellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.MiddleCenter, True, , 2, _arrayOfColumnWidth(1), CellRowMergeType.Continue))
        secondCellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.MiddleCenter, True, , 2, _arrayOfColumnWidth(2), CellRowMergeType.Continue))
        secondCellRowList.Add(New CellRow("Взыскание задолженности по требованию в рамках процедуры, применяемой в деле о банкротстве", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(3)))
        secondCellRowList.Add(New CellRow("Продажа требования по правилам п.2 ст.140 Федерального закона от 26.10.2002 N 127-ФЗ«О несостоятельности (банкротстве)»", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(4)))
        secondCellRowList.Add(New CellRow("Уступка кредитору части требования в размере требования кредитора", _textFont, , , ContentAlignment.MiddleCenter, True, , , _arrayOfColumnWidth(5)))
        _dt.Rows.Add(secondCellRowList)

        'Кредиторы включенные в реестр
        _numberRow = 1

        ' The order matters: the shared counter numbers registry creditors first, then
        ' after-registry creditors, then current-obligation creditors.
        FillCreditorRegistryNames()
        FillOutOfRegistryNames()
        FillCurrentRegistryNames()

        Return _dt

    End Function

    ''' <summary>
    ''' Writes the registry section straight into _dt, so its title, headings and dash rows always
    ''' appear. Queues 1 and 2 list only claim part 1, while queue 3 lists all four parts.
    ''' </summary>
    Private Shared Sub FillCreditorRegistryNames()
        Dim firstCellRowList As New List(Of CellRow)
        firstCellRowList.Add(New CellRow("Кредиторы, чьи требования включены в реестр требований кредиторов", _textFont, , , ContentAlignment.MiddleCenter, True, True))
        _dt.Rows.Add(firstCellRowList)


        'Кред. по обязательствам должника - 1-30
        AddCreditorsQueueHeader(_dt, "Кредиторы первой очереди:")
        AddTypesOfObjectLiabilityRows(_dt, 1, 1)
        AddCreditorsQueueHeader(_dt, "Кредиторы второй очереди:")
        AddTypesOfObjectLiabilityRows(_dt, 2, 1)
        AddCreditorsQueueHeader(_dt, "Кредиторы третьей очереди:")
        ' For builders, queue 10 is listed under the third-queue heading and queue 3 moves under a
        ' fourth-queue heading. Otherwise queue 3 follows the third-queue heading directly.
        If _isBuilder Then
            AddTypesOfObjectLiabilityRows(_dt, 10)
            AddCreditorsQueueHeader(_dt, "Кредиторы четвертой очереди:")
        End If
        AddTypesOfObjectLiabilityRows(_dt, 3)
    End Sub

    ''' <summary>
    ''' Uses the same layout as the registry section but with queues 41-44. It is built in a scratch
    ''' table so the whole block, title included, can be dropped.
    ''' </summary>
    Private Shared Sub FillOutOfRegistryNames()

        Dim outOfRegistryDt As New DataTable
        'Кредиторы, чьи требования подлежат погашению после требований, включенных в реестр требований кредиторов
        Dim firstCellRowList As New List(Of CellRow)
        firstCellRowList.Add(New CellRow("Кредиторы, чьи требования подлежат погашению после требований, " & vbNewLine & "включенных в реестр требований кредиторов", _textFont, , , ContentAlignment.MiddleCenter, True, True))
        outOfRegistryDt.Rows.Add(firstCellRowList)
        'Кред. по обязательствам должника - 1-30
        AddCreditorsQueueHeader(outOfRegistryDt, "Кредиторы первой очереди:")
        AddTypesOfObjectLiabilityRows(outOfRegistryDt, 41, 1)
        AddCreditorsQueueHeader(outOfRegistryDt, "Кредиторы второй очереди:")
        AddTypesOfObjectLiabilityRows(outOfRegistryDt, 42, 1)
        AddCreditorsQueueHeader(outOfRegistryDt, "Кредиторы третьей очереди:")
        AddTypesOfObjectLiabilityRows(outOfRegistryDt, 43)
        If _isBuilder Then
            AddCreditorsQueueHeader(outOfRegistryDt, "Кредиторы четвертой очереди:")
            AddTypesOfObjectLiabilityRows(outOfRegistryDt, 44)
        End If

        ' Dash rows do not set the flag, so a section whose subsections all came back empty is
        ' left out entirely.
        If _outOfRegistryHasRows Then
            _dt.Rows.AddRange(outOfRegistryDt.Rows)
        End If

    End Sub

    ''' <summary>
    ''' Builds the current-obligation section for queues 11-15, each queried with part 0. It is
    ''' appended under the same rule as the after-registry section.
    ''' </summary>
    Private Shared Sub FillCurrentRegistryNames()

        Dim currentRegistryDt As New DataTable
        'Кредиторы по текущим обязательствам должника
        Dim firstCellRowList As New List(Of CellRow)
        firstCellRowList.Add(New CellRow("Кредиторы по текущим обязательствам должника, ", _textFont, , , ContentAlignment.MiddleCenter, True, True))
        currentRegistryDt.Rows.Add(firstCellRowList)
        'Кред. по обязательствам должника - 11-15

        AddCreditorsQueueHeader(currentRegistryDt, "Кредиторы первой очереди:")
        AddTypesOfObjectLiabilityRows(currentRegistryDt, 11, 0)
        AddCreditorsQueueHeader(currentRegistryDt, "Кредиторы второй очереди:")
        AddTypesOfObjectLiabilityRows(currentRegistryDt, 12, 0)
        AddCreditorsQueueHeader(currentRegistryDt, "Кредиторы третьей очереди:")
        AddTypesOfObjectLiabilityRows(currentRegistryDt, 13, 0)
        AddCreditorsQueueHeader(currentRegistryDt, "Кредиторы четвертой очереди:")
        AddTypesOfObjectLiabilityRows(currentRegistryDt, 14, 0)
        AddCreditorsQueueHeader(currentRegistryDt, "Кредиторы пятой очереди:")
        AddTypesOfObjectLiabilityRows(currentRegistryDt, 15, 0)


        If _currentRegistryHasRows Then
            _dt.Rows.AddRange(currentRegistryDt.Rows)
        End If

    End Sub

    ''' <summary>
    ''' Expands one queue into four subsections, parts 1 to 4: claims secured by pledge of the
    ''' debtor's property, unsecured claims, interest accrued during the bankruptcy procedures, and
    ''' financial sanctions. Each subsection gets its own heading, and a dash row if it is empty.
    ''' </summary>
    Private Shared Sub AddTypesOfObjectLiabilityRows(ByRef dt As DataTable, ByVal queue As Byte)
        AddCreditorsQueueHeader(dt, "По обязательствам, обеспеченным залогом имущества должника:")
        AddTypesOfObjectLiabilityRows(dt, queue, 1)
        AddCreditorsQueueHeader(dt, "По обязательствам, не обеспеченным залогом имущества должника:")
        AddTypesOfObjectLiabilityRows(dt, queue, 2)
        AddCreditorsQueueHeader(dt, "По требованиям об уплате процентов, начисленных на сумму требований в ходе процедур банкротства:")
        AddTypesOfObjectLiabilityRows(dt, queue, 3)
        AddCreditorsQueueHeader(dt, "По требованиям об уплате финансовых санкций:")
        AddTypesOfObjectLiabilityRows(dt, queue, 4)
    End Sub

    ''' <summary>
    ''' Adds a one-cell, left-aligned heading row to the given table.
    ''' </summary>
    Private Shared Sub AddCreditorsQueueHeader(ByRef dt As DataTable, cellText As String)
        Dim firstCellRowList As New List(Of CellRow)
        firstCellRowList.Add(New CellRow(cellText, _textFont, , , ContentAlignment.MiddleLeft, True, True))
        dt.Rows.Add(firstCellRowList)
    End Sub

    ''' <summary>
    ''' Appends one numbered row per creditor with a positive outstanding balance for the given
    ''' queue and part, or a single dash row when no creditor qualifies.
    ''' </summary>
    Private Shared Sub AddTypesOfObjectLiabilityRows(ByRef dt As DataTable, ByVal queue As Byte, ByVal type As Byte)

        ' Counter snapshot, used at the end to tell whether this call added any creditor rows.
        Dim currentRow As Integer = _numberRow

        Dim _cdsRegistry As New CreditorRegistryDS
        CreditorRegistryBO.GetList(_manProcId, queue, type, _cdsRegistry, False, Nothing, Nothing)
        ' Keeps only root registry rows, those whose registry_id equals Root_id. If none remain,
        ' the claim and history queries are skipped.
        Dim listRegistry As List(Of CreditorRegistryDS.CreditorRegistryRow) = _cdsRegistry.CreditorRegistry.
            Where(Function(r) r.registry_id = r.Root_id).ToList

        If listRegistry.Count > 0 Then

            Dim currentPart As Integer = 0
            Dim _cdsClaims As New CreditorRegistryDS
            ' Queues 11-15 use the current-claim query. The other queues pass the part that
            ' ConvertClaimPart computes for part 0. Both queries use the present moment as the
            ' date.
            If queue >= 11 AndAlso queue <= 15 Then
                CreditorClaimBO.GetListByQueueCurClaim(_manProcId, queue, Date.Now, _cdsClaims, False, Nothing)
            Else
                CreditorClaimBO.GetListByQueue(_manProcId, queue, CreditorClaimBO.ConvertClaimPart(queue, currentPart), Date.Now, _cdsClaims, False, False, Nothing)
            End If

            Dim listClaims As List(Of CreditorRegistryDS.CreditorClaimRow) = _cdsClaims.CreditorClaim.
                Where(Function(r)
                          ' A claim counts only if it has no exclusion date, is a root row, has no
                          ' status or a status other than 1, and has no part or the requested
                          ' part.
                          Return r.IsExclude_dateNull AndAlso r.claim_id = r.Root_id AndAlso
                              (r.IsStatusNull OrElse r.Status <> 1) AndAlso (r.Is_partNull OrElse r._part = type)
                      End Function).ToList

            Dim _cdsClaimsHist As New CreditorRegistryDS
            If queue >= 11 AndAlso queue <= 15 Then
                CreditorClaimHistoryBO.GetListCurrent(_manProcId, _cdsClaimsHist, Nothing)
            Else
                CreditorClaimHistoryBO.GetList(_manProcId, _cdsClaimsHist, Nothing)
            End If

            Dim listClaimsIds As List(Of Guid) = listClaims.Select(Function(r) r.claim_id).ToList
            ' Payments are counted only for the claims kept above, and only from root history
            ' rows.
            Dim listClaimsHist As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = _cdsClaimsHist.CreditorClaimHistory.
                Where(Function(rch)
                          Return listClaimsIds.Contains(rch.claim_id) AndAlso rch.hist_id = rch.Root_id
                      End Function).ToList

            ' Rows are grouped by creditor contact, so a creditor with several registry entries
            ' gets one line with combined sums.
            For Each contactId As Guid In listRegistry.Select(Function(d) d.contact_id).Distinct().ToList
                Dim registry As List(Of CreditorRegistryDS.CreditorRegistryRow) = listRegistry.Where(Function(r) r.contact_id = contactId).ToList
                Dim registryIds As List(Of Guid) = registry.Select(Function(d) d.registry_id).ToList

                Dim claims As List(Of CreditorRegistryDS.CreditorClaimRow) = listClaims.Where(Function(r) registryIds.Contains(r.registry_id)).ToList
                Dim claimsIds As List(Of Guid) = claims.Select(Function(d) d.claim_id).ToList

                Dim repays As Decimal = listClaimsHist.Where(Function(r) claimsIds.Contains(r.claim_id)).Sum(Function(r) r.sum_paid)
                ' The balance is the claimed total minus the paid total. For example, claims of
                ' 1000 and 500 with 300 paid give 1200, printed as "1200.00" with the current
                ' culture's decimal separator. A zero or negative balance produces no row.
                Dim claimSum As Decimal = claims.Sum(Function(r) r.claim_sum) - repays

                If claimSum > 0 Then
                    ' The name comes from the contact's first registry row.
                    Dim creditorName As String = registry.Select(Function(r) r._name).FirstOrDefault

                    Dim cellRowList As New List(Of CellRow)
                    cellRowList.Add(New CellRow(_numberRow.ToString, _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(0)))
                    cellRowList.Add(New CellRow(creditorName, _textFont, , , ContentAlignment.TopLeft, True, , , _arrayOfColumnWidth(1)))
                    cellRowList.Add(New CellRow(String.Format("{0:0.00}", claimSum), _textFont, , , ContentAlignment.TopRight, True, , , _arrayOfColumnWidth(2)))
                    ' The three choice columns are left blank.
                    cellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(3)))
                    cellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(4)))
                    cellRowList.Add(New CellRow("", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(5)))

                    dt.Rows.Add(cellRowList)

                    _numberRow += 1
                    If queue >= 41 AndAlso queue <= 44 Then
                        _outOfRegistryHasRows = True
                    End If
                    If queue >= 11 AndAlso queue <= 15 Then
                        _currentRegistryHasRows = True
                    End If
                End If

            Next

        End If

        'Если в секции не добавилась ни одна строка, то добавляем пустую строку
        If _numberRow = currentRow Then
            ' The dash row does not advance the counter, so numbering continues unbroken after an
            ' empty subsection.
            Dim lastCellRowList As New List(Of CellRow)
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(0)))
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(1)))
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(2)))
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(3)))
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(4)))
            lastCellRowList.Add(New CellRow("-", _textFont, , , ContentAlignment.TopCenter, True, , , _arrayOfColumnWidth(5)))

            dt.Rows.Add(lastCellRowList)
        End If

    End Sub
End Class
