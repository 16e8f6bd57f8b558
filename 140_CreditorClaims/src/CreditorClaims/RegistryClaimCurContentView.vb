Imports OBVEVO.Common
Imports OBVEVO.Common.ViewUtils
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Data
Imports OBVEVO.Data.ItemListCreditorClaim.Controllers
Imports OBVEVO.Domain.Declension

Namespace CreditorClaims
Public Class RegistryClaimCurContentView
    Inherits RegistryGridView

    Public Const GridNameValue As String = "RegistryClaimCur grid"

    ''' <summary>
    ''' _queueString must stay in this list because DefaultGroupColumn groups by it and ClaimRowEnum
    ''' matches on it. Column keys are also looked up by name in LoadInterface.
    ''' </summary>
    Private Shared columns() As ColumnInfo = {
        New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.String),
        New ColumnInfo("_name", "Кредитор", 200, True, True),
        New ColumnInfo(2, "_inn", "ИНН", 200, True, False, GridColumnTypes.String),
        New ColumnInfo(3, "_ogrn", "ОГРН(ИП)", 200, True, False),
        New ColumnInfo(4, "_bank_details", "Банковские реквизиты", 200, True, False),
        New ColumnInfo("commitment", "Назначение", 200, True, True),
        New ColumnInfo("claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_sum_paid", "Погашено, руб.", 100, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_paid_percent", "Погашено, %", 60, True, False, GridColumnTypes.Currency),
        New ColumnInfo("claim_date", "Дата возникновения", 120, True, True, GridColumnTypes.ShortDate),
        New ColumnInfo("_additional_info", "*", 30, True, True, GridColumnTypes.String),
        New ColumnInfo("_queueString", "Очередь реестра", 200, True, False),
        New ColumnInfo("_last_payment_date", "Дата последнего погашения", 120, True, True, GridColumnTypes.ShortDate),
        New ColumnInfo("_confirmed_sum_rest", "Не погашено, руб.", 90, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_rest_percent", "Не погашено, %", 110, True, False, GridColumnTypes.Currency),
        New ColumnInfo("claim", "Основание", 150, True, True)
        }

    Private Shared groups() As GroupingInfo =
                {
                New GroupingInfo("Одним списком", "WithoutGroupingSettings")
                }

    Public Overrides Function ViewType() As Type
        ViewType = GetType(RegistryClaimCurContentView)
    End Function

    Public Sub CalculateSums()
        ' DataCache is filled on each DataSource read. If it is still empty, reading DataSource
        ' here runs the query and fills it.
        Dim dt As CreditorRegistryDS.CreditorClaimDataTable
        If GetRegistryClaimCurViewState.DataCache IsNot Nothing Then
            dt = GetRegistryClaimCurViewState.DataCache
        Else
            dt = CType(GetRegistryClaimCurViewState.DataSource, CreditorRegistryDS.CreditorClaimDataTable)
        End If

        ' Date.Today carries no time of day, so any claim dated today falls on the actual side.
        Dim currentDate = Date.Today
        Dim actual_claim_sum = 0D
        Dim actual_confirmed_sum_paid = 0D
        Dim actual_sum_paid = 0D
        Dim planned_claim_sum = 0D

        ' Rows dated after today go only into the planned sum and are left out of all actual
        ' totals and percentages. A claim dated today counts as actual.
        For Each row In dt
            If row.claim_date <= currentDate Then
                actual_claim_sum += row.claim_sum
                actual_confirmed_sum_paid += row._confirmed_sum_paid
                actual_sum_paid += row._sum_paid
            Else
                planned_claim_sum += row.claim_sum
            End If
        Next

        Dim actual_confirmed_paid_percent As Decimal
        If actual_claim_sum <> 0 Then
            ' Example: a claim sum of 1000 with 250 confirmed paid gives 25. The confirmed rest of
            ' 750 then gives 75.
            actual_confirmed_paid_percent = actual_confirmed_sum_paid / actual_claim_sum * 100
        End If

        Dim actual_confirmed_sum_rest As Decimal = actual_claim_sum - actual_confirmed_sum_paid
        Dim actual_confirmed_rest_percent As Decimal
        If actual_claim_sum <> 0 Then
            actual_confirmed_rest_percent = CDec(actual_confirmed_sum_rest / actual_claim_sum * 100)
        End If

        Dim actual_paid_percent As Decimal
        ' Zero paid gives 0 percent without dividing. Any nonzero paid amount is divided by the
        ' actual claim sum.
        If actual_sum_paid = 0 Then
            actual_paid_percent = 0
        Else
            actual_paid_percent = actual_sum_paid / actual_claim_sum * 100
        End If

        Dim actual_rest_sum As Decimal = actual_claim_sum - actual_sum_paid
        Dim actual_rest_percent As Decimal
        ' A zero rest gives 0 percent without dividing. Otherwise the rest is divided by the
        ' actual claim sum.
        If actual_rest_sum = 0 Then
            actual_rest_percent = 0
        Else
            actual_rest_percent = actual_rest_sum / actual_claim_sum * 100
        End If

        Call Me.ShowSummary(actual_claim_sum, actual_confirmed_sum_paid, actual_confirmed_paid_percent, actual_confirmed_sum_rest, actual_confirmed_rest_percent,
                           actual_sum_paid, actual_paid_percent, actual_rest_sum, actual_rest_percent, planned_claim_sum)

    End Sub

    ''' <summary>
    ''' The Decimal totals from CalculateSums are widened to Double here.
    ''' </summary>
    Public Sub ShowSummary(actual_claim_sum As Double, actual_confirmed_sum_paid As Double, actual_confirmed_paid_percent As Double, actual_confirmed_sum_rest As Double,
                   actual_confirmed_rest_percent As Double, actual_sum_paid As Double, actual_paid_percent As Double, actual_rest_sum As Double,
                   actual_rest_percent As Double, planned_claim_sum As Double)
        Dim header As ClaimsPanelBottom
        header = New ClaimsPanelBottom
        header.BackColor = pnlBodyBottom.BackColor
        header.Dock = DockStyle.Fill
        header.TotalSum = actual_claim_sum
        header.ConfirmPayedSum = actual_confirmed_sum_paid
        header.ConfirmPayedPercent = actual_confirmed_paid_percent
        header.ConfirmNotPayedSum = actual_confirmed_sum_rest
        header.ConfirmNotPayedPercent = actual_confirmed_rest_percent
        header.NotConfirmPayedSum = actual_sum_paid
        header.NotConfirmPayedPercent = actual_paid_percent
        header.NotConfirmNotPayedSum = actual_rest_sum
        header.NotConfirmNotPayedPercent = actual_rest_percent
        header.PlannedSum = planned_claim_sum
        ' Reads the group titles as rewritten by Grid_GroupAdded, so the grid must already be
        ' grouped when this runs.
        header.QueueSumsInfo = GetCopyAllGroupText(ContentViewGrid.Grid.Groups).Trim
        header.HintsInfo = GetHints()
        ' Removing before adding keeps at most one SumCopied subscription on this header.
        RemoveHandler header.SumCopied, AddressOf SendDatamartStatistic
        AddHandler header.SumCopied, AddressOf SendDatamartStatistic
        pnlBodyBottom.AutoSize = True
        pnlBodyBottom.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Panel2.Margin = New Padding(10, 0, 0, 0)
        pnlBodyBottom.Controls.Add(header)
    End Sub


    Private Function GetHints() As String
        ' Legend for the letters shown in the "*" column. The З entry appears only when the check
        ' for this procedure passes.
        Dim HintsString As String = "* Р - имеется связанный расход"

        If GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(AMAState.ProcedureID) Then
            HintsString = HintsString & ", З - расход на залоговое имущество"
        End If
        HintsString = HintsString & ", Н - не учитывается в массовом погашении"

        Return HintsString
    End Function

    Public Overrides Property Controller As IController
        Get
            ' The getter always returns the shared controller instance. A value set here is stored
            ' in the base but never returned by this property.
            Return RegistryClaimController.RegistryClaimCurControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

    ''' <summary>Предоставляет состояние представления для этого вида.</summary>
    ''' <returns>состояние представления для RegistryClaimCurContentView.</returns>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' A new state object is built on every read.
            Return New RegistryClaimCurViewState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' State must be a RegistryClaimCurViewState, or the cast throws.
            Return CType(State, RegistryClaimCurViewState)
        End Get
    End Property

    ''' <summary>Представляет описание колонок по умолчанию.</summary>
    ''' <returns>Содержит коллекиця с элементами структуры ColumnInfo.</returns>
    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return columns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return GridNameValue
        End Get
    End Property

    ''' <summary>Предоставляет описание группировок по умолчанию.</summary>
    ''' <returns>Содержит коллекцию с элементами структуры GroupingInfo.</returns>
    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return groups
        End Get
    End Property

    ''' <summary>Должна возвращать состояние, которое кэширует текущее представление.</summary>
    ''' <returns>Состояние представления, содержащее текущий кэш.</returns>
    Private ReadOnly Property GetRegistryClaimCurViewState() As RegistryClaimCurViewState
        Get
            Return CType(State, RegistryClaimCurViewState)
        End Get
    End Property

    ''' <summary>Выполняет инициализацию представления.</summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()
        AddHandler ContentViewGrid.Grid.GroupingUpdated, AddressOf Grid_GroupingUpdated
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf Grid_AddingDataRow
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf Grid_GroupAdded
        ' Gives the shared controller this view's state so that it can reach the claim data.
        CType(Controller, RegistryClaimController).ClaimGrid = GetRegistryClaimCurViewState
    End Sub

    Public Overrides Sub LoadInterface(ByVal immediately As Boolean)
        MyBase.LoadInterface(immediately)
        Me.SuspendLayout()

        ContentViewGrid.Grid.Columns("_name").CellViewer = New ClaimStatusRow
        ContentViewGrid.Grid.Columns("claim_sum").CellViewer = New CenteredTextRow
        ' Only these four columns are checked for Nothing. The _name and claim_sum lookups assume
        ' those columns exist.
        Dim colConfirmedSum = ContentViewGrid.Grid.Columns("_confirmed_sum_paid")
        If colConfirmedSum IsNot Nothing Then
            colConfirmedSum.CellViewer = New CenteredTextRow
        End If
        Dim colConfirmedPercent = ContentViewGrid.Grid.Columns("_confirmed_paid_percent")
        If colConfirmedPercent IsNot Nothing Then
            colConfirmedPercent.CellViewer = New CenteredTextRow
        End If
        Dim colConfirmedSumRest = ContentViewGrid.Grid.Columns("_confirmed_sum_rest")
        If colConfirmedSumRest IsNot Nothing Then
            colConfirmedSumRest.CellViewer = New CenteredTextRow
        End If
        Dim colConfirmedPercentRest = ContentViewGrid.Grid.Columns("_confirmed_rest_percent")
        If colConfirmedPercentRest IsNot Nothing Then
            colConfirmedPercentRest.CellViewer = New CenteredTextRow
        End If

        ' Runs after MyBase.LoadInterface. ShowSummary reads the grid's groups, so it depends on
        ' what that load has built.
        CalculateSums()

        Me.ResumeLayout()
    End Sub

    Private Sub Grid_GroupingUpdated(sender As Object, e As EventArgs)
        ' Re-applied after every grouping update so that the queue groups keep the order given by
        ' QueueOrderComparer.
        ContentViewGrid.Grid.Columns(DefaultGroupColumn).DataComparer = New RegistryGridView.QueueOrderComparer
    End Sub

    Private Shared ReadOnly ItalicRowFont As New Font("Segoe UI", 12, FontStyle.Italic)
    Private Shared ReadOnly RegularRowFont As New Font("Segoe UI", 12, FontStyle.Regular)

    Private Sub UpdateRowFont(dataRow As Xceed.Grid.DataRow)
        Dim claim_date1 = CDate(CType(dataRow, CellRow).Cells("claim_date").Value)
        ' Future-dated claims are shown in italics. Both branches use 12 pt Segoe UI.
        If claim_date1 > Date.Today Then
            CType(dataRow, Xceed.Grid.GridElement).Font = ItalicRowFont
        Else
            CType(dataRow, Xceed.Grid.GridElement).Font = RegularRowFont
        End If
    End Sub

    Private Sub Grid_AddingDataRow(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)
        ' Finds the typed row by the grid row's index in the data table, so grid rows must keep
        ' the table's row order.
        Dim row = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), CreditorRegistryDS.CreditorClaimRow)
        ' Claims dated after today are drawn in the grid line colour. Others are black only when
        ' include is set.
        If Not row.Isclaim_dateNull AndAlso row.claim_date > Date.Today Then
            CType(e.DataRow, Xceed.Grid.GridElement).ForeColor = ThemeColors.GridLineColor
        Else
            CType(e.DataRow, Xceed.Grid.GridElement).ForeColor = CType(IIf(row.include, Color.Black, ThemeColors.GridLineColor), Color)
        End If
        Call UpdateRowFont(e.DataRow)
    End Sub

    Private Sub Grid_GroupsCollapsedChanged(ByVal sender As Object, ByVal e As EventArgs)
        For Each MyGroup As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
            ' Collapse state is keyed by the header title, which includes the sums set in
            ' Grid_GroupAdded. When a queue's totals change, its old entry no longer matches.
            If ExpansionStates.ContainsKey(CType(CType(MyGroup.HeaderRows.Item(0), CustomGroupManagerRow), GroupManagerRow).Title) = True Then
                ExpansionStates(CType(CType(MyGroup.HeaderRows.Item(0), CustomGroupManagerRow), GroupManagerRow).Title) = MyGroup.Collapsed
            Else
                ExpansionStates.Add(CType(CType(MyGroup.HeaderRows.Item(0), CustomGroupManagerRow), GroupManagerRow).Title, MyGroup.Collapsed)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs once per queue group as the grid builds it. On entry the group title still holds the
    ''' raw _queueString value, which is used to find the group's rows, so it must be read before
    ''' the title is rewritten below.
    ''' </summary>
    Private Sub Grid_GroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
        Dim rows As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = ClaimRowEnum(e.Group.Title)

        If rows.Any Then
            ' All rows share the group's queue string, so the first row's _queue and _part name
            ' the whole group.
            Dim lastRow = rows.First
            Dim sTitle As String = StringUtils.CreditorQueueName2(lastRow._queue, lastRow._part, False, Padezh.Nominative)

            Dim currentDate = Date.Today
            Dim confirmed_sum_rest_new As Decimal
            Dim claim_sum As Decimal = 0 'Размер, руб.
            Dim confirmed_sum_paid As Decimal = 0 'Погашено, руб = Подтвержденная сумма.
            Dim confirmed_paid_percent As Decimal
            Dim confirmed_rest_percent As Decimal
            Dim planned_claim_sum As Decimal

            For Each row In rows
                ' Same date rule as CalculateSums: future-dated claims add only to the planned
                ' sum, which is shown in Title3.
                If row.claim_date <= currentDate Then
                    claim_sum += row.claim_sum
                    confirmed_sum_paid += row._confirmed_sum_paid
                Else
                    planned_claim_sum += row.claim_sum
                End If
            Next
            If confirmed_sum_paid = 0 Then
                confirmed_paid_percent = 0
            Else
                ' Example: 400 claimed with 100 confirmed paid gives 25 percent, and the 300
                ' unpaid gives 75.
                confirmed_paid_percent = confirmed_sum_paid / claim_sum * 100
            End If
            confirmed_sum_rest_new = claim_sum - confirmed_sum_paid
            If confirmed_sum_rest_new = 0 Then
                confirmed_rest_percent = 0
            Else
                confirmed_rest_percent = confirmed_sum_rest_new / claim_sum * 100
            End If

            ' From here on the title holds the totals, so anything keyed by the title, such as
            ' ExpansionStates and QueueSumsInfo, sees this text rather than the bare queue name.
            e.Group.Title = $"{sTitle} - итого: {claim_sum.ToString("n")} руб., погашено {confirmed_sum_paid.ToString("n")} руб. ({StringUtils.GetPercentString(confirmed_paid_percent)}), не погашено {confirmed_sum_rest_new.ToString("n")} руб. ({StringUtils.GetPercentString(confirmed_rest_percent)}) "

            Dim cGroup = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)

            AddHandler cGroup.ParentGroup.CollapsedChanged, AddressOf Grid_GroupsCollapsedChanged

            ' Title3 stays empty when nothing is planned for the queue.
            If planned_claim_sum > 0 Then
                cGroup.Title3 = $"+ {planned_claim_sum.ToString("n")} руб. запланировано"
            Else
                cGroup.Title3 = String.Empty
            End If
            cGroup.ForeColorTitle3 = Color.Gray
        End If
    End Sub

    Private Function ClaimRowEnum(queueName As String) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        ' DataCache must already be set by a DataSource read. The filter matches the exact queue
        ' string.
        Return GetRegistryClaimCurViewState.DataCache.Where(Function(row) row._queueString = queueName)
    End Function

End Class

Public Class RegistryClaimCurViewState
    Inherits GridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Private _DataCache As CreditorRegistryDS.CreditorClaimDataTable
    Public Property DataCache() As CreditorRegistryDS.CreditorClaimDataTable
        Get
            Return _DataCache
        End Get
        Set(ByVal value As CreditorRegistryDS.CreditorClaimDataTable)
            _DataCache = value
        End Set
    End Property

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            ' Each read runs the query again and replaces DataCache with the new table.
            Dim dSet As New CreditorRegistryDS
            Dim p_queue As Byte = 0
            ' First throws when CurrentFilter is empty.
            Dim filterParams As New CombinedFilterParams(Me.CurrentFilter.First, " WHERE ")
            For Each p As IDbDataParameter In filterParams.FilterParams
                ' Strips the % wildcards and converts to Byte, so the value must be a whole number
                ' from 0 to 255. When no filter_queue parameter exists, 0 is passed.
                If p.ParameterName.Contains("filter_queue") Then p_queue = CByte(p.Value.ToString.Replace("%", ""))
            Next
            BO.CreditorClaimBO.GetListCurrent(AMAState.ManProcId, dSet, p_queue, True, True)
            ' Keeps the same table that is returned, so CalculateSums and ClaimRowEnum work on the
            ' rows the grid shows.
            DataCache = dSet.CreditorClaim
            Return dSet.CreditorClaim
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "claim_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return FO.RegistryCurFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            If AMAState.IsPhysicalDeptor Then
                Return FO.RegistryCurFO.Instance.PredefinedFiltersPhysical()
            Else
                Return CType(FO.RegistryCurFO.Instance(), FO.BaseFO).PredefinedFilters
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.RegistryClaimCurFilter
        End Get
    End Property

    Public Overrides ReadOnly Property IsCreateFilter() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

''' <summary>
''' Список основных команд главного приложения (мнемокоды).
''' </summary>
Public NotInheritable Class MenuKeys

    ''' <summary>Редактирование карточки кредитора</summary>
    Public Const CreditorPropsMenu As String = "CreditorProps"

    Public Const CreditorCardMenu As String = "CreditorCard"

    Public Const DelCreditorMenu As String = "DelCreditor"

    Public Const PrintRegistryCurrentMenu As String = "PrintRegistryCurrent"

    Public Const DistributeMoneyMenu As String = "DistrributeMoney"


    ''' <summary>Показать атрибуты требования кредитора</summary>
    Public Const ClaimPropsMenu As String = "ClaimProps"

    ''' <summary>Удаление требования кредитора</summary>
    Public Const DelClaimMenu As String = "DelClaim"

    ''' <summary>Контекстное меню: Перевод из одной очереди в другую</summary>
    Public Const MoveClaimToOtherQueueMenu As String = "MoveClaimToOtherQueueMenu"

    ''' <summary>Перевод требования в 1-ую очередь</summary>
    Public Const MoveClaimToFirstQueueMenu As String = "MoveClaimToFirstQueue"

    ''' <summary>Перевод требования во 2-ую очередь</summary>
    Public Const MoveClaimToSecondQueueMenu As String = "MoveClaimToSecondQueue"

    ''' <summary>Перевод требования в 3-ую очередь</summary>
    Public Const MoveClaimToThirdQueueMenu As String = "MoveClaimToThirdQueue"

    ''' <summary>Перевод требования в 4-ую очередь</summary>
    Public Const MoveClaimToFourthQueueMenu As String = "MoveClaimToFourthQueue"

    ''' <summary>Перевод требования в 5-ую очередь</summary>
    Public Const MoveClaimToFifthQueueMenu As String = "MoveClaimToFifthQueue"


    ''' <summary>Контекстное меню: Создание нового требования</summary>
    Public Const NewClaimMenuItem As String = "NewClaimMenu"

    ''' <summary>Создание нового требования в первой очереди</summary>
    Public Const NewClaim1Menu As String = "NewClaim1"

    ''' <summary>Создание нового требования во второй очереди</summary>
    Public Const NewClaim2Menu As String = "NewClaim2"

    ''' <summary>Создание нового требования в третей очереди</summary>
    Public Const NewClaim3Menu As String = "NewClaim3"

    ''' <summary>Создание нового требования в четвертой очереди</summary>
    Public Const NewClaim4Menu As String = "NewClaim4"

    ''' <summary>Создание нового требования в пятой очереди</summary>
    Public Const NewClaim5Menu As String = "NewClaim5"

    ''' <summary>
    ''' Массовое погашение требований
    ''' </summary>
    Public Const MassRepaymentClaimsMenu As String = "MassRepaymentClaims"

    ''' <summary>
    ''' Показать историю изменений требования
    ''' </summary>
    Public Const ExportExcelHistoryListMenu As String = "ExportExcelHistoryList"

    ''' <summary>
    ''' Массив строк раcпределения денежных средств по одному  мегакоду
    ''' </summary>
    Public Shared DistributeClaimNames() As String = {"DistibuteClaim11", "DistibuteClaim12", "DistibuteClaim13", "DistibuteClaim14", "DistibuteClaim15"}
End Class
End Namespace
