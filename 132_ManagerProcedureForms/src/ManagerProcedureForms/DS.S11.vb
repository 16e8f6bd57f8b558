' Produces the creditor claim registry grid for the current procedure. The DataSource getter takes
' the active filter and removes the queue and part conditions from its WHERE text and parameters,
' keeping their values to pass to ClaimWorkflow.LoadCreditorClaims. It then marks EFRSB demand
' status, tags rows with is_claim_statement and appends rows for statements not yet considered.
' Reading DataSource also sets DataCache, IsBuilder and DataQueues, so callers must read it before
' relying on them. BlocksFilters groups predefined and user filters into blocks for display.
Imports AMA.UI
Imports OBVEVO.Data.FO
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core
Imports OBVEVO.Data.CreditorRegistryDS
Imports FOHelper = OBVEVO.Data.FO.FOHelper
Imports GARTARO.BackgroundTasks
Imports OBVEVO.Data
Imports GARTARO.CreditorRegistry.Models
Imports GARTARO.CreditorRegistry.Controllers

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Grid view state that also exposes queue items. The setter is protected, so only derived
    ''' classes fill DataQueues; CreditorClaimRegistryView does so on each read of DataSource.
    ''' </summary>
    Public Class RegistryQueueBase
        Inherits GridViewState

        Public Sub New(view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub
        Private _DataQueues As QueueItem()
        Public Property DataQueues As QueueItem()
            Get
                Return _DataQueues
            End Get
            Protected Set(value As QueueItem())
                _DataQueues = value
            End Set
        End Property
    End Class

    Public Class CreditorClaimRegistryView
        Inherits RegistryQueueBase
        Public Sub New(view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub
        ''' <summary>
        ''' Assigned on each read of DataSource and refers to the claim table that DataSource
        ''' returns.
        ''' </summary>
        Private _DataCache As CreditorRegistryDS.CreditorClaimDataTable
        Public Property DataCache As CreditorRegistryDS.CreditorClaimDataTable
            Get
                Return _DataCache
            End Get
            Set(value As CreditorRegistryDS.CreditorClaimDataTable)
                _DataCache = value
            End Set
        End Property

        ''' <summary>
        ''' Refreshed during DataSource only when a debtor ID is set; otherwise it keeps its
        ''' previous value, which then drives BuildQueueItems.
        ''' </summary>
        Public Property IsBuilder As Boolean

        Public Overrides ReadOnly Property DataSource As System.Data.DataTable
            Get
                CheckFirstLoading()
                Dim ds As New CreditorRegistryDS

                ' Both stay 0 when the filter has no queue or part parameter, and 0 is what
                ' LoadCreditorClaims then receives.
                Dim queue As Byte = 0
                Dim part As Byte = 0
                Dim filter As New NamedFilterParams(CurrentFilter.First, CurrentFilter.Second, " WHERE ")
                With filter
                    ' Queue and part go to LoadCreditorClaims as arguments, not as SQL. Example:
                    ' "WHERE Registry.filter_queue = @p1 and Registry.filter_part = @p2 and x =
                    ' @p3" becomes "WHERE  and  and x = @p3", then "WHERE  AND x = @p3", and
                    ' finally "WHERE x = @p3".
                    .FilterWhere = System.Text.RegularExpressions.Regex.Replace(.FilterWhere, "Registry.filter_queue = @\w+", "")
                    .FilterWhere = System.Text.RegularExpressions.Regex.Replace(.FilterWhere, "Registry.filter_part = @\w+", "")
                    ' This collapses the run of "and"/"AND" connectives that stripping the queue and
                    ' part conditions can leave behind into a single AND, and drops it where it
                    ' follows WHERE directly.
                    .FilterWhere = System.Text.RegularExpressions.Regex.Replace(.FilterWhere, "(and|AND)( +(and|AND))+", "AND")
                    .FilterWhere = System.Text.RegularExpressions.Regex.Replace(.FilterWhere, "WHERE +AND ", "WHERE ")
                    ' оставляем только те параметры, которые очистили от фильтров очереди и части.
                    Dim lParams As New ArrayList
                    ' Each value has "%" removed before CByte, so "%2%" gives 2. A value that is
                    ' not a whole number from 0 to 255 makes CByte throw.
                    For Each par As System.Data.IDbDataParameter In .FilterParams
                        If par.ParameterName.Contains("filter_queue") Then
                            queue = CByte(par.Value.ToString.Replace("%", ""))
                        ElseIf par.ParameterName.Contains("filter_part") Then
                            part = CByte(par.Value.ToString.Replace("%", ""))
                        Else
                            lParams.Add(par)
                        End If
                    Next
                    .FilterParams = lParams

                    ' For these queue and debtor combinations, queue and part are reset to 0 and
                    ' CurrentFilter.First is replaced with AllFilter. The filter object for this
                    ' load was already built from the previous First.
                    If (queue = CByte(10) AndAlso Not AMAState.IsBuilderDeptor) Or
                            (AMAState.IsBuilderDeptor AndAlso queue = CByte(3) AndAlso CurrentFilter.Name.Contains("Третья")) Then
                        queue = CByte(0)
                        part = CByte(0)
                        CurrentFilter.First = RegistryClaimFO.Instance.AllFilter
                    End If

                    If AMAState IsNot Nothing AndAlso Not AMAState.DebtorID = Guid.Empty Then
                        IsBuilder = DeptorBO.IsBuilder(AMAState.DebtorID, Nothing)
                    End If

                    ' True when there is no second filter, or when IsNoArchiveFilter returns False
                    ' for it.
                    Dim isNoArchive As Boolean = CurrentFilter.Second Is Nothing OrElse Not RegistryClaimFO.IsNoArchiveFilter(CurrentFilter.Second)
                    ClaimWorkflow.LoadCreditorClaims(AMAState.ManProcId, ds, queue, part, isNoArchive, _
                           CType(filter, BaseFilterParams))
                    ClaimWorkflow.MarkEfrsbDemandStatus(ds, AMAState.ManProcId)
                End With

                ' The column is added after loading, so every loaded claim gets False. Statement
                ' rows added later get True, which lets the grid tell the two kinds apart.
                Dim col = New System.Data.DataColumn("is_claim_statement", GetType(Boolean))
                ds.CreditorClaim.Columns.Add(col)
                For Each claim In ds.CreditorClaim
                    claim("is_claim_statement") = False
                Next

                DataCache = ds.CreditorClaim

                ' DataTable.Merge copies the rows into a separate dataset, so PrepareClaims works
                ' on a copy rather than the returned table. Because this runs before statement
                ' rows are appended, queue items reflect only loaded claims.
                Dim ds2 As New CreditorRegistryDS
                ds2.CreditorClaim.Merge(ds.CreditorClaim)
                DataQueues = QueueBuilder.BuildQueueItems(IsBuilder, QueueBuilder.PrepareClaims(ds2.CreditorClaim)).ToArray()

                ' Statement rows are appended last, after DataCache is assigned and queue items
                ' are built.
                AddNotConsideredStatementClaims(ds)

                Return ds.CreditorClaim
            End Get
        End Property

        ''' <summary>
        ''' Добавить неотправляемые на участие в реестре заявления
        ''' </summary>
        ''' <param name="registryData">Таблица ДС</param>
        ''' <remarks></remarks>
        Private Sub AddNotConsideredStatementClaims(registryData As CreditorRegistryDS)
            ' Each statement becomes one row. Both claim_id and root_id take the statement Id,
            ' include is False, queue and part are 0, and the queue label marks it as not
            ' considered.
            Dim statements As IEnumerable(Of CreditorStatementSectionInfo) = StatementDataController.GetStatementsByManprocIdForRTK(AMAState.ManProcId, OBVEVO.Data.DB.g_Connection, Nothing)

            For Each statement As CreditorStatementSectionInfo In statements
                Dim drwRegistryAdditional As CreditorRegistryDS.CreditorClaimRow = registryData.CreditorClaim.NewCreditorClaimRow()
                drwRegistryAdditional.claim_id = statement.Id
                drwRegistryAdditional.root_id = statement.Id
                drwRegistryAdditional._name = statement.CreditorName
                drwRegistryAdditional.include = False
                drwRegistryAdditional._queue = CType(0, Byte)
                drwRegistryAdditional._part = CType(0, Byte)
                drwRegistryAdditional._queueString = "Нерассмотренные заявления"
                drwRegistryAdditional.claim_sum = statement.ClaimSum
                drwRegistryAdditional.receipt_date = statement.ReceiptDate
                drwRegistryAdditional.claim = statement.ReasonDocName
                drwRegistryAdditional.Item("is_claim_statement") = True
                ' Only the two listed statuses set _review_sent; any other status leaves it unset.
                Select Case statement.ReviewSent
                    Case OBVEVO.Domain.Registry.ReviewSentStatuses.FeedbackSent
                        drwRegistryAdditional._review_sent = "отзыв"
                    Case OBVEVO.Domain.Registry.ReviewSentStatuses.AnObjectionHasBeenSent
                        drwRegistryAdditional._review_sent = "возражение"
                End Select
                Const aboutReceivingColumnName As String = "about_receiving"
                ' The about_receiving column is optional and is filled only when the table has it
                ' and the EFRSB message was published.
                If drwRegistryAdditional.Table.Columns.Contains(aboutReceivingColumnName) AndAlso statement.IsReceiveClaimEfrsbMessagePublished Then
                    drwRegistryAdditional.Item(aboutReceivingColumnName) = "опубликовано"
                End If

                registryData.CreditorClaim.AddCreditorClaimRow(drwRegistryAdditional)
            Next
        End Sub

        ''' <summary>
        ''' Statement rows put their statement Id in this same column, so claim and statement IDs
        ''' share one key space.
        ''' </summary>
        Public Overrides ReadOnly Property IndexColumnName As String
            Get
                Return "claim_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec As GARTARO.Filters.Core.FilterItemsSpecs
            Get
                Return RegistryFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
            Get
                ' Builder debtors get their own predefined filter set, which matches the larger
                ' first-block count in BlocksFilters.
                If AMAState.IsBuilderDeptor Then
                    Return RegistryClaimFO.Instance.PredefinedFiltersBuilder
                Else
                    Return RegistryClaimFO.Instance.PredefinedFilters
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property SecondPredefinedFilters As System.Collections.IList
            Get
                Return RegistryClaimFO.Instance.SecondPredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property IsCreateFilter As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property BlocksFilters As System.Collections.Generic.List(Of System.Collections.Generic.List(Of OBVEVO.UI.FilterSimple))
            Get
                ' The first 13 (builder) or 9 predefined filters form the first block and the rest
                ' form the second. With 20 non-builder filters that gives 9 and 11. With fewer
                ' filters than the count, the second block is an empty list.
                Dim cntPrevFilters As Integer = IIf(AMAState.IsBuilderDeptor, 13, 9)
                Dim bf As New List(Of List(Of OBVEVO.UI.FilterSimple))
                Dim f = ToFilterSimpleList(PredefinedFilters)

                If f IsNot Nothing Then
                    bf.Add(ToFilterSimpleList(CType(PredefinedFilters.Cast(Of NamedCustomDBFilter)().Take(cntPrevFilters).ToList, System.Collections.IList)))
                    bf.Add(ToFilterSimpleList(CType(PredefinedFilters.Cast(Of NamedCustomDBFilter)().Skip(cntPrevFilters).ToList, System.Collections.IList)))
                End If

                ' User filters form a third block, added only when the conversion returns
                ' something.
                f = ToFilterSimpleList(CType(GetUserFilters(), System.Collections.IList))

                If f IsNot Nothing Then
                    bf.Add(f)
                End If

                Return bf
            End Get
        End Property


        Public Overrides ReadOnly Property AMAFilterType As BO.AMAFilterTypes
            Get
                Return BO.AMAFilterTypes.RegistryClaim
            End Get
        End Property
    End Class
End Namespace
