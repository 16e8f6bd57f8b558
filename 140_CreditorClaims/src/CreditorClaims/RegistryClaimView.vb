' Shows creditor claims in a grid grouped by queue string, with a totals panel underneath.
' InitView hooks row and group events: each added row is greyed out or given a review label, and
' each new group's title is rewritten with the totals of the matching queue part. LoadInterface
' then makes sure the needed columns exist, assigns cell viewers and calls CalculateTotals, which
' sums the cached claims and hands the results to ShowSummary. Claim rows, queue items and the
' builder flag all come from the state object returned by GetRegistryClaimViewState.
Imports OBVEVO.Data.FO
Imports OBVEVO.Data.CreditorRegistryDS
Imports Xceed.Grid
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UI
Imports GARTARO.Filters
Imports GARTARO.Filters.Core


Namespace CreditorClaims
Public Class RegistryClaimView

#Region "Fields & Props"

    Public Const GridNameConst As String = "RegistryClaim grid"

    ''' <summary>
    ''' Default column layout; SetGroupView checks five of these names in the loaded settings and
    ''' falls back to this layout when one is missing.
    ''' </summary>
    Private Shared _ColumnsClaim As OBVEVO.Common.CS.UI.Grids.ColumnInfo() = _
  New OBVEVO.Common.CS.UI.Grids.ColumnInfo() { _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("claim_no", "№ требования", 50, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_have_group_id", "Совместное", 40, True, False, GridColumnTypes.Boolean), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_name", "Кредитор", 200, True, True), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(4, "_inn", "ИНН", 200, True, False, GridColumnTypes.String), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(5, "_ogrn", "ОГРН(ИП)", 200, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(6, "_bank_details", "Банковские реквизиты", 200, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("commitment", "Назначение", 150, True, True), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("include", "Вкл", 30, True, False, GridColumnTypes.Boolean), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("date_in", "Дата включения", 120, True, True, GridColumnTypes.ShortDate), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("__exclude", "Иск.", 30, True, False, GridColumnTypes.Boolean), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("exclude_date", "Дата исключения", 120, True, False, GridColumnTypes.ShortDate), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_creditor_no", "№ кредитора", 50, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_confirmed_sum_paid", "Погашено, руб.", 100, True, False, GridColumnTypes.Currency), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_confirmed_paid_percent", "Погашено, %", 110, True, False, GridColumnTypes.Currency), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_confirmed_sum_rest", "Не погашено, руб.", 90, True, False, GridColumnTypes.Currency), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_confirmed_rest_percent", "Не погашено, %", 110, True, False, GridColumnTypes.Currency), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("claim_date", "Дата возникновения", 80, True, False, GridColumnTypes.ShortDate), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("receipt_date", "Дата получения", 80, True, False, GridColumnTypes.ShortDate), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("note", "Отметки", 150, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("comment", "Примечание", 200, True, False), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(22, "about_receiving", "Получение", 70, True, True, GridColumnTypes.String), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(23, "_review_sent", "В суд", 70, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 23), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo(24, "about_inclusion", "Включение", 70, True, True, GridColumnTypes.String), _
    New OBVEVO.Common.CS.UI.Grids.ColumnInfo("_queueString", "Очередь реестра", 200, True, False)}

    ''' <summary>
    ''' Only one grouping choice is offered.
    ''' </summary>
    Private Shared _Groups As OBVEVO.Common.CS.UI.Grids.GroupingInfo() = _
    New GroupingInfo() { _
        New GroupingInfo("Одним списком", "WithoutGroupingSettings")}


#End Region

#Region "Properties"
    ''' <summary>
    ''' Reads always return the shared registry controller instance; a value given to the setter
    ''' goes to the base property, not to what this getter returns.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return ManagerProcedureForms.RegistryController.RegistryControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Every read builds a new state object bound to this view.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New CreditorClaimRegistry(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return State
        End Get
    End Property


    ''' <summary>
    ''' TryCast yields Nothing when State is another type; the methods below use the result without
    ''' a check, so they rely on State being a CreditorClaimRegistry.
    ''' </summary>
    Public ReadOnly Property GetRegistryClaimViewState() As CreditorClaimRegistry
        Get
            Return TryCast(State, CreditorClaimRegistry)
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return _ColumnsClaim
        End Get
    End Property

    ''' <summary>
    ''' GroupAdded looks up the claims whose queue string equals the group title.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_queueString"
        End Get
    End Property


    Public Overrides ReadOnly Property GridName() As String
        Get
            Return GridNameConst
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return _Groups
        End Get
    End Property
    Protected Overrides Sub InitView()

        MyBase.InitView()

        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf AddingRow
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf GroupAdded
    End Sub

    ''' <summary>
    ''' Columns are checked and viewers assigned before totals are computed, and CalculateTotals
    ''' reads the grid's groups for the summary text.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal diffId As Boolean)
        MyBase.LoadInterface(diffId)

        SetGroupView(diffId)
        CalculateTotals()

        Me.ResumeLayout()
    End Sub

    Private Sub SetGroupView(ByVal diffId As Boolean)


        ' If the saved grid settings lack any of these five columns, the default settings are
        ' restored and the base interface is loaded again so the viewers below find their columns.
        If ContentViewGrid.Grid.Columns("_have_group_id") Is Nothing _
    OrElse ContentViewGrid.Grid.Columns("_confirmed_sum_rest") Is Nothing _
    OrElse ContentViewGrid.Grid.Columns("_confirmed_paid_percent") Is Nothing _
    OrElse ContentViewGrid.Grid.Columns("_confirmed_rest_percent") Is Nothing _
    OrElse ContentViewGrid.Grid.Columns("comment") Is Nothing Then
            ContentViewState.CurrentGridSettings = DefaultGridSettings

            MyBase.LoadInterface(diffId)
        End If

        ' number_line, _name, claim_sum and comment are indexed directly; the remaining columns go
        ' through AddCellViewer, which skips an absent column.
        ContentViewGrid.Grid.Columns("number_line").CellViewer = New LinkedImageRowViewer

        ContentViewGrid.Grid.Columns("_name").CellViewer = New ClaimStatusRow

        ContentViewGrid.Grid.Columns("claim_sum").CellViewer = New CenteredTextRow

        ContentViewGrid.Grid.Columns("comment").CellViewer = New CenteredTextRow

        AddCellViewer("_confirmed_sum_paid", New CenteredTextRow)
        AddCellViewer("_confirmed_sum_rest", New CenteredTextRow)
        AddCellViewer("_confirmed_paid_percent", New CenteredTextRow)

        AddCellViewer("_confirmed_rest_percent", New CenteredTextRow)

        ' These three text columns are centred horizontally; the other CenteredTextRow viewers
        ' keep their default alignment.
        AddCellViewer("about_receiving", New CenteredTextRow With {.Alignment = Xceed.Grid.HorizontalAlignment.Center})
        AddCellViewer("_review_sent", New CenteredTextRow With {.Alignment = Xceed.Grid.HorizontalAlignment.Center})
        AddCellViewer("about_inclusion", New CenteredTextRow With {.Alignment = Xceed.Grid.HorizontalAlignment.Center})

    End Sub

    Private Sub AddCellViewer(ByVal columnName As String, ByVal viewer As Xceed.Grid.ICellViewer)


        Dim claimColumn As Xceed.Grid.Column = ContentViewGrid.Grid.Columns(columnName)
        If Not claimColumn Is Nothing Then
            claimColumn.CellViewer = viewer
        End If

    End Sub

    Private Sub AddingRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)

        ' The claim is read from the bound table at the grid row's index, so grid rows must follow
        ' the table's row order.
        Dim mpd As CreditorClaimRow = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index)


        ' Colour is reset to black first, then greyed when the claim is not included, is not its
        ' own root, is archived, has an exclusion date, or has status 1.
        e.DataRow.ForeColor = Color.Black
        If Not mpd.include OrElse (mpd.root_id <> mpd.claim_id) OrElse mpd.is_archive _
        OrElse Not mpd.Isexclude_dateNull OrElse (Not mpd.IsstatusNull AndAlso mpd.status = 1) Then
            e.DataRow.ForeColor = ThemeColors.GridLineColor
        End If

        ' review_sent values 1 and 2 get text labels written into the row's display field; other
        ' values leave that field unchanged.
        If Not mpd.Isreview_sentNull() Then
            If mpd.review_sent = 1 Then
                mpd._review_sent = "отзыв"
            ElseIf mpd.review_sent = 2 Then
                mpd._review_sent = "возражение"
            End If
        End If


    End Sub

    Private Sub GroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)


        ' The group title is matched against the queue strings of the cached claims, and the first
        ' match supplies the queue and part.
        Dim claimrow As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = GetClaimRow(CType(e.Group, Xceed.Grid.GroupBase).Title)

        If claimrow.Any Then
            Dim mar As CreditorRegistryDS.CreditorClaimRow = claimrow.First()

            Dim nameq As String = StringUtils.CreditorQueueName2(mar._queue, mar._part, GetRegistryClaimViewState.IsBuilder, OBVEVO.Domain.Declension.Padezh.Nominative)

            ' Without a matching part item the title is left as it was.
            Dim qi As PartItem = GetQueueItem(mar)
            If Not qi Is Nothing Then
                Dim joinSum As Decimal = qi.Sum
                Dim joinCancel As Decimal = qi.Cancel
                Dim joinPercent As Decimal = qi.Percent
                Dim rest As Decimal = joinSum - joinCancel
                ' The unpaid percent is 100 minus the paid percent, but a zero remainder forces 0:
                ' sum 1000, cancelled 250 and percent 25 give rest 750 and 75 percent, while sum
                ' 1000 and cancelled 1000 give rest 0 and 0 percent.
                Dim restpercent As Decimal = If(rest = 0, 0, 100 - joinPercent)

                CType(e.Group, Xceed.Grid.GroupBase).Title =
                    String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ",
                                 nameq, joinSum.ToString("n"), joinCancel.ToString("n"),
                                 StringUtils.GetPercentString(joinPercent), rest.ToString("n"),
                                 StringUtils.GetPercentString(restpercent))

            End If
        End If
    End Sub


    ''' <summary>
    ''' Maps the claim's queue and part to a part item. Queues 1, 2, 3, 10 and 50 look up their own
    ''' number with the claim's part, while 41 to 44 all use queue 4 with parts 11, 21, 30 plus part
    ''' and 40 plus part, so queue 43 part 2 reads part 32. Any other queue gives Nothing.
    ''' </summary>
    Private Function GetQueueItem(ByVal mar As CreditorClaimRow) As PartItem
        Select Case mar._queue
            Case 1, 2, 3, 10, 50
                Return GetQueueItem(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(qi) qi.Number = mar._queue), mar._part)
            Case 41
                Return GetQueueItem(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(qi) qi.Number = 4), 11)
            Case 42
                Return GetQueueItem(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(qi) qi.Number = 4), 21)
            Case 43
                Return GetQueueItem(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(qi) qi.Number = 4),
                                    CByte(30 + mar._part))
            Case 44
                Return GetQueueItem(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(qi) qi.Number = 4),
                                    CByte(40 + mar._part))
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the queue is missing or has no part with that number.
    ''' </summary>
    Private Function GetQueueItem(ByVal queue As QueueItem, ByVal partNumber As Byte) As PartItem
        If queue Is Nothing Then Return Nothing
        Return queue.Parts.FirstOrDefault(Function(pi) pi.Number = partNumber)
    End Function

    ''' <summary>
    ''' Filtered lazily, so the cache is scanned only when the result is enumerated.
    ''' </summary>
    Private Function GetClaimRow(ByVal queueString As String) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        Return GetRegistryClaimViewState.DataCache.Where(Function(mpr) mpr._queueString = queueString)
    End Function


    ''' <summary>
    ''' Totals cover only included root claims with no exclusion date, and a claim group is counted
    ''' once, through the first of its claims met in the cache.
    ''' </summary>
    Public Sub CalculateTotals()
        Dim doc = GetRegistryClaimViewState.DataCache
        Dim sum As Decimal
        Dim sumPayed As Decimal
        Dim sumRest As Decimal
        Dim sumPayedDavidByGoliaf As Decimal     'Сумма, которая погашена у кредиторов, у которых по требованиям что-то включено
        Dim sumRestGoliaf As Decimal

        Dim idProcessed As New System.Collections.Generic.List(Of Guid)

        For Each cc In doc
            If cc.include AndAlso cc.root_id = cc.claim_id AndAlso cc.Isexclude_dateNull Then
                If Not cc.Isclaim_group_idNull Then
                    If idProcessed.Contains(cc.claim_group_id) Then
                        Continue For
                    Else
                        idProcessed.Add(cc.claim_group_id)
                    End If
                End If

                ' A claim with status 1 adds its paid sum to the total instead of its claimed sum.
                If Not cc.IsstatusNull AndAlso cc.status = 1 Then
                    sum += cc._sum_paid
                Else
                    sum += cc.claim_sum
                End If

                ' Two paid totals run side by side, the confirmed paid sum and _sum_paid, and each
                ' is later compared with the same total.
                sumPayed += cc._confirmed_sum_paid
                sumPayedDavidByGoliaf += cc._sum_paid
            End If
        Next

        ' Percents are guarded against a zero total; a total of 1000 with 400 confirmed paid gives
        ' 40 percent paid and 600 left, which is 60 percent.
        Dim worker_confirmed_pay_percent As Double = CDbl(If(sum <> 0, sumPayed / sum * 100, 0))
        sumRest = sum - sumPayed
        Dim worker_confirmed_rest_percent As Double = CDbl(If(sum <> 0, sumRest / sum * 100, 0))
        ' The second pair also reports 0 when its paid sum or its remainder is zero.
        Dim old_confirmed_pay_percent As Double = CDbl(If(sumPayedDavidByGoliaf = 0 OrElse sum = 0, 0, sumPayedDavidByGoliaf / sum * 100))
        sumRestGoliaf = sum - sumPayedDavidByGoliaf
        Dim old_confirmed_rest_percent As Double = CDbl(If(sumRestGoliaf = 0 OrElse sum = 0, 0, sumRestGoliaf / sum * 100))

        Dim gti As String
        ' The grid's group texts are passed to the summary along with the sums.
        gti = OBVEVO.Common.ViewUtils.GetCopyAllGroupText(ContentViewGrid.Grid.Groups)
        ShowSummary(gti, sum, sumPayed, worker_confirmed_pay_percent, sumRest, worker_confirmed_rest_percent, sumPayedDavidByGoliaf, old_confirmed_pay_percent, sumRestGoliaf, old_confirmed_rest_percent)


    End Sub

    Public Sub ShowSummary(ByVal groupText As String, ByVal totalSum As Decimal, ByVal paidSum As Decimal,
                                     ByVal paidPercent As Double, ByVal restSum As Decimal, ByVal restPercent As Double,
                                     ByVal oldPaidSum As Decimal, ByVal oldPaidPercent As Double,
                                     ByVal oldRestSum As Decimal, ByVal oldRestPercent As Double)

        ' The existing controls are collected before clearing because Clear only detaches them;
        ' each is then disposed so replaced panels do not accumulate.
        Dim oldPanels As Control() = Me.pnlBodyBottom.Controls.Cast(Of Control)().ToArray()
        Me.pnlBodyBottom.Controls.Clear()
        For Each oldPanel As Control In oldPanels
            oldPanel.Dispose()
        Next
        Dim hd As New App.Summary.RegistryClaimsPanelBottom With {
            .Dock = DockStyle.Fill,
            .Padding = New Padding(5, 5, 5, 10)
        }
        hd.SetSums(groupText, totalSum, paidSum, paidPercent, restSum, restPercent, oldPaidSum, oldPaidPercent, oldRestSum, oldRestPercent)

        Me.pnlBodyBottom.Controls.Add(hd)

        ' The bottom area is sized to the new panel's preferred height.
        Me.pnlBodyBottom.Height = hd.PreferredSize.Height

    End Sub

#End Region

End Class
End Namespace
