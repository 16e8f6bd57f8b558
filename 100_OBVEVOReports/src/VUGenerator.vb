' Fills the named parameters of the external-management plan report (Settings.VUPLAN) with text
' and HTML tables. PreparePreconstructedParameterEx matches each parameter's upper-cased data name
' to a producer: the base class evaluators, the list builders, FinAnalyzer change values, or the
' month-column tables from GetTable. Names it does not handle are passed to the base class. Every
' producer reads row 0 of the shared caches (FACache, ManagerProcedureCache, ItemListCache), so
' those must be loaded before generation starts. Month tables take their columns from
' GetDatesColumns and are drawn as two stacked tables, each holding half of the columns.
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common

Public Class VUGenerator
    Inherits FABaseGenerator
    ''' <summary>
    ''' Chooses which slice of the date columns one GetTable call renders: FULL is every column,
    ''' FIRST_PART is the first Count \ 2 columns, and REST_PART is the rest.
    ''' </summary>
    Private Enum RowParts
        FULL
        FIRST_PART
        REST_PART
    End Enum
    ''' <summary>
    ''' List builders share these table fragments; GetTable writes its own opening tag because it
    ''' also sets a width.
    ''' </summary>
    Private tableOpen As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
    Private tableClose As String = "</table>"
    Private emptyCell As String = "<td></td>"

    ''' <summary>
    ''' The base constructor takes ADeptorID before AProcedureID, which is not the order this
    ''' constructor's parameters are in.
    ''' </summary>
    Public Sub New(ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AFinanalizID As Guid)
        MyBase.New(Settings.VUPLAN, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
    End Sub

    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        ' Upper-casing makes the match case-insensitive against the upper-case Case labels.
        Dim key As String = row.dataname.ToUpper
        Dim o As String = String.Empty
        Select Case key
            Case "FINANALIZ.UNIT", "FINANALIZ.GENONDATE", "FINANALIZ.PERIOD.BEGIN", "FINANALIZ.PERIOD.END",
                "FINANALIZ.REQUIREDACTIVES", "FINANALIZ.NDS", "FINANALIZ.DEBITORDEBTS", "FINANALIZ.PROPERTYTOSELL",
                "FINANALIZ.COST", "FINANALIZ.VARIABLE_COST", "FINANALIZ.CONSTANT_COST", "FINANALIZ.RECEIPTS"
                ' These groups pass the key itself to the base-class evaluator, which picks the
                ' figure from it.
                o = EvalBaseParams(key)
            Case "FINANALIZ.TF1", "FINANALIZ.TF2", "FINANALIZ.TF3", "FINANALIZ.TF4",
                "FINANALIZ.TF5", "FINANALIZ.TF6", "FINANALIZ.TF7", "FINANALIZ.TF8", "FINANALIZ.TF9",
                "FINANALIZ.TF10", "FINANALIZ.TF11", "FINANALIZ.TF12", "FINANALIZ.TF13",
                "FINANALIZ.TF14", "FINANALIZ.TF15", "FINANALIZ.TF16"
                o = EvalBaseCoef(key)
            Case "FINANALIZ.TF17", "FINANALIZ.TF18", "FINANALIZ.TF19", "FINANALIZ.TF20"
                o = EvalSolvencyCoef(key)
            Case "FINANALIZ.TF21", "FINANALIZ.TF22", "FINANALIZ.TF23", "FINANALIZ.TF24"
                o = EvalStabilityCoef(key)
            Case "FINANALIZ.TF25", "FINANALIZ.TF26"
                o = EvalActivityCoef(key)
            Case "FINANALIZ.TF27", "FINANALIZ.TF28", "FINANALIZ.TF29", "FINANALIZ.TF33"
                o = EvalAssets(key)
            Case "FINANALIZ.TF34", "FINANALIZ.TF35", "FINANALIZ.TF36", "FINANALIZ.TF36_1", "FINANALIZ.TF37",
                "FINANALIZ.TF37_1"
                o = EvalLiabilities(key)
            Case "VUPLAN.DEBITORS"
                o = GetDebitorsList()
            Case "VUPLAN.CREDITORS"
                o = EvalCreditors()
            Case "VUPLAN.ASSETS.GROUPS"
                o = GetItemsList()
            Case "VUPLAN.ASSETS.ALL"
                o = GetItemsBase()

            Case "VUPLAN.REFINANCING.RATE"
                ' The rate is treated as a fraction (EvalPenalties multiplies by it directly), so
                ' 0.0825 is shown as "8.25%".
                o = Math.Round(100.0# * FACache.Finanaliz(0).refinancing_rate, 2).ToString & "%"

            Case "VUPLAN.PENALTIES"
                o = EvalPenalties()
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.DESC"
                ' The DESC parameter gives the direction of change and the VALUE parameters give
                ' its size. Both use the same GetAbsWidth sign, so Math.Abs below drops only the
                ' sign.
                o = ChangeDesc("PermanentAssets")
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.VALUE"
                o = Math.Abs(FinAnalyzer.GetAbsWidth("PermanentAssets")).ToString
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.VALUE_PERCENT"
                o = Math.Abs(FinAnalyzer.GetRelWidth("PermanentAssets")).ToString
            Case "VUPLAN.FUNDS.CHANGE.DESC"
                o = ChangeDesc("Funds")
            Case "VUPLAN.FUNDS.CHANGE.VALUE"
                o = Math.Abs(FinAnalyzer.GetAbsWidth("Funds")).ToString
            Case "VUPLAN.FUNDS.CHANGE.VALUE_PERCENT"
                o = Math.Abs(FinAnalyzer.GetRelWidth("Funds")).ToString
            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.DESC"
                o = ChangeDesc("ShortTermInvestments")
            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.VALUE"
                o = Math.Abs(FinAnalyzer.GetAbsWidth("ShortTermInvestments")).ToString
            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.VALUE_PERCENT"
                o = Math.Abs(FinAnalyzer.GetRelWidth("ShortTermInvestments")).ToString
            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.DESC"
                o = ChangeDesc("ReceivableAccounts")
            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.VALUE"
                o = Math.Abs(FinAnalyzer.GetAbsWidth("ReceivableAccounts")).ToString
            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.VALUE_PERCENT"
                o = Math.Abs(FinAnalyzer.GetRelWidth("ReceivableAccounts")).ToString
            Case "VUPLAN.RESOURCES.CHANGE.DESC"
                o = ChangeDesc("Resources")
            Case "VUPLAN.RESOURCES.CHANGE.VALUE"
                o = Math.Abs(FinAnalyzer.GetAbsWidth("Resources")).ToString
            Case "VUPLAN.RESOURCES.CHANGE.VALUE_PERCENT"
                o = Math.Abs(FinAnalyzer.GetRelWidth("Resources")).ToString
            Case "VUPLAN.SALES.VOLUME.ACTUAL", "VUPLAN.SALES.VOLUME.PLAN"
                ' Data is Nothing, so these are blank templates: row labels with empty cells under
                ' a total column, 13 month columns and quarter columns. ACTUAL and PLAN give the
                ' same table.
                o = GetTable(New String() {"Наименование статей бюджета", "Объем ТП, работ и услуг без НДС, руб. округл"}, True, True, Nothing)
            Case "VUPLAN.PRODUCTION.PLAN"
                o = GetTable(New String() {"Наименование статей бюджета", "Объем ТП, работ и услуг с НДС, руб.округл", "Объем ТП, работ и услуг без НДС, руб. округл"}, True, True, Nothing)
            Case "VUPLAN.RESOURCES.PLAN"
                o = GetTable(New String() {"Наименование статей бюджета", "Материальные затраты, всего руб.",
                    "Материалы строительные, руб.", "Запчасти, руб.", "Топливо (ГСМ), руб. коректир",
                    "Электроэнергия, руб.", "Вода", "Отопление", "Амортизация основных фондов, руб.", "Услуги банка",
                    "Услуги связи", "Содержание дорог", "Прочая продукция", "Прочие услуги", "Итого прочее",
                    "Транспортный налог, руб.", "Экология", "Спецодежда и спецпитание, руб.", "ЕСН с ФСС НСиПЗ", "Внешний управляющий оплата, руб.", "ФОТ", "ИТОГО:", "<b>ИТОГО округл</b>"}, True, True, Nothing)
            Case "VUPLAN.PERSONNEL.PLAN"
                ' Total column but no quarter columns, so the columns are 1 + 13 = 14, split 7 and
                ' 7.
                o = GetTable(New String() {"Наименование", "Основные рабочие, чел.", "Руководители, специалисты и служащ., чел."}, True, False, Nothing)
            Case Else
                ' Exit Sub skips the AddPropsRow and RaiseStepEvent below, so an unhandled name
                ' gets only what the base class adds.
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Exit Sub
        End Select
        ' Stores the computed text o as the value and copies the other fields from the parameter
        ' row.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, o, row.param_id, True, row.visible)
        RaiseStepEvent()
    End Sub

    ''' <summary>
    ''' Builder debtors get the queue-10 block first, followed by a double line break; the queue-3
    ''' block is added for every debtor.
    ''' </summary>
    Public Function EvalPenalties(Optional addnewline As Boolean = False) As String
        Dim sbuilder As Boolean = DeptorBO.IsBuilder(DeptorID, Nothing)
        Dim result As String = String.Empty
        If sbuilder Then result &= EvalPenalties(10, addnewline) & "<br/><br/>"
        If addnewline Then result &= Environment.NewLine
        result &= EvalPenalties(3, addnewline)
        Return result
    End Function

    'Оценка суммы процентов, которую необходимо будет выплатить управляющей компанией. Указать предполагаемую общую сумму процентов по очередям в целом за период внешнего управления.
    Public Function EvalPenalties(ByVal QueueNo As Long, Optional addnewline As Boolean = False) As String
        ' Builds one row per queue claim with 13 monthly interest columns, then adds a sentence
        ' giving the grand total.
        Dim g_row As CreditorRegistryDS.CreditorClaimRow
        Dim procedureStart As Date = ManagerProcedureCache.ManagerProcedure(0).procedure_start
        Dim rate As Double = FACache.Finanaliz(0).refinancing_rate
        Dim creditorData As New CreditorRegistryDS
        ' Fills creditorData with the claims for this procedure and queue, with the date set to
        ' the day before Date.MaxValue.
        CreditorClaimBO.GetListByDate(ManProcID, QueueNo, Date.MaxValue.AddDays(-1), 4, 0, creditorData)
        ' header(0) is the first column title and header(1..Count) label the claim rows. data has
        ' one row per claim and 13 columns, which matches the 13 month columns GetTable produces
        ' when the total and quarter flags are off.
        Dim header(creditorData.CreditorClaim.Count) As String
        Dim data(creditorData.CreditorClaim.Count - 1, 12) As String
        'Проверим банкрот-строитель
        Dim b_isBuilder As Boolean = DeptorBO.IsBuilder(DeptorID, Nothing)

        'заголовки
        'первым заголовком задается суммарное название очереди
        header(0) = String.Format("Суммы требований по {0} очереди", IIf(b_isBuilder AndAlso QueueNo <> 10, 4, 3))
        Dim colNum As Integer = 1
        Dim totalSum As Double

        'Здесь считаем проценты по каждому требованию.
        If creditorData.CreditorClaim.Count > 0 Then
            'проходим по всем требованиям. Добавляем их названия и подсчитываем суммы процентов
            For Each g_row In CreditorClaimBO.SortClaims(creditorData.CreditorClaim.ToArray())
                Dim sum As Double = Convert.ToDouble(g_row.claim_sum)
                header(colNum) = sum.ToString
                For r_ind As Integer = 0 To 12
                    Dim dayCount As Integer = 30
                    ' The first month counts only the days left after the start day, capped at 30.
                    ' A start on the 12th gives 18 days; a start on the 30th or 31st gives 0.
                    If r_ind = 0 Then dayCount = 30 - Math.Min(procedureStart.Day, 30)
                    ' Interest uses a 360-day year: 100000 at rate 0.08 for 30 days gives 666.67,
                    ' and for 18 days gives 400.00.
                    Dim currPercentSum As Double = Math.Round(sum * rate * dayCount / 360, 2)
                    ' The grand total covers all claims and all 13 months.
                    totalSum += currPercentSum
                    ' With the ".00" format a zero value prints as ".00", with no leading digit,
                    ' and the decimal separator follows the current culture.
                    data(colNum - 1, r_ind) = currPercentSum.ToString(".00")
                Next
                colNum += 1
            Next
        End If
        Dim queueTitle As String = String.Empty
        If b_isBuilder Then
            ' For a builder, queue 3 is labelled 4 and any other queue is labelled 3. This matches
            ' the header number for queues 3 and 10.
            queueTitle = String.Format("по {0} очереди ", IIf(QueueNo = 3, 4, 3))
        End If
        ' When there are no claims, the table has only its title column and the total reads ".00".
        Return GetTable(header, False, False, data, addnewline) + IIf(addnewline, Environment.NewLine, "") +
            "Итого за период внешнего управления предполагаемая общая сумма процентов " & queueTitle & "составит " & totalSum.ToString(".00") & " рублей"
    End Function

    'Формирование списка текущих дебиторов предприятия, находящегося в процедуре наблюдения.
    Private Function GetDebitorsList() As String
        ' Lists the debtor's debitors from DeptorDebtsBO.GetDeptors, numbering them from 1 and
        ' adding up their sums.
        Dim s As New StringBuilder
        'Заголовок - I
        s.Append(tableOpen)
        s.Append("<tr bgcolor=#E8E8E8>")
        s.Append("<td width=10% align=center> № п/п </td>")
        s.Append("<td width=30% align=left> Наименование дебитора </td>")
        s.Append("<td width=15% align=center> Сумма задолженности, руб. </td>")
        s.Append("<td width=15% align=center> Дата возникновения задолженности </td>")
        s.Append("<td width=30% align=center> Основание </td>")
        s.Append("<td width=20% align=center> Примечание </td>")
        s.Append("</tr>")

        Dim TotalSumm As Double = 0
        Dim debitorCount As Integer = 0

        'Основная часть строки
        For Each deptorsdebtrow As DeptorsDebtDS.DeptorsDebtRow In DeptorDebtsBO.GetDeptors(ManProcID, False).DeptorsDebt
            ' The count both numbers the row and is shown as the first cell.
            debitorCount += 1
            TotalSumm += deptorsdebtrow.Summ
            s.Append("<tr>")
            s.Append("<td>" & debitorCount & "</td>")
            s.Append("<td>" & deptorsdebtrow.DebitorName & "</td>")
            s.Append("<td>" & deptorsdebtrow.Summ & "</td>")
            If Not deptorsdebtrow.IsDebtDateNull Then
                s.Append("<td>" & deptorsdebtrow.DebtDate & "</td>")
            Else
                s.Append(emptyCell)
            End If
            ' The basis column is always left empty.
            s.Append(emptyCell)
            If Not deptorsdebtrow.IscommentNull Then
                s.Append("<td>" & deptorsdebtrow.comment & "</td>")
            Else
                s.Append(emptyCell)
            End If
            s.Append("</tr>")
        Next

        'Итоговая строка
        If TotalSumm = 0 Then
            s.Append("<tr>")
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append("</tr>")
        End If
        s.Append("<tr>")
        s.Append(emptyCell)
        s.Append("<td><b> ИТОГО: </b></td>")
        ' Double concatenation uses the default format of the current culture.
        s.Append("<td><b>" & TotalSumm & "</b></td>")
        s.Append(emptyCell)
        s.Append(emptyCell)
        s.Append(emptyCell)
        s.Append("</tr>")
        s.Append(tableClose)
        Return s.ToString
    End Function

    'Формирование списка текущих кредиторов предприятия, находящегося в процедуре наблюдения.
    Private Function EvalCreditors() As String
        ' Returns a fixed skeleton with a header, two blank rows and a total row that has an empty
        ' amount. No data is read.
        Dim s As New StringBuilder
        'Заголовок
        s.Append(tableOpen)
        s.Append("<tr bgcolor=#E8E8E8>")
        s.Append("<td width=70% align=left> Наименование кредитора </td>")
        s.Append("<td width=30% align=center> Сумма задолженности (руб.) </td>")
        s.Append("</tr>")
        'Основная часть строки
        s.Append("<tr>")
        s.Append(emptyCell)
        s.Append(emptyCell)
        s.Append("</tr>")
        s.Append("<tr>")
        s.Append(emptyCell)
        s.Append(emptyCell)
        s.Append("</tr>")
        'Итоговая строка
        s.Append("<tr>")
        s.Append("<td><b> ИТОГО: </b></td>")
        s.Append(emptyCell)
        s.Append("</tr>")
        s.Append(tableClose)
        Return s.ToString
    End Function

    'Анализ имущественного состояния предприятия. Описание имеющихся объектов предприятия, находящихся в производственной сфере и не имеющих продажной цены на рынке.
    Private Function GetItemsBase() As String
        ' sumarray(0) holds the balance-value total and sumarray(1) the price_permanent total.
        Dim sumarray() As Double = {0, 0}

        Dim s As New StringBuilder
        'Заголовок - I
        s.Append(tableOpen)
        s.Append("<tr bgcolor=#E8E8E8>")
        s.Append("<td width=10% align=center> № п/п </td>")
        s.Append("<td width=40% align=left> Название </td>")
        s.Append("<td width=10% align=center> Кол-во </td>")
        s.Append("<td width=20% align=center> Балансовая стоимость, руб. </td>")
        s.Append("<td width=20% align=center> Остаточная стоимость, руб. </td>")
        s.Append("</tr>")

        Dim LastGroup As String = String.Empty
        Dim i As Integer = 0
        For Each itemlistrow As ItemListDS.ItemListRow In ItemListCache.ItemList
            ' ShowInPlotGroup looks up the item's group once for every item row.
            If ShowInPlotGroup(itemlistrow.group_id) Then
                ' A group heading is written whenever g_name differs from the previous shown row,
                ' so the grouping depends on the cache order. A heading appears even when none of
                ' the group's items are at balance.
                If LastGroup <> itemlistrow.g_name Then
                    LastGroup = itemlistrow.g_name
                    s.Append("<tr bgcolor=#E8E8E8><td align=center colspan=5><b>" & itemlistrow.g_name & "</b></td></tr>")
                End If
                ' Only items with at_balance set and true are numbered, listed and added to the
                ' totals.
                If Not itemlistrow.Isat_balanceNull AndAlso itemlistrow.at_balance Then
                    i += 1
                    s.Append("<tr>")
                    s.Append("<td align=center>" & i & "</td>")
                    s.Append("<td align=left>  " & itemlistrow.name & "</td>")
                    If itemlistrow.IsquantityNull Then
                        s.Append("<td align=center></td>")
                    Else
                        s.Append("<td align=center>" & itemlistrow.quantity & "</td>")
                    End If
                    s.Append("<td align=center>" & itemlistrow.price_balance & "</td>")
                    s.Append("<td align=center>" & itemlistrow.price_permanent & "</td>")
                    sumarray(0) += itemlistrow.price_balance
                    sumarray(1) += itemlistrow.price_permanent
                    s.Append("</tr>")
                End If
            End If
        Next
        'Итоговая строка
        If sumarray(0) + sumarray(1) = 0 Then
            s.Append("<tr>")
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append("</tr>")
        End If
        s.Append("<tr>")
        s.Append("<td align=center colspan=3><b> ИТОГО: </b></td>")
        s.Append("<td align=center><b>" & sumarray(0) & "</b></td>")
        s.Append("<td align=center><b>" & sumarray(1) & "</b></td>")
        s.Append("</tr>")
        s.Append(tableClose)
        s.Append("<p><i><b>Внимание!</b> Если в таблицу попали объекты производственной сферы, удалите их. </i></p>")
        Return s.ToString
    End Function

    Private Function ShowInPlotGroup(idGroup As Guid) As Boolean
        ' Row 0 of the lookup result is used, so the group id must exist.
        Dim igRow As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(idGroup).ItemGroup(0)
        ' True for any custom group or any of the listed PropertyPlace system groups; all other
        ' groups are left out.
        If igRow.iscustom OrElse idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_Land) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_Building) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_Constructions) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_TransmissionDevices) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_MachineCarFleet) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_MachineEquipment) OrElse
            idGroup = DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyPlace_Unfinished) Then Return True
        Return False
    End Function

    Private Sub AddValueToHash(ByVal ht As Hashtable, ByVal key As String, ByVal val As Double)
        ' For a missing key ht(key) is Nothing, which CType turns into 0, so the first add creates
        ' the entry with val.
        ht(key) = CType(ht(key), Double) + val
    End Sub

    'Анализ имущественного состояния предприятия. Перечень имеющегося в наличии имущества с указанием остаточной стоимости.
    Private Function GetItemsList() As String
        ' Indexes: 0 balance total, 1 wear total (balance minus price_permanent), 2 residual
        ' (price_permanent) total, 3 sum of residual shares, 4 sum of balance shares.
        Dim SumArray(4) As Double

        Dim s As New StringBuilder
        'Заголовок
        s.Append(tableOpen)
        s.Append("<tr bgcolor=#E8E8E8>")
        s.Append("<td width=30% valign=top> Наименование </td>")
        s.Append("<td width=14% valign=top> Балансовая стоимость имущества, руб. </td>")
        s.Append("<td width=14% valign=top> Износ, руб. </td>")
        s.Append("<td width=14% valign=top> Общая остаточная стоимость </td>")
        s.Append("<td width=14% valign=top> Доля в общей остаточной стоимости имущества, % </td>")
        s.Append("<td width=14% valign=top> Доля в общей балансовой стоимости, % </td>")
        s.Append("</tr>")
        'Основная часть
        Dim lastgroup As String = String.Empty
        'заполняем таблицы с названием групп
        Dim sumbalance As Hashtable = New Hashtable
        Dim sumpermanent As Hashtable = New Hashtable
        Dim sumdamper As Hashtable = New Hashtable
        Dim GName As ArrayList = New ArrayList

        For Each itemlistrow As ItemListDS.ItemListRow In ItemListCache.ItemList
            ' Items in these four system groups are left out entirely.
            If (itemlistrow.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyForSaleHidden)) AndAlso
                (itemlistrow.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.PropertyForAnaliz)) AndAlso
                (itemlistrow.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.OptDocs)) AndAlso
                (itemlistrow.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.OptItems)) Then

                If lastgroup <> itemlistrow.g_name Then
                    lastgroup = itemlistrow.g_name
                    ' GName keeps groups in order of first appearance; the Contains check merges a
                    ' group that shows up again after another group. A group is registered even
                    ' when none of its items are at balance, and it then shows zeros.
                    If Not GName.Contains(itemlistrow.g_name) Then
                        GName.Add(itemlistrow.g_name)
                        sumbalance.Add(itemlistrow.g_name, 0.0)
                        sumpermanent.Add(itemlistrow.g_name, 0.0)
                        sumdamper.Add(itemlistrow.g_name, 0.0)
                    End If
                End If

                If Not itemlistrow.Isat_balanceNull AndAlso itemlistrow.at_balance Then
                    'Собираем сумы по каждой группе
                    AddValueToHash(sumbalance, itemlistrow.g_name, itemlistrow.price_balance)
                    AddValueToHash(sumpermanent, itemlistrow.g_name, itemlistrow.price_permanent)
                    ' Wear is taken as balance minus price_permanent.
                    AddValueToHash(sumdamper, itemlistrow.g_name, itemlistrow.price_balance - itemlistrow.price_permanent)
                    SumArray(0) += itemlistrow.price_balance
                    SumArray(1) += (itemlistrow.price_balance - itemlistrow.price_permanent)
                    SumArray(2) += itemlistrow.price_permanent
                End If
            End If
        Next

        For Each GroupName As String In GName
            s.Append("<tr>")
            s.Append("<td>" & GroupName & "</td>")
            s.Append("<td>" & CType(sumbalance.Item(GroupName), Double) & "</td>")
            s.Append("<td>" & CType(sumdamper.Item(GroupName), Double) & "</td>")
            s.Append("<td>" & CType(sumpermanent.Item(GroupName), Double) & "</td>")
            Dim temp_x As Double = 0
            ' A share is 0 when the matching total is zero, which avoids dividing by zero. A group
            ' residual of 250 out of 1000 gives 25.
            If SumArray(2) <> 0 Then
                temp_x = Math.Round(100 * CType(sumpermanent.Item(GroupName), Double) / SumArray(2), 2)
                ' The total row adds up the rounded shares, so three equal groups give 33.33 × 3 =
                ' 99.99, not 100.
                SumArray(3) += temp_x
            End If
            s.Append("<td>" & temp_x & "</td>")
            temp_x = 0
            If SumArray(0) <> 0 Then
                temp_x = Math.Round(100 * CType(sumbalance.Item(GroupName), Double) / (SumArray(0)), 2)
                SumArray(4) += temp_x
            End If
            s.Append("<td>" & temp_x & "</td>")
            s.Append("</tr>")

        Next GroupName
        'Итоговая строка
        If GName.Count = 0 Then
            s.Append("<tr>")
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append(emptyCell)
            s.Append("</tr>")
        End If
        s.Append("<tr>")
        s.Append("<td><b> ИТОГО: </b></td>")
        s.Append("<td><b>" & SumArray(0) & "</b></td>")
        s.Append("<td><b>" & SumArray(1) & "</b></td>")
        s.Append("<td><b>" & SumArray(2) & "</b></td>")
        s.Append("<td><b>" & SumArray(3) & "</b></td>")
        s.Append("<td><b>" & SumArray(4) & "</b></td>")
        s.Append("</tr>")
        s.Append(tableClose)
        Return s.ToString
    End Function

    Private Function GetTable(ByVal AHeaders As String(), Optional ByVal AAddTotalColumn As Boolean = False, Optional ByVal AAddTotalFooter As Boolean = False, _
                              Optional ByVal Data As String(,) = Nothing, Optional addnewline As Boolean = False) As String
        ' Builds the date columns once and renders the first half and the rest as two stacked
        ' tables with the same headers and Data. Empty headers give an empty string.
        If (AHeaders.Length = 0) Then Return String.Empty
        Dim datesColumns As ArrayList = GetDatesColumns(AAddTotalColumn, AAddTotalFooter)
        Return GetTable(datesColumns, RowParts.FIRST_PART, AHeaders, Data, addnewline) & GetTable(datesColumns, RowParts.REST_PART, AHeaders, Data, addnewline)
    End Function

    Private Function GetTable(ByVal DatesColumns As ArrayList, ByVal part As RowParts, ByVal AHeaders As String(), ByVal Data As String(,), Optional addnewline As Boolean = False) As String
        If (AHeaders.Length = 0) Then Return String.Empty
        Dim startcol As Integer
        Dim cols As Integer
        ' partcol is the larger half, so column widths are set for the wider table. With 13
        ' columns the halves are 6 and 7, partcol is 7 and othercols is 80 \ 7 = 11.
        Dim partCount As Integer = DatesColumns.Count \ 2
        Dim partcol As Integer = Math.Max(partCount, DatesColumns.Count - partCount)
        Dim tableWidth As Integer = 100
        Dim firstcol As Integer = 20
        Dim othercols As Integer = 80 \ partcol

        Select Case part
            Case RowParts.FULL
                startcol = 0
                cols = DatesColumns.Count
            Case RowParts.FIRST_PART
                startcol = 0
                cols = partCount
                ' When the halves differ, the first table is made narrower so its columns stay
                ' about as wide as the second's. With partcol 7, P = 1 − 0.8/7 ≈ 0.886, which
                ' gives a width of 89%, a first column of 23 and other columns of 12.
                If partCount <> DatesColumns.Count - partCount Then
                    Dim P As Double = 1 - CDbl(0.8D / partcol)
                    tableWidth = CInt(100 * P)
                    firstcol = CInt(firstcol / P)
                    othercols = CInt(othercols / P)
                End If
            Case RowParts.REST_PART
                startcol = partCount
                cols = DatesColumns.Count - partCount
        End Select
        ' datacolumns is the slice this call draws; Data is still indexed against the full column
        ' set.
        Dim datacolumns As ArrayList = DatesColumns.GetRange(startcol, cols)
        Dim gsr As New StringBuilder()
        gsr.Append("<table width=""" & tableWidth & "%"" border=""1"" cellspacing=""0"" cellpadding=""3"">")
        If addnewline Then gsr.Append(Environment.NewLine)
        gsr.Append("<tr bgcolor=#E8E8E8>")                                'Заголовок
        If addnewline Then gsr.Append(Environment.NewLine)
        gsr.Append("<td width= " & firstcol & "%>" & AHeaders(0) & "</td>")
        If addnewline Then gsr.Append(Environment.NewLine)
        For Each s As String In datacolumns
            gsr.Append("<td width=" & othercols & "% align=center>" & s & "</td>")
            If addnewline Then gsr.Append(Environment.NewLine)
        Next
        gsr.Append("</tr>")
        If addnewline Then gsr.Append(Environment.NewLine)
        gsr.Append("<tr bgcolor=#E8E8E8>") 'Нумерация столбцов 
        If addnewline Then gsr.Append(Environment.NewLine)
        gsr.Append("<td> 1 </td>")
        For Each s As String In datacolumns
            ' Numbering uses the position in the full DatesColumns list, so the second table
            ' carries on from the first. Labels are unique within the 13 months (month plus
            ' two-digit year), so IndexOf finds the right one.
            gsr.Append("<td align=center>" & (2 + DatesColumns.IndexOf(s)) & "</td>")
            If addnewline Then gsr.Append(Environment.NewLine)
        Next
        gsr.Append("</tr>")
        If addnewline Then gsr.Append(Environment.NewLine)
        ' AHeaders(0) titles the first column, and each later entry starts a row that reads Data
        ' row headerrow − 1.
        For headerrow As Integer = 1 To AHeaders.Length - 1                      'Движемся по строкам таблицы
            gsr.Append("<tr>")
            If addnewline Then gsr.Append(Environment.NewLine)
            gsr.Append("<td>" & AHeaders(headerrow) & "</td>")
            If addnewline Then gsr.Append(Environment.NewLine)
            For colnum As Integer = 1 To datacolumns.Count
                ' With Data as Nothing, every data cell is empty; the templates rely on this.
                If Data Is Nothing Then
                    gsr.Append(emptyCell)
                Else
                    ' Data must have at least as many columns as DatesColumns, because startcol
                    ' shifts the index for the second table.
                    gsr.Append("<td align=right>" & Data(headerrow - 1, startcol + colnum - 1) & "  </td>")
                End If
                If addnewline Then gsr.Append(Environment.NewLine)
            Next
            gsr.Append("</tr>")
            If addnewline Then gsr.Append(Environment.NewLine)
        Next
        gsr.Append(tableClose)  'Закрываем таблицу
        If addnewline Then gsr.Append(Environment.NewLine)
        Return gsr.ToString
    End Function

    Private Function GetDatesColumns(ByVal AAddTotalColumn As Boolean, ByVal AAddTotalFooter As Boolean) As ArrayList
        ' Columns are counted from the procedure start date: 13 months, offsets 0 to 12.
        Dim procedureStartDate As Date = ManagerProcedureCache.ManagerProcedure(0).procedure_start
        Dim al As New ArrayList
        ' The optional total column comes first, so it falls in the first table.
        If AAddTotalColumn Then al.Add("Всего за период")
        For MonthIndex As Integer = 0 To 12
            Dim d As Date = procedureStartDate.AddMonths(MonthIndex)
            ' The month abbreviation follows the current culture.
            al.Add(d.ToString("MMM.yy"))
            ' A quarter column follows each month that ends a quarter (3, 6, 9, 12), numbered
            ' Month \ 3. A November start gets quarter columns after December (4), March (1), June
            ' (2) and September (3).
            If AAddTotalFooter AndAlso d.Month Mod 3 = 0 Then
                Dim quarterNumber As Integer = d.Month \ 3
                al.Add(quarterNumber.ToString & " кв." & d.ToString("yy"))
            End If
        Next
        Return al
    End Function

    Friend Function ChangeDesc(ByVal value As String) As String
        ' Zero change is reported as "возросла" ("increased"), because only a negative value gives
        ' "снизилась" ("decreased").
        Return IIf(FinAnalyzer.GetAbsWidth(value) >= 0, "возросла", "снизилась")
    End Function

End Class
