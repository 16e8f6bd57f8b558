' Shows the current creditor claims registry in a grid grouped by queue, with totals written into
' each group title and overall totals in a bottom summary panel. Rows come from
' CreditorClaimViewState, whose DataSource loads them and also fills DataCache. UpdateTotals and
' the group handlers then read that cache. InitView wires the grid events, and LoadInterface sets
' the cell viewers before calling UpdateTotals. A claim whose claim_date is later than today
' counts as planned: it is left out of the paid and unpaid totals, counted separately, and drawn
' gray and italic.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.Data
Imports OBVEVO.Data
Imports OBVEVO.Domain.Declension
Imports System.Drawing
Imports Xceed.Grid
Imports OBVEVO.Common.ViewUtils

Namespace ManagerProcedureForms
Public Class CreditorClaimView
	Inherits CreditorClaims.RegistryGridView

#Region "Fields"

    ''' <summary>
    ''' GridName returns the same text as a literal rather than this constant, so the two must be
    ''' kept equal by hand.
    ''' </summary>
    Public Const GridNameText As String = "RegistryClaimCur grid"
    ''' <summary>
    ''' Field names must match CreditorClaim columns. LoadInterface and the totals look up "_name",
    ''' "claim_sum" and the confirmed paid/rest columns by these names.
    ''' </summary>
    Private Shared _columnsInfo As ColumnInfo() = New ColumnInfo() _
        {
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

    ''' <summary>
    ''' DefaultGroups offers only this one predefined grouping entry.
    ''' </summary>
    Private Shared _groupsInfo As GroupingInfo() = New GroupingInfo() _
        {
            New GroupingInfo("Одним списком", "WithoutGroupingSettings")
        }

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' This always returns CreditorClaimView, even when called on a subclass instance.
    ''' </summary>
    Public Function GetViewType() As Type
        Return GetType(CreditorClaimView)
    End Function

    ''' <summary>
    ''' Sums the whole table into confirmed, unconfirmed and planned figures, then rebuilds the
    ''' bottom summary panel from them.
    ''' </summary>
    Public Sub UpdateTotals()
        Dim claims As CreditorRegistryDS.CreditorClaimDataTable
        ' The cached table is preferred because reading DataSource runs a fresh load.
        If Me.GetRegistryClaimCurViewState.DataCache IsNot Nothing Then
            claims = Me.GetRegistryClaimCurViewState.DataCache
        Else
            ' Reading DataSource queries the data and, as a side effect, also sets DataCache.
            claims = CType(Me.GetRegistryClaimCurViewState.DataSource, CreditorRegistryDS.CreditorClaimDataTable)
        End If
        Dim current_date As Date = Date.Today
        Dim sum As Decimal = 0
        Dim confirmed_sum_paid As Decimal = 0
        Dim sum_paid As Decimal = 0
        Dim planned_sum As Decimal = 0
        ' For example, take a claim of 1000 dated in the past with 250 confirmed paid and 400
        ' paid, plus a claim of 500 dated next month. This gives sum 1000 and planned 500.
        ' Confirmed paid is 25% and confirmed unpaid is 750 (75%); paid is 40% and unpaid is 600
        ' (60%).
        For Each cr As CreditorRegistryDS.CreditorClaimRow In claims
            If cr.claim_date <= current_date Then
                sum = sum + cr.claim_sum
                confirmed_sum_paid = confirmed_sum_paid + cr._confirmed_sum_paid
                sum_paid = sum_paid + cr._sum_paid
            Else
                planned_sum = planned_sum + cr.claim_sum
            End If
        Next
        ' If sum is zero the percentage becomes 0 instead of dividing by zero.
        Dim confirmed_paid_percent = If(sum <> 0, confirmed_sum_paid / sum * 100, 0)
        Dim confirmed_not_paid = sum - confirmed_sum_paid
        Dim confirmed_not_paid_percent = If(sum <> 0, confirmed_not_paid / sum * 100, 0)
        ' The extra sum_paid = 0 test only short-circuits a case that would give 0 anyway.
        Dim paid_percent = If(sum_paid = 0 OrElse sum = 0, 0, sum_paid / sum * 100)
        Dim not_paid = sum - sum_paid
        Dim not_paid_percent = If(not_paid = 0 OrElse sum = 0, 0, not_paid / sum * 100)
        ' The Decimal totals are converted to Double because the panel API takes Double.
        Me.ShowSummaryPanel(CDbl(sum), CDbl(confirmed_sum_paid), CDbl(confirmed_paid_percent), CDbl(confirmed_not_paid), CDbl(confirmed_not_paid_percent), CDbl(sum_paid), CDbl(paid_percent), CDbl(not_paid), CDbl(not_paid_percent), CDbl(planned_sum))
    End Sub

    ''' <summary>
    ''' Builds a new ClaimsPanelBottom on every call, fills it from the arguments, and adds it to
    ''' pnlBodyBottom.
    ''' </summary>
    Public Sub ShowSummaryPanel(pTotalSum As Double, pConfirmPayedSum As Double, pConfirmPayedPercent As Double, pConfirmNotPayedSum As Double, pConfirmNotPayedPercent As Double, pNotConfirmPayedSum As Double, pNotConfirmPayedPercent As Double, pNotConfirmNotPayedSum As Double, pNotConfirmNotPayedPercent As Double, pPlannedSum As Double)
        Dim sumPanel As New ClaimsPanelBottom()
        sumPanel.BackColor = pnlBodyBottom.BackColor
        sumPanel.Dock = DockStyle.Fill
        sumPanel.TotalSum = pTotalSum
        sumPanel.ConfirmPayedSum = pConfirmPayedSum
        sumPanel.ConfirmPayedPercent = pConfirmPayedPercent
        sumPanel.ConfirmNotPayedSum = pConfirmNotPayedSum
        sumPanel.ConfirmNotPayedPercent = pConfirmNotPayedPercent
        sumPanel.NotConfirmPayedSum = pNotConfirmPayedSum
        sumPanel.NotConfirmPayedPercent = pNotConfirmPayedPercent
        sumPanel.NotConfirmNotPayedSum = pNotConfirmNotPayedSum
        sumPanel.NotConfirmNotPayedPercent = pNotConfirmNotPayedPercent
        sumPanel.PlannedSum = pPlannedSum
        ' This copies the current group titles, so its text reflects the totals that GroupAdded
        ' wrote into them.
        sumPanel.QueueSumsInfo = ViewUtils.GetCopyAllGroupText(Me.ContentViewGrid.Grid.Groups).Trim()
        sumPanel.HintsInfo = GetHintsText()
        ' Removing before adding keeps exactly one subscription to CreditorClaims.RegistryGridView.SendDatamartStatistic.
        RemoveHandler sumPanel.SumCopied, AddressOf CreditorClaims.RegistryGridView.SendDatamartStatistic
        AddHandler sumPanel.SumCopied, AddressOf CreditorClaims.RegistryGridView.SendDatamartStatistic
        pnlBodyBottom.AutoSize = True
        pnlBodyBottom.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Panel2.Margin = New Padding(10, 0, 0, 0)
        pnlBodyBottom.Controls.Add(sumPanel)
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Reading this always returns the shared RegistryClaimCurControllerInstance; a value assigned
    ''' through the setter only reaches the base class.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return CreditorClaimController.RegistryClaimCurControllerInstance
        End Get
        Set(pController As IController)
            MyBase.Controller = pController
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new CreditorClaimViewState bound to this view; nothing is cached here.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New CreditorClaimViewState(Me)
        End Get
    End Property

    ''' <summary>
    ''' The CType throws if State is not a CreditorClaimViewState.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(Me.State, CreditorClaimViewState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
        Get
            Return _columnsInfo
        End Get
    End Property

    ''' <summary>
    ''' Grouping is by _queueString, so at creation a group title is a _queueString value, which
    ''' GetCurQueryRows relies on.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "RegistryClaimCur grid"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
        Get
            Return _groupsInfo
        End Get
    End Property

    Private ReadOnly Property GetRegistryClaimCurViewState As CreditorClaimViewState
        Get
            Return CType(Me.State, CreditorClaimViewState)
        End Get
    End Property

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The base setup runs first, so the grid exists before its events are subscribed.
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()
        AddHandler Me.ContentViewGrid.Grid.GroupingUpdated, AddressOf OnGroupingUpdated
        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf AddingDataRow
        AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf GroupAdded
        ' Hands this view's state to the shared controller; the cast requires that controller to
        ' be a CreditorClaimController.
        CType(Me.Controller, CreditorClaimController).ClaimGrid = Me.GetRegistryClaimCurViewState
    End Sub

    Public Overrides Sub LoadInterface(pFirstRequest As Boolean)

        MyBase.LoadInterface(pFirstRequest)
        Me.SuspendLayout()

        ' Unlike the confirmed columns below, "_name" and "claim_sum" are not null-checked, so
        ' these columns must exist in the grid.
        Me.ContentViewGrid.Grid.Columns("_name").CellViewer = New ClaimImageRow

        'Подстановка функций для форматирования сумм
        Me.ContentViewGrid.Grid.Columns("claim_sum").CellViewer = New AlignedTextRow
        Dim col As Column = Me.ContentViewGrid.Grid.Columns("_confirmed_sum_paid")
        If col IsNot Nothing Then
            col.CellViewer = New AlignedTextRow
        End If
        col = Me.ContentViewGrid.Grid.Columns("_confirmed_paid_percent")
        If col IsNot Nothing Then
            col.CellViewer = New AlignedTextRow
        End If
        col = Me.ContentViewGrid.Grid.Columns("_confirmed_sum_rest")
        If col IsNot Nothing Then
            col.CellViewer = New AlignedTextRow
        End If
        col = Me.ContentViewGrid.Grid.Columns("_confirmed_rest_percent")
        If col IsNot Nothing Then
            col.CellViewer = New AlignedTextRow
        End If

        ' This must stay after MyBase.LoadInterface, because the summary reads the grid's group
        ' titles.
        UpdateTotals()

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Builds the legend for the "*" column; the middle entry is included only when the procedure
    ''' check passes.
    ''' </summary>
    Private Function GetHintsText() As String
        Dim hints As String = "* Р - имеется связанный расход"
        If GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(Me.AMAState.ProcedureID) Then
            hints &= ", З - расход на залоговое имущество"
        End If
        hints &= ", Н - не учитывается в массовом погашении"
        Return hints
    End Function

    ''' <summary>
    ''' After every regrouping, this reassigns QueueOrderComparer to the group column so queue
    ''' groups are sorted by that comparer.
    ''' </summary>
    Private Sub OnGroupingUpdated(ByVal sender As Object, ByVal e As EventArgs)
        Me.ContentViewGrid.Grid.Columns(Me.DefaultGroupColumn).DataComparer = New CreditorClaims.RegistryGridView.QueueOrderComparer
    End Sub

    ''' <summary>
    ''' Claims dated after today get italic 12-point Segoe UI, and all others get regular 12-point
    ''' Segoe UI.
    ''' </summary>
    Private Sub OnChangeRowFont(ByVal pRow As Xceed.Grid.DataRow)

        Dim oRow As CellRow = DirectCast(pRow, CellRow)
        Dim dClaimDate As Date = CDate(oRow.Cells("claim_date").Value)
        If dClaimDate > Date.Today Then
            Dim fntNew As New Font("Segoe UI", 12, FontStyle.Italic)
            pRow.Font = fntNew
        Else
            Dim fntNew As New Font("Segoe UI", 12, FontStyle.Regular)
            pRow.Font = fntNew
        End If
    End Sub

    Private Sub AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        ' Looks up the source row by the grid row's index, which assumes grid and table positions
        ' match.
        Dim row As CreditorRegistryDS.CreditorClaimRow = DirectCast(Me.ContentViewGrid.Grid.DataSource.Rows(e.DataRow.Index), CreditorRegistryDS.CreditorClaimRow)
        'Перекраска строк Испр. 2
        If Not row.Isclaim_dateNull AndAlso row.claim_date > Date.Today Then
            ' A future claim is always gray; otherwise the row is black only when include is True,
            ' and gray when include is False.
            e.DataRow.ForeColor = Palette.MidGray
        Else
            e.DataRow.ForeColor = CType(IIf(row.include = True, Color.Black, Palette.MidGray), Color)
        End If
        OnChangeRowFont(e.DataRow)
    End Sub

    ''' <summary>
    ''' Stores the collapsed flag of every group, not only the one that changed, in ExpansionStates
    ''' keyed by the group's current title.
    ''' </summary>
    Private Sub GroupCollapsed(ByVal sender As Object, ByVal e As EventArgs)
        For Each gr As Xceed.Grid.GroupBase In Me.ContentViewGrid.Grid.Groups
            Dim oG As CustomGroupManagerRow = DirectCast(gr.HeaderRows(0), CustomGroupManagerRow)
            If Me.ExpansionStates.ContainsKey(oG.Title) Then
                Me.ExpansionStates(oG.Title) = gr.Collapsed
            Else
                Me.ExpansionStates.Add(oG.Title, gr.Collapsed)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces the queue title of a newly added group with that queue's totals; a group whose
    ''' title matches no cached row is left unchanged.
    ''' </summary>
    Private Sub GroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
        Dim cur_query_rows As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = GetCurQueryRows(e.Group.Title)
        If cur_query_rows.Any() Then
            Dim first As CreditorRegistryDS.CreditorClaimRow = cur_query_rows.First()
            Dim queueName = StringUtils.CreditorQueueName2(first._queue, first._part, False, Padezh.Nominative)
            Dim current_date As Date = Date.Today
            Dim sum As Decimal = 0
            Dim sum_paid As Decimal = 0
            Dim not_confirmed_sum As Decimal = 0
            ' Example: rows of 2000 in the past with 500 confirmed paid, plus 300 dated in the
            ' future, give 25% paid, 1500 (75%) unpaid, and a Title3 of "+ 300 … запланировано".
            For Each cr In cur_query_rows
                If cr.claim_date <= current_date Then
                    sum = sum + cr.claim_sum
                    sum_paid = sum_paid + cr._confirmed_sum_paid
                Else
                    not_confirmed_sum = not_confirmed_sum + cr.claim_sum
                End If
            Next
            Dim suma_percent = If(sum_paid = 0 OrElse sum = 0, 0, sum_paid / sum * 100)
            Dim sum_not_paid = sum - sum_paid
            Dim sum_not_paid_percent = If(sum_not_paid = 0 OrElse sum = 0, 0, sum_not_paid / sum * 100)

            e.Group.Title = $"{queueName} - итого: {sum.ToString("n")} руб., погашено {sum_paid.ToString("n")} руб. ({StringUtils.GetPercentString(suma_percent)}), не погашено {sum_not_paid.ToString("n")} руб. ({StringUtils.GetPercentString(sum_not_paid_percent)}) "
            Dim cGR = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)
            ' Every group added here subscribes GroupCollapsed, which then refreshes the states of
            ' all groups.
            AddHandler cGR.ParentGroup.CollapsedChanged, AddressOf GroupCollapsed
            Dim strToShow As String = ""
            ' Title3 stays empty when the queue has no future-dated claims.
            If not_confirmed_sum > 0 Then strToShow = $"+ {not_confirmed_sum.ToString("n")} руб. запланировано"
            cGR.Title3 = strToShow
            cGR.ForeColorTitle3 = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Returns a lazy filter over DataCache, so DataCache must already be loaded; each enumeration
    ''' re-runs the filter.
    ''' </summary>
    Private Function GetCurQueryRows(title As String) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        Return Me.GetRegistryClaimCurViewState.DataCache.Where(Function(row) row._queueString = title)
    End Function

#End Region

End Class
End Namespace
