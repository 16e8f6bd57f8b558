' Shows the current creditors registry as a grid grouped by queue, with a totals panel beneath it.
' LoadInterface runs the base load and then ComputeSumTotals. ComputeSumTotals sums the rows of
' the CreditorTable that RegistryCreditorCurViewState.DataSource filled and rebuilds the
' SumBreakdownPanel. While the grid groups, OnGroupAdded rewrites each queue group's title with
' that queue's sums, and OnGroupingUpdated installs QueueOrderComparer on the queue column. The
' controller comes from RegistryCreditorCurController's shared instance, not from the base class.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid

Namespace CreditorClaims

Public Class RegistryCreditorCurView
    Inherits RegistryGridView

    Public Const GridNameText As String = "RegistryCreditorCur grid"

    ''' <summary>
    ''' Default grid columns. The line-number column is sorted ascending by default, and the column
    ''' names match the fields that RegistryCreditorCurViewState fills in each row.
    ''' </summary>
    Private Shared ReadOnly _defaultColumns As ColumnInfo() = {
        New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.String, SortDirection.Ascending, 0),
        New ColumnInfo("_name", "Кредитор", 500, True, True),
        New ColumnInfo("_claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency),
        New ColumnInfo("confirmed_paid_sum", "Погашено, руб.", 100, True, False, GridColumnTypes.Currency),
        New ColumnInfo("confirmed_paid_percents", "Погашено, %", 60, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_queueString", "Очередь реестра", 100, True, False),
        New ColumnInfo("confirmed_rest_sum", "Не погашено, руб.", 100, True, False, GridColumnTypes.Currency),
        New ColumnInfo("confirmed_rest_percents", "Не погашено, %", 110, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_inn", "ИНН", 100, True, False)
    }

    Private Shared ReadOnly _defaultGroups As GroupingInfo() = {
        New GroupingInfo("Одним списком", "WithoutGroupingSettings")
    }


    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function ViewType() As Type
        Return GetType(RegistryCreditorCurView)
    End Function

    ''' <summary>
    ''' The getter ignores what the setter stores in the base class and returns the controller's
    ''' shared instance. It yields Nothing until a RegistryCreditorCurController has been
    ''' constructed.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return RegistryCreditorCurController.RegistryCreditorCurControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new state object bound to this view.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New RegistryCreditorCurViewState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' DirectCast throws if State is not a RegistryCreditorCurViewState.
            Return DirectCast(State, RegistryCreditorCurViewState)
        End Get
    End Property

    ''' <summary>
    ''' Requires the state's CreditorTable to be filled, which happens when its DataSource is read.
    ''' While the field is Nothing, the For Each below throws.
    ''' </summary>
    Public Sub ComputeSumTotals()
        Dim creditorTable As CreditorSectionDataSet.CurCreditorSectionDataTable = GetRegistryCreditorCurViewState.CreditorTable
        Dim _sum_TotalSum As Decimal = 0
        Dim _sum_planningClaimSum As Decimal = 0
        Dim _sum_paidSum As Decimal = 0
        Dim _sum_confirmedPaidSum As Decimal = 0
        Dim _sum_planningPaidSum As Decimal = 0
        Dim _sum_planningConfirmedPaidSum As Decimal = 0

        For Each pRow As CreditorSectionDataSet.CurCreditorSectionRow In creditorTable
            _sum_TotalSum += pRow._claim_sum
            _sum_planningClaimSum += pRow.planning_claim_sum
            _sum_paidSum += pRow._paid_sum
            _sum_confirmedPaidSum += pRow.confirmed_paid_sum
            _sum_planningPaidSum += pRow.planning_paid_sum
            _sum_planningConfirmedPaidSum += pRow.planning_confirmed_paid_sum
        Next

        ' Percentages are rounded to two places and fall back to 0 when the total is zero. For
        ' example, a total of 1000 with 250 confirmed paid gives 25.00 % paid, 750 unpaid and
        ' 75.00 % unpaid. A zero total shows 0 % paid and 100 % unpaid.
        Dim by_confirmedPaidPercent As Decimal = If(_sum_TotalSum <> 0, Math.Round(_sum_confirmedPaidSum / _sum_TotalSum * 100, 2), 0)
        Dim by_confirmedNotPaidSum As Decimal = _sum_TotalSum - _sum_confirmedPaidSum
        Dim by_confirmedNotPaidPercent As Decimal = 100 - by_confirmedPaidPercent
        ' The same split is repeated for _paid_sum, which the panel shows in its NotConfirm
        ' fields.
        Dim by_paidPercent As Decimal = If(_sum_TotalSum <> 0, Math.Round(_sum_paidSum / _sum_TotalSum * 100, 2), 0)
        Dim by_NotPaidSum As Decimal = _sum_TotalSum - _sum_paidSum
        Dim by_NotPaidPercent As Decimal = 100 - by_paidPercent

        ' The Decimal sums widen to Double at this call.
        Me.ShowTotalsPanel(_sum_TotalSum, _sum_confirmedPaidSum, by_confirmedPaidPercent, by_confirmedNotPaidSum, by_confirmedNotPaidPercent, _sum_paidSum, by_paidPercent, by_NotPaidSum, by_NotPaidPercent, _sum_planningClaimSum)
    End Sub

    ''' <summary>
    ''' Builds a fresh SumBreakdownPanel on every call and removes any earlier one, so repeated
    ''' loads never stack panels.
    ''' </summary>
    Public Sub ShowTotalsPanel(ByVal totalSum As Double, ByVal _sum_paid_sum_confirmed As Double, ByVal percent_paids_sum_confirmed As Double,
                               ByVal _sum_rest_sum_confirmed As Double, ByVal percent_paids_rest_confirmed As Double, ByVal _sum_paid_sum As Double,
                               ByVal percents_paids_sum As Double, ByVal _sum_paids_rest As Double, ByVal percents_rest_sum As Double,
                               ByVal _sumPlanning As Double)
        Dim totalsPanel As New SumBreakdownPanel
        totalsPanel.BackColor = Me.pnlBodyBottom.BackColor
        totalsPanel.Dock = DockStyle.Fill
        totalsPanel.TotalSum = totalSum
        totalsPanel.ConfirmPayedSum = _sum_paid_sum_confirmed
        totalsPanel.ConfirmPayedPercent = percent_paids_sum_confirmed
        totalsPanel.ConfirmNotPayedSum = _sum_rest_sum_confirmed
        totalsPanel.ConfirmNotPayedPercent = percent_paids_rest_confirmed
        totalsPanel.NotConfirmPayedSum = _sum_paid_sum
        totalsPanel.NotConfirmPayedPercent = percents_paids_sum
        totalsPanel.NotConfirmNotPayedSum = _sum_paids_rest
        totalsPanel.NotConfirmNotPayedPercent = percents_rest_sum
        totalsPanel.PlannedSum = _sumPlanning
        ' Takes the text of the grid's current group titles, so it reflects whatever OnGroupAdded
        ' last wrote into them.
        totalsPanel.QueueSumsInfo = ViewUtils.GetCopyAllGroupText(ContentViewGrid.Grid.Groups).Trim()
        ' Removing before adding keeps a single subscription. VB delegates for the same method and
        ' target compare equal, so RemoveHandler with a new delegate detaches the existing one.
        RemoveHandler totalsPanel.SumCopied, New System.Action(AddressOf Me.SendDatamartStatistic)
        AddHandler totalsPanel.SumCopied, New System.Action(AddressOf Me.SendDatamartStatistic)
        Me.pnlBodyBottom.AutoSize = True
        pnlBodyBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel2.Margin = New Padding(10, 0, 0, 0)
        ' ToList copies the old panels first, so the Controls collection is not changed while it
        ' is being enumerated. Each old panel is unsubscribed and disposed before the new one is
        ' added.
        For Each oldPanel As SumBreakdownPanel In Me.pnlBodyBottom.Controls.OfType(Of SumBreakdownPanel)().ToList()
            RemoveHandler oldPanel.SumCopied, New System.Action(AddressOf Me.SendDatamartStatistic)
            Me.pnlBodyBottom.Controls.Remove(oldPanel)
            oldPanel.Dispose()
        Next
        Me.pnlBodyBottom.Controls.Add(totalsPanel)
    End Sub

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return _defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return GridNameText
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As IList
        Get
            Return _defaultGroups
        End Get
    End Property

    Private ReadOnly Property GetRegistryCreditorCurViewState() As RegistryCreditorCurViewState
        Get
            Return CType(State, RegistryCreditorCurViewState)
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()
        'группировки
        AddHandler Me.ContentViewGrid.Grid.GroupingUpdated, AddressOf Me.OnGroupingUpdated
        AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf Me.OnGroupAdded
    End Sub


    Public Overrides Sub LoadInterface(ByVal reload As Boolean)
        MyBase.LoadInterface(reload)
        ' Totals are recomputed after the base load on every call, including reloads.
        Me.ComputeSumTotals()

        Me.SetCellViewer("_claim_sum")
        Me.SetCellViewer("confirmed_paid_percents")
        Me.SetCellViewer("confirmed_paid_sum")
        Me.SetCellViewer("confirmed_rest_sum")
        Me.SetCellViewer("confirmed_rest_percents")
    End Sub

    Private Sub SetCellViewer(ByVal columnName As String)
        ' Columns missing from the grid are skipped rather than throwing.
        If ContentViewGrid.Grid.Columns(columnName) IsNot Nothing Then
            Me.ContentViewGrid.Grid.Columns(columnName).CellViewer = New CenteredCellViewer
        End If
    End Sub

    Private Sub OnGroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
        ' Groups are matched to rows by title, which at this point is a _queueString value such as
        ' "2 очередь". A title that matches no row leaves the group unchanged.
        Dim queueRows = Me.GetRowsByQueue(e.Group.Title)

        If queueRows.Any Then
            Dim dRow As CreditorSectionDataSet.CurCreditorSectionRow = queueRows.First
            Dim periodDate As Date = Date.Today
            Dim queueTitle As String = dRow._queueString
            Dim _sum_planningClaimSum As Decimal = 0
            Dim _sum_rest_confirmed As Decimal = 0
            Dim _sum_TotalSumConfirmed As Decimal = 0
            For Each pRow As CreditorSectionDataSet.CurCreditorSectionRow In queueRows
                _sum_TotalSumConfirmed += pRow._claim_sum
                ' The paid amount shown for a queue is confirmed_paid_sum minus
                ' planning_confirmed_paid_sum, summed over its rows.
                _sum_rest_confirmed += (pRow.confirmed_paid_sum - pRow.planning_confirmed_paid_sum)

                _sum_planningClaimSum += pRow.planning_claim_sum
            Next

            ' The percent is not rounded here; GetPercentString formats it. A total of 500 with
            ' 100 paid gives 20 % paid, 400 unpaid and 80 % unpaid; a zero total gives 0 % and 100
            ' %.
            Dim paidPercent As Decimal = If(_sum_TotalSumConfirmed = 0, 0, _sum_rest_confirmed / _sum_TotalSumConfirmed * 100)
            Dim PplanningSumNotConfirmed As Decimal = _sum_TotalSumConfirmed - _sum_rest_confirmed
            Dim _sum_restPercents As Decimal = 100 - paidPercent
            e.Group.Title = $"{queueTitle} - итого: {_sum_TotalSumConfirmed.ToString("n")} руб., погашено {_sum_rest_confirmed.ToString("n")} руб. ({StringUtils.GetPercentString(paidPercent)}), не погашено {PplanningSumNotConfirmed.ToString("n")} руб. ({StringUtils.GetPercentString(_sum_restPercents)}) "

            ' Assumes the group's first header row is a CustomGroupManagerRow. The planned amount
            ' goes into its third title in gray and is left blank when zero or negative.
            Dim headerRow As CustomGroupManagerRow = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)
            headerRow.Title3 = If((_sum_planningClaimSum <= 0), String.Empty, $"+ {_sum_planningClaimSum.ToString("n")} руб. запланировано")
            headerRow.ForeColorTitle3 = Color.Gray
        End If
    End Sub

    Private Function GetRowsByQueue(ByVal queueTitle As String) As IEnumerable(Of CreditorSectionDataSet.CurCreditorSectionRow)
        ' The Where filter is lazy, so the table is scanned again each time the result is
        ' enumerated (Any, First and the loop in OnGroupAdded).
        Return GetRegistryCreditorCurViewState.CreditorTable.Where(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) (row._queueString = queueTitle))
    End Function

    Private Sub OnGroupingUpdated(ByVal sender As Object, ByVal e As EventArgs)
        ' Reapplied after every grouping update, so the queue column compares group values with
        ' QueueOrderComparer.
        ContentViewGrid.Grid.Columns(DefaultGroupColumn).DataComparer = New QueueOrderComparer
    End Sub


    Private Class CenteredCellViewer
        Inherits ViewRowBase

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub Paint(ByVal e As GridPaintEventArgs, ByVal cell As Cell)
            ' Paints the cell value right-aligned through the base PaintString.
            MyBase.PaintString(e, cell, 0, Xceed.Grid.HorizontalAlignment.Right, 10, False, "")
        End Sub
    End Class
End Class
End Namespace
