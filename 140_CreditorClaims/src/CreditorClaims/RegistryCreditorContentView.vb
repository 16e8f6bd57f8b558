' Shows the creditor registry as a grid grouped by queue, with a totals panel underneath. The
' static column and group tables set the base grid's layout. InitView hooks the row-colouring and
' group-title events. LoadInterface assigns cell viewers and then calls ComputeTotalValues, which
' sums the cached claim table and passes the figures to ShowTotals to rebuild the bottom panel. As
' each group is added, its title is looked up in the cached registry rows to get a queue and part,
' and that part's totals from the view state's queue data replace the title.
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports Xceed.Grid
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.ViewUtils
Imports App.Summary

Namespace CreditorClaims
''' <summary>
''' RegistryCreditorContentView
''' </summary>
''' <remarks></remarks>
Partial Public Class RegistryCreditorContentView
    Inherits ClaimListView

    ''' <summary>
    ''' Returned by GridName as the key for this grid.
    ''' </summary>
    Public Const GridNameValue As String = "RegistryCreditor grid"
    ''' <summary>
    ''' Set of default grids columns
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared defaultColumnsList() As ColumnInfo = New ColumnInfo() _
    {
        New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
        New ColumnInfo("creditor_no", "№ кредитора", 50, True, False, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 1),
        New ColumnInfo("name_grid", "Кредитор", 500, True, True),
        New ColumnInfo("_claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency),
        New ColumnInfo("date_in", "Дата внесения", 120, True, True, GridColumnTypes.ShortDate),
        New ColumnInfo("_confirmed_sum_paid", "Погашено, руб.", 90, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_paid_percent", "Погашено, %", 60, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_sum_rest", "Не погашено, руб.", 90, True, False, GridColumnTypes.Currency),
        New ColumnInfo("_confirmed_rest_percent", "Не погашено, %", 110, True, False, GridColumnTypes.Currency),
        New ColumnInfo("note", "Отметки", 150, True, False),
        New ColumnInfo("_queueString", "Очередь реестра", 400, True, False),
        New ColumnInfo("_inn", "ИНН", 100, True, False)
        }

    ''' <summary>
    ''' Set of default grids groups
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared defaultGroupsList() As GroupingInfo = New GroupingInfo() _
    {
        New GroupingInfo("Одним списком", "WithoutGroupingSettings")
        }

    ''' <summary>
    ''' The getter ignores any value that was set and returns the controller singleton, which is the
    ''' instance most recently built by RegistryCreditorController's constructor or Initialize. The
    ''' setter only updates the base property.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return RegistryCreditorController.RegistryCreditorControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new CreditorRegistryView from this view on every read, whereas ContentViewState
    ''' casts the stored State.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New CreditorRegistryView(Me)
        End Get
    End Property

    ''' <summary>
    ''' State must hold a CreditorRegistryView or Nothing, or the cast throws InvalidCastException.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(State, CreditorRegistryView)
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the stored state. The totals and group-title code use it to reach
    ''' ClaimDataCache, DataCache, DataQueues and IsBuilder.
    ''' </summary>
    Public ReadOnly Property GetRegistryCreditorViewState() As CreditorRegistryView
        Get
            Return CType(State, CreditorRegistryView)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return defaultColumnsList
        End Get
    End Property

    ''' <summary>
    ''' Rows are grouped by their queue string by default. ContentViewGrid_GroupAdded finds rows
    ''' only when a group title equals a row's _queueString.
    ''' </summary>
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

    Public Overrides ReadOnly Property DefaultGroups() As IList
        Get
            Return defaultGroupsList
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()
        ' Colours each data row as the grid adds it.
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf Me.ContentViewGrid_ControlAddingDataRow

        ' Реализовать возможность объединения и разъединения кредиторов
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf ContentViewGrid_GroupAdded
    End Sub

    Public Overrides Sub LoadInterface(ByVal isLoadFromDefaultOnEmpty As Boolean)
        ' Viewers are assigned after the base load so they apply to the loaded columns. name_grid,
        ' _claim_sum, _confirmed_paid_percent and _confirmed_sum_paid are looked up without a
        ' check, while the two rest columns get a viewer only if the layout contains them.
        MyBase.LoadInterface(isLoadFromDefaultOnEmpty)
        ContentViewGrid.Grid.Columns.Item("name_grid").CellViewer = New RegistryRowImageProvider
        ContentViewGrid.Grid.Columns.Item("_claim_sum").CellViewer = New CenteredTextRow
        ContentViewGrid.Grid.Columns.Item("_confirmed_paid_percent").CellViewer = New CenteredTextRow
        ContentViewGrid.Grid.Columns.Item("_confirmed_sum_paid").CellViewer = New CenteredTextRow
        Dim sumColumn As Xceed.Grid.Column = ContentViewGrid.Grid.Columns.Item("_confirmed_sum_rest")
        If sumColumn IsNot Nothing Then
            sumColumn.CellViewer = New CenteredTextRow
        End If
        Dim percentColumn As Xceed.Grid.Column = ContentViewGrid.Grid.Columns.Item("_confirmed_rest_percent")
        If percentColumn IsNot Nothing Then
            percentColumn.CellViewer = New CenteredTextRow
        End If
        ' Runs last so the totals caption reflects the groups the grid now has.
        ComputeTotalValues()
    End Sub

    ''' <summary>
    ''' Counts a claim row only when include is set, the row is its own root (root_id equals
    ''' claim_id) and exclude_date is null. Rows sharing a claim_group_id are counted once, by the
    ''' first such row met. For status 1 rows, sumClaim adds _sum_paid instead of claim_sum. sumPaid
    ''' gathers _confirmed_sum_paid, and _sum_paid gathers the unconfirmed paid amount of every
    ''' counted row.
    ''' </summary>
    Public Sub ComputeTotalValues()
        Dim claimDataTable As CreditorRegistryDS.CreditorClaimDataTable = Me.GetRegistryCreditorViewState.ClaimDataCache
        Dim sumClaim As Decimal = 0
        Dim sumPaid As Decimal = 0

        Dim _sum_paid As Decimal = 0

        ' Claim groups already counted, so that a shared amount enters the totals once.
        Dim groupedClaimGroupIds As New List(Of Guid)
        For Each row In claimDataTable
            If row.include AndAlso row.root_id = row.claim_id AndAlso row.Isexclude_dateNull() Then
                If Not row.Isclaim_group_idNull Then
                    ''Если по этим требованиям был rest_sum то не надо их включать в общую сумму требований и уже погашено т.к. уже включены вместе с суммой
                    ''требований другого кредитора
                    If groupedClaimGroupIds.Contains(row.claim_group_id) Then
                        Continue For
                    Else
                        groupedClaimGroupIds.Add(row.claim_group_id)
                    End If
                End If

                If Not row.IsstatusNull AndAlso row.status = 1 Then ''если это строка прогашения
                    sumClaim += row._sum_paid
                Else
                    sumClaim += row.claim_sum
                End If
                sumPaid += row._confirmed_sum_paid

                _sum_paid += row._sum_paid
            End If
        Next

        '' дополнительная проверка перед делением и заполнением процентов
        Dim confirmed_paid_percent As Double = CDbl(If(sumClaim <> 0, sumPaid / sumClaim * 100, 0))
        ' With sumClaim 1000 and sumPaid 250, the confirmed percent is 25, the confirmed rest is
        ' 750 and the rest percent is 75. Both percents are 0 when sumClaim is 0, so an empty or
        ' fully excluded table shows zeros instead of dividing by zero.
        Dim confirmed_sum_rest As Decimal = sumClaim - sumPaid
        Dim confirmed_rest_percent As Double = CDbl(If(sumClaim <> 0, confirmed_sum_rest / sumClaim * 100, 0))
        ' These two percents use the unconfirmed _sum_paid. With 400 of 1000 they are 40 and 60.
        ' Each is forced to 0 when its own numerator or sumClaim is 0, so a fully paid 1000 shows
        ' 100 and 0.
        Dim paid_percent As Double = CDbl(If(_sum_paid = 0 OrElse sumClaim = 0, 0, _sum_paid / sumClaim * 100))
        Dim calc_rest_sum As Decimal = sumClaim - _sum_paid
        Dim rest_percent As Double = CDbl(If(calc_rest_sum = 0 OrElse sumClaim = 0, 0, calc_rest_sum / sumClaim * 100))

        ' The caption comes from GetCopyAllGroupText over the grid's current groups.
        Dim copyAllGroupText As String = GetCopyAllGroupText(ContentViewGrid.Grid.Groups)
        ShowTotals(copyAllGroupText, sumClaim,
                        sumPaid, confirmed_paid_percent, confirmed_sum_rest, confirmed_rest_percent,
                        _sum_paid, paid_percent, calc_rest_sum, rest_percent)
    End Sub

    ''' <summary>
    ''' Replaces the whole contents of pnlBodyBottom with a new RegistryClaimsPanelBottom filled
    ''' with the given sums. Every call disposes the previous panel, so repeated recalculation does
    ''' not pile up controls.
    ''' </summary>
    Public Sub ShowTotals(ByVal groupText As String, ByVal claimSum As Decimal,
                          ByVal confirmedPaid As Decimal, ByVal confirmedPaidPercent As Double,
                          ByVal confirmedRest As Decimal, ByVal confirmedRestPercent As Double,
                          ByVal paid As Decimal, ByVal paidPercent As Double,
                          ByVal rest As Decimal, ByVal restPercent As Double)
        ' The controls are copied to an array before Clear so they can still be disposed after the
        ' collection is emptied.
        Dim oldControls(pnlBodyBottom.Controls.Count - 1) As System.Windows.Forms.Control
        pnlBodyBottom.Controls.CopyTo(oldControls, 0)
        pnlBodyBottom.Controls.Clear()
        For Each oldControl As System.Windows.Forms.Control In oldControls
            oldControl.Dispose()
        Next
        Dim summaryPanel As New RegistryClaimsPanelBottom() With {.Dock = DockStyle.Fill, .Padding = New System.Windows.Forms.Padding(5, 5, 5, 10)}
        summaryPanel.SetSums(groupText, claimSum, confirmedPaid, confirmedPaidPercent, confirmedRest, confirmedRestPercent, paid, paidPercent, rest, restPercent)
        pnlBodyBottom.Controls.Add(summaryPanel)
        ' The bottom area takes the new panel's preferred height, so it grows or shrinks with the
        ' summary content.
        pnlBodyBottom.Height = summaryPanel.PreferredSize.Height
    End Sub

    ''' <summary>
    ''' Finds the bound CreditorRegistryRow by the grid row's index in the DataSource table, so grid
    ''' rows must follow the table's row order. Rows with _registry_state 0 are drawn black and all
    ''' others in the theme grid line colour.
    ''' </summary>
    Private Sub ContentViewGrid_ControlAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        Dim dataRowGlobal As CreditorRegistryDS.CreditorRegistryRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), CreditorRegistryDS.CreditorRegistryRow)
        With e.DataRow
            'Дочерние строки от основных - черные, по основным табл.окрашивается в зависимости от очереди и части
            .ForeColor = IIf(dataRowGlobal._registry_state = 0, Color.Black, ThemeColors.GridLineColor)
        End With
    End Sub
    ''' <summary>
    ''' The title is treated as a queue string, and the first cached row with that string supplies
    ''' the queue and part. If a total exists for that queue part, the title becomes the queue name
    ''' followed by the total, repaid and unpaid amounts with percents. For example, Sum 1000,
    ''' Cancel 300 and Percent 30 give unpaid 700 at 70%. Groups with no matching row or total keep
    ''' their title.
    ''' </summary>
    Private Sub ContentViewGrid_GroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
        Dim queuesOfTheGroup As IEnumerable(Of CreditorRegistryDS.CreditorRegistryRow) = FindRowsOfTheGroup(e.Group.Title)
        If queuesOfTheGroup.Any() Then
            Dim g As CreditorRegistryDS.CreditorRegistryRow = queuesOfTheGroup.First()
            Dim queueStr As String = StringUtils.CreditorQueueName2(g.queue, g.part, Me.GetRegistryCreditorViewState.IsBuilder, OBVEVO.Domain.Declension.Padezh.Nominative)
            Dim total As PartItem = FindGroupTotalItem(g)
            If total IsNot Nothing Then
                Dim vsum As Decimal = CDec(total.Sum)
                Dim vcanc As Decimal = CDec(total.Cancel)
                Dim vper As Decimal = CDec(total.Percent)
                Dim vcom As Decimal = vsum - vcanc
                ' The unpaid percent is the complement of the stored Percent, not recomputed from
                ' the sums. It is 0 when Sum equals Cancel.
                Dim compercent As Decimal = If(vcom = 0, 0, 100 - vper)
                e.Group.Title = String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ",
                                                            queueStr,
                                                            vsum.ToString("n"),
                                                            vcanc.ToString("n"),
                                                            StringUtils.GetPercentString(vper),
                                                            vcom.ToString("n"),
                                                            StringUtils.GetPercentString(compercent))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Queues 1, 2, 3, 10 and 50 look up the same queue number and the row's part. Codes 41 to 44
    ''' all read queue 4, using parts 11, 21, 30 plus the part, and 40 plus the part. For example,
    ''' queue 43 with part 2 reads part 32 of queue 4. Any other queue gives Nothing.
    ''' </summary>
    Private Function FindGroupTotalItem(ByVal queueInfo As CreditorRegistryDS.CreditorRegistryRow) As PartItem
        Select Case queueInfo.queue
            Case 1, 2, 3, 10, 50
                Return FindPart(Me.GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(q As QueueItem) q.Number = queueInfo.queue), queueInfo.part)
            Case 41
                Return FindPart(Me.GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(q As QueueItem) q.Number = 4), 11) '''' 3 очередь внутренние требования
            Case 42
                Return FindPart(Me.GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(q As QueueItem) q.Number = 4), 21) '''' 4 очередь внутренние требования
            Case 43
                Return FindPart(Me.GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(q As QueueItem) q.Number = 4), 30 + queueInfo.part)
            Case 44
                Return FindPart(Me.GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(q As QueueItem) q.Number = 4), 40 + queueInfo.part)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing when the queue is missing or has no part with that number. The first match
    ''' wins.
    ''' </summary>
    Private Function FindPart(ByVal queue As QueueItem, ByVal sPart As Byte) As PartItem
        Return If(queue Is Nothing, Nothing, queue.Parts.FirstOrDefault(Function(p As PartItem) p.Number = sPart))
    End Function

    ''' <summary>
    ''' Ищем основные строки очереди
    ''' </summary>
    ''' <param name="descendant_id">очередь и часть кредитора</param>
    ''' <returns>Основные строки</returns>
    ''' <remarks></remarks>
    Private Function FindRowsOfTheGroup(ByVal descendant_id As String) As IEnumerable(Of CreditorRegistryDS.CreditorRegistryRow)
        ' Where is deferred, so the caller's Any and First each enumerate DataCache again.
        Return Me.GetRegistryCreditorViewState.DataCache.Where(Function(r As CreditorRegistryDS.CreditorRegistryRow) r._queueString = descendant_id)
    End Function

End Class
End Namespace
