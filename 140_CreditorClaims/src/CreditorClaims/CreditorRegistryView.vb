' Supplies the creditor registry view: its data source loads registry and claim rows for the
' current procedure through the active filter pair, caches both tables and rebuilds the queue
' summaries. The other properties pick the key column, the filter specification and the predefined
' filter lists. Queue and part conditions are pulled out of the first filter before loading and
' passed to the loaders as separate arguments. Reading DataSource reloads everything and updates
' DataCache, ClaimDataCache, IsBuilder and DataQueues along the way, so those hold the results of
' the latest read.
Imports GARTARO.Filters.Core
Imports OBVEVO.Data.FO
Imports OBVEVO.Data.BO
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data.CreditorRegistryDS
Imports GARTARO.Filters
Imports System.Text.RegularExpressions
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class CreditorRegistryView
    Inherits RegistryQueueBase

#Region "Fields & Props"
#Region "Cache"
    ''' <summary>
    ''' Registry table from the most recent DataSource read.
    ''' </summary>
    Private p_DataCache As CreditorRegistryDS.CreditorRegistryDataTable
    Public Property DataCache() As CreditorRegistryDS.CreditorRegistryDataTable
        Get
            Return p_DataCache
        End Get
        Set(ByVal value As CreditorRegistryDS.CreditorRegistryDataTable)
            p_DataCache = value
        End Set
    End Property
    ''' <summary>
    ''' Claim table from the most recent DataSource read, loaded into the same dataset as DataCache.
    ''' </summary>
    Private p_ClaimDataCache As CreditorRegistryDS.CreditorClaimDataTable
    Public Property ClaimDataCache() As CreditorRegistryDS.CreditorClaimDataTable
        Get
            Return p_ClaimDataCache
        End Get
        Set(ByVal value As CreditorRegistryDS.CreditorClaimDataTable)
            p_ClaimDataCache = value
        End Set
    End Property

    ''' <summary>
    ''' Builder flag passed to queue building; a read refreshes it only when a debtor is set,
    ''' otherwise the previous value stays.
    ''' </summary>
    Private p_IsBuilder As Boolean
    Public Property IsBuilder() As Boolean
        Get
            Return p_IsBuilder
        End Get
        Set(ByVal value As Boolean)
            p_IsBuilder = value
        End Set
    End Property
#End Region


    Overrides ReadOnly Property DataSource() As DataTable
        Get
            CheckFirstLoading()
            Dim ds As New CreditorRegistryDS


            'Если применен встроенный фильтр, выбираем его нестандартные параметры (очередь собрания конкурсного управляющего)
            Dim queueNumber As Byte = 0, queuePart As Byte = 0 'по умолчанию собрание не выбрано
            ' The first filter is wrapped with a WHERE prefix so its text and parameters can be
            ' rewritten here without touching the loaders.
            Dim nFilter As New CombinedFilterParams(CurrentFilter.First, " WHERE ")

            'Удаляем очередь и часть
            nFilter.FilterWhere = Regex.Replace(nFilter.FilterWhere, "Registry.filter_queue = @\w+", "")
            ' Both conditions are cut from the WHERE text because queue and part reach the loaders
            ' as separate arguments; any parameter name after @ matches.
            nFilter.FilterWhere = Regex.Replace(nFilter.FilterWhere, "Registry.filter_part = @\w+", "")

            ' Parameters are rebuilt without the queue and part ones, whose values become the
            ' queue selection; % wildcards are stripped and the rest must convert to a Byte, so
            ' '%3%' gives 3.
            Dim p As New System.Collections.ArrayList
            For Each par As System.Data.IDbDataParameter In nFilter.FilterParams
                If par.ParameterName.Contains("filter_queue") Then
                    queueNumber = par.Value.ToString.Replace("%", "")
                ElseIf par.ParameterName.Contains("filter_part") Then
                    queuePart = par.Value.ToString.Replace("%", "")
                Else
                    p.Add(par)
                End If
            Next

            nFilter.FilterParams = p

            ' Two selections fall back to the whole registry: queue 10 for a non-builder debtor,
            ' and queue 3 for a builder debtor when the filter name contains "Третья". Both reset
            ' queue and part to 0 and switch the first filter to the all filter.
            If (queueNumber = 10 AndAlso AMAState.IsBuilderDeptor = False) _
            Or (AMAState.IsBuilderDeptor = True AndAlso queueNumber = 3 AndAlso CurrentFilter.Name.Contains("Третья")) Then
                queueNumber = 0
                queuePart = 0
                CurrentFilter.First = RegistryCreditorFO.Instance.AllFilter
            End If
            If Not AMAState Is Nothing AndAlso AMAState.DebtorID <> Guid.Empty Then
                IsBuilder = DeptorBO.IsBuilder(AMAState.DebtorID, Nothing)
            End If
            ' Registry rows and claims are loaded into one dataset with the same queue, part and
            ' stripped filter, so both tables describe one selection.
            CreditorRegistryBO.GetList2(AMAState.ManProcId, ds, queueNumber, queuePart,
                          True, RegistryCreditorFO.GetFilter(CurrentFilter.Second), Nothing, True,
                          nFilter, True)
            ' b is True unless a second filter is set and it is the no-archive filter; it is
            ' passed on to the claim loader.
            Dim b As Boolean = (CurrentFilter.Second Is Nothing OrElse Not RegistryClaimFO.IsNoArchiveFilter(CurrentFilter.Second))
            CreditorClaimService2.LoadClaims(AMAState.ManProcId, ds, queueNumber, queuePart, b, nFilter)
            DataCache = ds.CreditorRegistry
            ClaimDataCache = ds.CreditorClaim

            'Заполняем очереди
            Dim dsClear As New CreditorRegistryDS                                'Очищенный от посторонних записей объект данных
            dsClear.CreditorClaim.Merge(ds.CreditorClaim)

            ' Queue items are built from the prepared claims with the builder flag set above and
            ' stored in DataQueues.
            DataQueues = CreditorQueueBuilder.BuildQueueItems(IsBuilder, CreditorQueueBuilder.PrepareClaims(dsClear.CreditorClaim)).ToArray
            Return ds.CreditorRegistry
        End Get
    End Property
    ''' <summary>
    ''' Key column used to identify registry rows.
    ''' </summary>
    Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "registry_id"
        End Get
    End Property
    Overrides ReadOnly Property IsCreateFilter() As Boolean
        Get
            Return False
        End Get
    End Property
    Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
        Get
            Return RegistryFO.F
        End Get
    End Property
    Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get

            Dim l As System.Collections.IList
            ' Builder debtors get their own predefined list; BlocksFilters splits whichever list
            ' is chosen here.
            If AMAState.IsBuilderDeptor Then
                l = RegistryCreditorFO.Instance.PredefinedFiltersBuilder
            Else
                l = RegistryCreditorFO.Instance.PredefinedFilters
            End If
            Return l
        End Get
    End Property
    Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
        Get
            Return RegistryCreditorFO.Instance.SecondPredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property BlocksFilters() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of FilterSimple))
        Get
            ' The first block holds the first 13 predefined filters for a builder debtor and 9
            ' otherwise, the second block the rest; 15 builder filters give blocks of 13 and 2.
            ' User filters, when present, form a third block.
            Dim intBorder As Integer = IIf(AMAState.IsBuilderDeptor, 13, 9)
            Dim lst As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of FilterSimple))
            Dim ll As List(Of FilterSimple) = ToFilterSimpleList(PredefinedFilters)
            If Not ll Is Nothing Then
                lst.Add(ToFilterSimpleList(PredefinedFilters.Cast(Of NamedCustomDBFilter)().Take(intBorder).ToList))
                lst.Add(ToFilterSimpleList(PredefinedFilters.Cast(Of NamedCustomDBFilter)().Skip(intBorder).ToList))
            End If
            ll = ToFilterSimpleList(GetUserFilters())
            If Not ll Is Nothing Then
                lst.Add(ll)
            End If
            Return lst
        End Get
    End Property
    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            Return AMAFilterTypes.RegistrCreditor
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
#End Region


End Class
End Namespace
