' Builds two reports from data rows. The internal expense inventory turns each accounting outcome
' row into a numbered row element, estimates how many printed lines it needs, groups rows into
' page elements by those line counts and flags whether an extra empty page is wanted.
' ExpenseInventoryContext carries the deal number and outcome table it reads. For the balance,
' CFinanaliz loads start and finish figures for a fixed list of balance and income lines into
' Section objects, and EBalance writes header fields plus one ESection child per Section;
' PrepareData must run before EBalance evaluates it.
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Common

Public Class ExpenseInventoryContext
    Friend outcome As Data.InternalDS.AccountingOutcomeDataTable
    Friend dealnumber As String
    Public Sub New(ByVal dealnumber As String, ByVal outcome As Data.InternalDS.AccountingOutcomeDataTable)
        Me.outcome = outcome
        Me.dealnumber = dealnumber
    End Sub
End Class

Public Class EExpenseInventoryRow : Inherits Element
    <ElementAttribute("index", "")> Protected index As Attribute
    <ElementAttribute("date_number", "")> Protected date_number As Attribute
    <ElementAttribute("doc_type", "")> Protected doc_type As Attribute

    Private currindex As Integer

    Private row As Data.InternalDS.AccountingOutcomeRow


    ''' <summary>
    ''' Both display strings are built in the constructor rather than in _Eval, so the height
    ''' properties are valid as soon as the row exists, which the paging pass relies on.
    ''' </summary>
    Private type As String = String.Empty
    Private dataNumber As String = String.Empty

    ''' <summary>
    ''' Approximate characters per printed line in the date-and-number column and in the type
    ''' column.
    ''' </summary>
    Const DN_CHARS_ROW As Integer = 25
    Const T_CHARS_ROW As Integer = 40

    Friend ReadOnly Property RowHeigth() As Integer
        Get
            ' A row takes as many lines as its taller column needs.
            Return Math.Max(DateColHeight, TypeColHeight)
        End Get
    End Property
    Friend ReadOnly Property DateColHeight() As Integer
        Get
            ' Integer division plus one: a 14-character value such as "dd.MM.yyyy, №5" takes 1
            ' line, exactly 25 characters take 2, and an empty string still counts as 1.
            Return dataNumber.Length \ DN_CHARS_ROW + 1
        End Get
    End Property

    Friend ReadOnly Property TypeColHeight() As Integer
        Get
            ' A 45-character type text gives 45 \ 40 + 1 = 2 lines.
            Return type.Length \ T_CHARS_ROW + 1
        End Get
    End Property

    Sub New(ByVal ind As Integer, ByVal row As Data.InternalDS.AccountingOutcomeRow)
        MyBase.New("expense_inventory_row", ElementKind.Def)
        Me.currindex = ind
        Me.row = row
        dataNumber = Me.row.transaction_date.ToString("dd.MM.yyyy")

        If Not Me.row.IsdocnumNull Then
            dataNumber &= ", №" & row.docnum
        End If

        If Not row.IsdoctypeNull Then
            type = row.doctype
        End If

        ' doctype and category are joined with ", " only when both exist; either alone is used as
        ' is, and with neither the text stays empty.
        If Not row.IscategoryNull Then
            If String.IsNullOrEmpty(type) = False Then
                type &= ", "
            End If
            type &= row.category
        End If

    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        index.Value = currindex
        date_number.Value = dataNumber
        doc_type.Value = type
    End Sub
End Class

''' <summary>
''' One inventory page: its number, the first and last row index on it, and how many spare line
''' units pad it out.
''' </summary>
Public Class EExpenseInventoryPage : Inherits Element
    <ElementAttribute("number", "")> Protected number As Attribute
    <ElementAttribute("start_index", "")> Protected start_index As Attribute
    <ElementAttribute("end_index", "")> Protected end_index As Attribute
    <ElementAttribute("empty_rows", "")> Protected empty_rows As Attribute

    Private pagenum As Integer
    Private startind As Integer
    Private endind As Integer
    Private emptyrows As Integer
    Sub New(ByVal number As Integer, ByVal start_ind As Integer, ByVal end_ind As Integer, Optional ByVal emp_rows As Integer = 0)
        MyBase.New("expense_inventory_page", ElementKind.Def)
        pagenum = number
        startind = start_ind
        endind = end_ind
        emptyrows = emp_rows
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        number.Value = pagenum
        start_index.Value = startind
        end_index.Value = endind
        empty_rows.Value = emptyrows
    End Sub
End Class

Public Class EExpenseInventory : Inherits Element
    ''' <summary>
    ''' Line-unit capacities for paging: the first page closes at 30 (CHARS_PER_ROW_PN), later pages
    ''' at 40 (CHARS_PER_ROW_P1).
    ''' </summary>
    Friend Const CHARS_PER_ROW_P1 As Integer = 40
    Friend Const CHARS_PER_ROW_PN As Integer = 30
    <ElementAttribute("deal_number", "")> Protected deal_number As Attribute
    <ElementAttribute("add_empty_page", "")> Protected add_empty_page As Attribute

    Sub New()
        MyBase.New("expense_inventory", ElementKind.Def, "Внутренняя опись документов")

        Value = "expense_inventory"
    End Sub

    Protected Overrides Sub _Eval(ByVal cont As Object)
        ' CType throws if the context is not an ExpenseInventoryContext.
        Dim context As ExpenseInventoryContext = CType(cont, ExpenseInventoryContext)
        Dim i As Integer = 1
        Dim rowsheigth As New List(Of Integer)
        ' Row elements are appended first, numbered from 1 in table order, with their heights kept
        ' in the same order for the paging pass.
        For Each row As Data.InternalDS.AccountingOutcomeRow In context.outcome

            Dim invrow = New EExpenseInventoryRow(i, row)

            rowsheigth.Add(invrow.RowHeigth)
            AppendChild(invrow)

            i += 1
        Next

        Dim start_ind As Integer = 1 'нач/кон индекс на текущей странице
        Dim page As Integer = 0

        Dim pagefilled As Integer = 0

        Dim ind As Integer = 0
        Dim row_count As Integer = 0 'количество записей на текущей странице
        ' Rows join the current page until its accumulated height reaches or passes capacity; the
        ' crossing row stays on that page, so a page can end over capacity, e.g. 29 + 2 = 31 on
        ' the first page.
        For Each Item As Integer In rowsheigth
            ind += 1
            row_count += 1
            pagefilled += Item
            ' page = 0 means the first page is still open and closes at 30; the 40 test also
            ' applies then, but 30 is reached first.
            If (page = 0 And pagefilled >= CHARS_PER_ROW_PN) Or pagefilled >= CHARS_PER_ROW_P1 Then
                page += 1
                ' Example: twenty rows of height 2 fill the first page at row 15 (30 units),
                ' giving page 1 with indexes 1 to 15; the counters reset and start_ind becomes 16.
                AppendChild(New EExpenseInventoryPage(page, start_ind, start_ind + row_count - 1))
                start_ind = ind + 1
                row_count = 0
                pagefilled = 0
            End If
        Next

        ' Leftover rows form a last, partly filled page padded with capacity minus used units:
        ' rows 16 to 20 use 10 units, so page 2 gets 40 - 10 = 30 empty rows. If the loop closed a
        ' page on the last row, row_count is 0 and no page is added here.
        If row_count > 0 Then
            page += 1
            Dim empty_rows As Integer = IIf(page = 1, CHARS_PER_ROW_PN, CHARS_PER_ROW_P1) - pagefilled
            AppendChild(New EExpenseInventoryPage(page, start_ind, start_ind + row_count - 1, empty_rows))
        End If

        deal_number.Value = context.dealnumber
        Dim addEmptyPage As Boolean = False
        ' An empty page is requested when everything fits on one page or the loop closed the last
        ' page exactly (pagefilled back to 0); with no rows page stays 0 and the flag is off. In
        ' the twenty-row example page is 2 and pagefilled 10, so it is 0.
        If page > 0 Then
            addEmptyPage = page = 1 Or pagefilled = 0
        End If

        add_empty_page.Value = IIf(addEmptyPage, 1, 0)

    End Sub
End Class

''' <summary>
''' The element and its value are named by the section's code name, such as b1110, giving each
''' balance line its own element.
''' </summary>
Public Class ESection : Inherits Element
    Private s As Section
    <ElementAttribute("name", "")> Protected title As Attribute
    <ElementAttribute("code", "")> Protected code As Attribute
    <ElementAttribute("vstart", "")> Protected valuestart As Attribute
    <ElementAttribute("vfin", "")> Protected valuefinish As Attribute

    Public Sub New(ByVal section As Section)
        MyBase.New(section.CodeName, ElementKind.Def, "Статья")
        Value = section.CodeName
        s = section
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        title.Eval(s.Title)
        code.Eval(s.Code)
        valuestart.Eval(s.ValueStart)
        valuefinish.Eval(s.ValueFinish)
    End Sub
End Class

Public Class EBalance
    Inherits Element
    <ElementAttribute("pstart", "«__» _____ 20__ г.")> Protected periodstart As Attribute
    <ElementAttribute("pfin", "«__» _____ 20__ г.")> Protected periodfinish As Attribute
    <ElementAttribute("deptorname", "________________________")> Protected deptorname As Attribute
    <ElementAttribute("okpo", "")> Protected okpo As Attribute
    <ElementAttribute("inn", "")> Protected inn As Attribute
    <ElementAttribute("okved", "")> Protected okved As Attribute
    <ElementAttribute("activity", "")> Protected activity As Attribute
    <ElementAttribute("address", "")> Protected address As Attribute
    <ElementAttribute("unit", "")> Protected unit As Attribute
    <ElementAttribute("unitcode", "")> Protected unitcode As Attribute
    Sub New()
        MyBase.New("balance", ElementKind.Def, "Баланс")
        Value = "balance"
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' A missing context leaves every attribute at its default, including the blank-date
        ' placeholders, and adds no section children.
        If context Is Nothing Then Return

        Dim c As CFinanaliz = context

        periodstart.Eval(c.PeriodStart)
        periodfinish.Eval(c.PeriodFinish)
        deptorname.Eval(c.Deptor.name)
        unit.Eval(c.Unit)
        unitcode.Eval(c.UnitCode)

        ' Optional debtor columns are copied only when not null, so absent ones keep their empty
        ' defaults.
        If Not c.Deptor.IsokpoNull Then
            okpo.Eval(c.Deptor.okpo)
        End If

        If Not c.Deptor.IsinnNull Then
            inn.Eval(c.Deptor.inn)
        End If

        If Not c.Deptor.IsokvedNull Then
            okved.Eval(c.Deptor.okved)
        End If

        If Not c.Deptor.IsactivityNull Then
            activity.Eval(c.Deptor.activity)
        End If


        With c.Deptor
            address.Eval(StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.FULL))
        End With

        ' One ESection child per Section, in the order CFinanaliz added them.
        For Each section As Section In c.Sections
            AppendChild(New ESection(section))
        Next
    End Sub
End Class

''' <summary>
''' The constructor fixes the two period strings from the start and finish rows; PrepareData then
''' fills Unit, UnitCode, Sections and Deptor.
''' </summary>
Public Class CFinanaliz
    Private b1 As Data.FInanalizDataNbDS.FinanalizDataNbRow
    Private b2 As Data.FInanalizDataNbDS.FinanalizDataNbRow
    Private f As Data.FinanalizDS.FinanalizRow
    ''' <summary>
    ''' Groups digits, keeps at least one integer digit and up to two decimals: 1234567.5 prints as
    ''' 1,234,567.5 under a culture with comma groups and a point decimal, and 0 prints as 0.
    ''' </summary>
    Private Const pattern As String = "#,###,###,###,##0.##"

    Public Sections As New ArrayList

    Public PeriodStart As String
    Public PeriodFinish As String
    Public Deptor As Data.DeptorDS.DeptorRow
    Public Unit As String = "руб."
    Public UnitCode As String = "383"

    Public Sub New(ByVal rowStart As Data.FInanalizDataNbDS.FinanalizDataNbRow, ByVal rowFinish As Data.FInanalizDataNbDS.FinanalizDataNbRow, ByVal finanaliz As Data.FinanalizDS.FinanalizRow)
        b1 = rowStart
        b2 = rowFinish
        PeriodStart = rowStart.date_pick.ToLongDateString()
        Dim d As Date = rowFinish.date_pick
        ' A finish date on the first of a month is shown as the previous day, so the period ends
        ' on the last day of the prior month; other days are shown unchanged.
        If rowFinish.date_pick.Day = 1 Then
            d = d.AddDays(-1)
        End If
        PeriodFinish = d.ToLongDateString()
        f = finanaliz
    End Sub

    Public Sub PrepareData()
        Unit = f.unit
        ' UnitCode stays 383 for "руб." and becomes 384 for any other unit.
        If (f.unit <> "руб.") Then
            UnitCode = "384"
        End If
        Me.ns_new()

        ' The debtor is reached through the procedure: the first ManagerProcedure row for
        ' manproc_id gives deptor_id, whose first Deptor row is kept.
        Deptor = Data.BO.DeptorBO.GetById(Data.BO.ManagerProcedureBO.GetByManProcId(f.manproc_id).ManagerProcedure(0).deptor_id).Deptor(0)
    End Sub

    ''' <summary>
    ''' Adds every balance and income-statement line in display order. Each codename is both the
    ''' column read from b1 and b2 and the name of its ESection element; repeated titles such as
    ''' "Заемные средства" differ only by code, 1410 versus 1510.
    ''' </summary>
    Private Sub ns_new()
        Sections.Add(GetSection("Нематериальные активы", 1110, "b1110"))
        Sections.Add(GetSection("Результаты исследований и разработок", 1120, "b1120"))
        Sections.Add(GetSection("Нематериальные поисковые активы", 1130, "b1130"))
        Sections.Add(GetSection("Материальные поисковые активы", 1140, "b1140"))
        Sections.Add(GetSection("Основные средства", 1150, "b1150"))
        Sections.Add(GetSection("Доходные вложения в материальные ценности", 1160, "b1160"))
        Sections.Add(GetSection("Финансовые вложения", 1170, "b1170"))
        Sections.Add(GetSection("Отложенные налоговые активы", 1180, "b1180"))
        Sections.Add(GetSection("Прочие внеоборотные активы", 1190, "b1190"))
        Sections.Add(GetSection("Итого по разделу I", 1100, "b1100"))
        Sections.Add(GetSection("Запасы", 1210, "b1210"))
        Sections.Add(GetSection("Налог на добавленную стоимость по приобретенным ценностям", 1220, "b1220"))
        Sections.Add(GetSection("Дебиторская задолженность", 1230, "b1230"))
        Sections.Add(GetSection("Финансовые вложения (за исключение денежных эквивалентов)", 1240, "b1240"))
        Sections.Add(GetSection("Денежные средства и денежные эквиваленты", 1250, "b1250"))
        Sections.Add(GetSection("Прочие оборотные активы", 1260, "b1260"))
        Sections.Add(GetSection("Итого по разделу II", 1200, "b1200"))
        Sections.Add(GetSection("БАЛАНС (сумма строк 1100 + 1200)", 1600, "b1600"))


        Sections.Add(GetSection("Уставной капитал (складочный капитал, уставной фонд, вклады товарищей)", 1310, "b1310"))
        Sections.Add(GetSection("Собственные акции, выкупленные у акционеров", 1320, "b1320"))
        Sections.Add(GetSection("Переоценка внеоборотных активов", 1340, "b1340"))
        Sections.Add(GetSection("Добавочный капитал (без переоценки)", 1350, "b1350"))
        Sections.Add(GetSection("Резервный капитал", 1360, "b1360"))
        Sections.Add(GetSection("Нераспределенная прибыль (непокрытый убыток)", 1370, "b1370"))
        Sections.Add(GetSection("Итого по разделу III", 1300, "b1300"))

        Sections.Add(GetSection("Заемные средства", 1410, "b1410"))
        Sections.Add(GetSection("Отложенные налоговые обязательства", 1420, "b1420"))
        Sections.Add(GetSection("Оценочные обязательства", 1430, "b1430"))
        Sections.Add(GetSection("Прочие обязательства", 1450, "b1450"))
        Sections.Add(GetSection("Итого по разделу IV", 1400, "b1400"))


        Sections.Add(GetSection("Заемные средства", 1510, "b1510"))
        Sections.Add(GetSection("Кредиторская задолженность", 1520, "b1520"))
        Sections.Add(GetSection("Доходы будущих периодов", 1530, "b1530"))
        Sections.Add(GetSection("Оценочные обязательства", 1540, "b1540"))
        Sections.Add(GetSection("Прочие обязательства", 1550, "b1550"))
        Sections.Add(GetSection("Итого по разделу V", 1500, "b1500"))
        Sections.Add(GetSection("БАЛАНС (сумма всех строк в разделе ПАССИВЫ)", 1700, "b1700"))


        Sections.Add(GetSection("Выручка", 2110, "b2110"))
        Sections.Add(GetSection("Себестоимость продаж", 2120, "b2120"))
        Sections.Add(GetSection("Валовая прибыль (убыток)", 2100, "b2100"))
        Sections.Add(GetSection("Коммерческие расходы", 2210, "b2210"))
        Sections.Add(GetSection("Управленческие расходы", 2220, "b2220"))
        Sections.Add(GetSection("Прибыль (убыток) от продаж", 2200, "b2200"))
        Sections.Add(GetSection("Доходы от участия в других организациях", 2310, "b2310"))
        Sections.Add(GetSection("Проценты к получению", 2320, "b2320"))
        Sections.Add(GetSection("Проценты к уплате", 2330, "b2330"))
        Sections.Add(GetSection("Прочие доходы", 2340, "b2340"))
        Sections.Add(GetSection("Прочие расходы", 2350, "b2350"))
        Sections.Add(GetSection("Прибыль (убыток) до налогообложения", 2300, "b2300"))
        Sections.Add(GetSection("Текущий налог на прибыль", 2410, "b2410"))
        Sections.Add(GetSection("в т.ч. Постоянные налоговые обязательства (активы)", 2421, "b2421"))
        Sections.Add(GetSection("Изменение отложенных налоговых обязательств", 2430, "b2430"))
        Sections.Add(GetSection("Изменение отложенных налоговых активов", 2450, "b2450"))
        Sections.Add(GetSection("Прочее", 2460, "b2460"))
        Sections.Add(GetSection("Чистая прибыль (убыток)", 2400, "b2400"))
        Sections.Add(GetSection("Результат от переоценки внеоборотных активов, не включаемый в чистую прибыль (убыток) периода", 2510, "b2510"))
        Sections.Add(GetSection("Результат от прочих операций, не включаемый в чистую прибыль (убыток) периода", 2520, "b2520"))
        Sections.Add(GetSection("Совокупный финансовый результат периода", 2500, "b2500"))
        Sections.Add(GetSection("Базовая прибыль (убыток) на акцию", 2900, "b2900"))
        Sections.Add(GetSection("Разводненная прибыль (убыток) на акцию", 2910, "b2910"))
    End Sub

    Private Function GetSection(ByVal title As String, ByVal code As Integer, ByVal codename As String) As Section
        ' The start value comes from b1 and the finish value from b2, both for the same column.
        Return New Section(title, code, codename, FormatValue(codename, True), FormatValue(codename, False))
    End Function

    Private Function FormatValue(ByVal codename As String, ByVal startDate As Boolean) As String
        ' IIf evaluates both rows and picks one; the cell is read through SafeDBValue as Decimal,
        ' converted to Double and formatted with pattern.
        Return CDbl(Data.DBCommon.SafeDBValue(IIf(startDate, b1, b2), codename, Data.DBCommon.DBTypeEnum.Decimal)).ToString(pattern)
    End Function
End Class

Public Class Section
    Public Title As String
    Public Code As Integer
    Public CodeName As String
    Public ValueStart As String
    Public ValueFinish As String

    Public Sub New(ByVal title As String, ByVal code As Integer, ByVal codeName As String, ByVal valueStart As String, ByVal valueFinish As String)
        Me.Title = title
        Me.Code = code
        Me.CodeName = codeName
        Me.ValueStart = valueStart
        Me.ValueFinish = valueFinish
    End Sub
End Class
