' Provides the grid view state for the creditor claim registry. Reading DataSource pulls the queue
' and part selections out of the current combined filter and loads claims with them plus the
' remaining predicates. It then applies the Efrsb markers, caches the table and rebuilds the queue
' items. DataQueues and DataCache are filled only as a side effect of that read, so they reflect
' the last load. The other overrides pick the predefined filter lists by whether the debtor is a
' builder and group them into blocks.
#Region " Imports "

Imports OBVEVO.Data
Imports OBVEVO.Data.FO
Imports OBVEVO.UIBase
Imports OBVEVO.UI
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core
Imports System.Text.RegularExpressions

#End Region

Namespace CreditorClaims

    Public Class RegistryQueueBase
        Inherits GridViewState

#Region " Declarations "

        ''' <summary>
        ''' Holds the queue items built by the last DataSource read in the derived registry; it
        ''' stays Nothing until then.
        ''' </summary>
        Private _dataQueues As QueueItem()

#End Region

#Region " Constructor "

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

#End Region

#Region " Properties "

        Public Property DataQueues() As QueueItem()
            Get
                Return _dataQueues
            End Get
            Protected Set(ByVal Value As QueueItem())
                _dataQueues = Value
            End Set
        End Property

#End Region

    End Class

    Public Class CreditorClaimRegistry
        Inherits RegistryQueueBase
#Region " Declarations "

        ''' <summary>
        ''' Backs DataCache; it refers to the same table instance that DataSource returns.
        ''' </summary>
        Private _dataCache As CreditorClaimDataTable

        Private _isBuilder As Boolean

#End Region

#Region " Constructor "

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

#End Region

#Region " Properties "

        Public Property DataCache() As CreditorClaimDataTable
            Get
                Return _dataCache
            End Get
            Set(ByVal value As CreditorClaimDataTable)
                _dataCache = value
            End Set
        End Property

        Public Property IsBuilder As Boolean
            Get
                Return _isBuilder
            End Get
            Set(value As Boolean)
                _isBuilder = value
            End Set
        End Property

        Public Overrides ReadOnly Property DataSource() As DataTable

            Get

                CheckFirstLoading()

                Dim rl As New CreditorRegistryDS()
                Dim queue As Byte = 0
                Dim part As Byte = 0
                Dim filterParams As New CombinedFilterParams(CurrentFilter.First, _
                                                         CurrentFilter.Second)

                ' The queue and part predicates are removed from the WHERE text because their
                ' values go to LoadClaims as separate arguments. For example, "WHERE
                ' Registry.filter_queue = @p1 AND x = @p2" becomes "WHERE  AND x = @p2" here, and
                ' "WHERE x = @p2" after the cleanup below.
                filterParams.FilterWhere = Regex.Replace(filterParams.FilterWhere, "Registry.filter_queue = @\w+", "")
                filterParams.FilterWhere = Regex.Replace(filterParams.FilterWhere, "Registry.filter_part = @\w+", "")
                ' Removing a predicate leaves conjunctions side by side; this collapses each run
                ' of repeated AND/and into a single AND, and drops it where it follows WHERE.
                filterParams.FilterWhere = Regex.Replace(filterParams.FilterWhere, "(and|AND)( +(and|AND))+", "AND")
                filterParams.FilterWhere = Regex.Replace(filterParams.FilterWhere, "WHERE +AND ", "WHERE ")

                Dim otherParams As New ArrayList()
                ' Parameters for the removed predicates are consumed and the rest are kept. A
                ' value such as "%2%" has its percent signs stripped and becomes 2. CType to Byte
                ' throws for text that is not a number from 0 to 255. Queue or part stays 0 when
                ' its parameter is absent.
                For Each p As IDbDataParameter In filterParams.FilterParams
                    If p.ParameterName.Contains("filter_queue") Then
                        queue = CType(p.Value.ToString().Replace("%", ""), Byte)
                    ElseIf p.ParameterName.Contains("filter_part") Then
                        part = CType(p.Value.ToString().Replace("%", ""), Byte)
                    Else
                        otherParams.Add(p)
                    End If
                Next
                filterParams.FilterParams = otherParams

                ' In either case the queue and part selection is dropped, and the first filter is
                ' replaced with the all-claims filter. The cases are a BFL queue for a non-builder
                ' debtor, or a NotBFL queue for a builder debtor under a filter whose name
                ' contains that text.
                If (queue = QueueType.BFL AndAlso Not AMAState.IsBuilderDeptor) Or _
                    (AMAState.IsBuilderDeptor AndAlso queue = QueueType.NotBFL AndAlso CurrentFilter.Name.Contains("Третья")) Then
                    queue = 0
                    part = 0
                    CurrentFilter.First = RegistryClaimFO.Instance.AllFilter
                End If

                If Not AMAState Is Nothing Then
                    If AMAState.DebtorID <> Guid.Empty Then
                        ' IsBuilder is refreshed only when a debtor is set; otherwise it keeps its
                        ' previous value.
                        IsBuilder = DeptorBO.IsBuilder(AMAState.DebtorID)
                    End If
                End If

                ' Archived claims are included unless a second filter is present and is recognised
                ' as the no-archive filter.
                Dim includeArchive As Boolean = (CurrentFilter.Second Is Nothing OrElse Not RegistryClaimFO.IsNoArchiveFilter(CurrentFilter.Second))
                CreditorClaimService2.LoadClaims(AMAState.ManProcId, rl, queue, part, includeArchive, filterParams)
                CreditorClaimService2.ApplyEfrsbMarkers(rl, AMAState.ManProcId)

                ' Кэшируем данные таблицы
                DataCache = rl.CreditorClaim

                ' Queue items are built from rows merged into a separate dataset rather than from
                ' the table that is cached and returned.
                Dim dt As New CreditorRegistryDS()

                ' Объеденение таблиц
                dt.CreditorClaim.Merge(rl.CreditorClaim)
                DataQueues = CreditorQueueBuilder.BuildQueueItems(IsBuilder, CreditorQueueBuilder.PrepareClaims(dt.CreditorClaim)).ToArray()

                Return rl.CreditorClaim

            End Get

        End Property


        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                ' Rows are keyed by claim_id for selection and lookup in the grid.
                Return "claim_id"
            End Get

        End Property

        Public Overrides ReadOnly Property FilterSpec As FilterItemsSpecs
            Get
                Return RegistryFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters As IList
            Get
                Dim fl As IList
                ' Builder debtors get their own predefined list, which also changes the block
                ' split below.
                If AMAState.IsBuilderDeptor Then
                    fl = RegistryClaimFO.Instance.PredefinedFiltersBuilder
                Else
                    fl = RegistryClaimFO.Instance.PredefinedFilters
                End If
                Return fl
            End Get
        End Property

        Public Overrides ReadOnly Property SecondPredefinedFilters As IList
            Get
                Return RegistryClaimFO.Instance.SecondPredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property IsCreateFilter As Boolean
            Get
                ' Users cannot create new filters from this registry view.
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Блоки фильтров
        ''' </summary>
        Public Overrides ReadOnly Property BlocksFilters As List(Of List(Of FilterSimple))
            Get
                ' The first 13 predefined filters for a builder debtor, or the first 9 otherwise,
                ' form the first block, and the rest form the second. User filters, when present,
                ' are added as a further block.
                Dim idx = CInt(IIf(AMAState.IsBuilderDeptor, 13, 9))
                Dim bf As New List(Of List(Of FilterSimple))()
                Dim bf1 As List(Of FilterSimple) = ToFilterSimpleList(PredefinedFilters)
                If Not bf1 Is Nothing Then
                    bf.Add(ToFilterSimpleList(PredefinedFilters.Cast(Of NamedCustomDBFilter).Take(idx).ToList()))
                    bf.Add(ToFilterSimpleList(PredefinedFilters.Cast(Of NamedCustomDBFilter).Skip(idx).ToList()))
                End If
                bf1 = ToFilterSimpleList(GetUserFilters())
                If Not bf1 Is Nothing Then
                    bf.Add(bf1)
                End If
                Return bf
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType As AMAFilterTypes
            Get
                Return AMAFilterTypes.RegistryClaim
            End Get
        End Property

#End Region

    End Class


End Namespace
