' Data state behind the debtor's property grid. On first access it loads a DeptorsPropertyDS for
' the current procedure, filtered by the grid's current filter, and caches it. It exposes that
' dataset's table as the grid's data source. ClearDataSource drops the cache so the next read
' queries again. The remaining overrides tie the state to the debtor's property filter
' definitions.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.FO
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Состояние имущества должника.
''' </summary>
Public Class DebtorsPropertyViewState : Inherits GridViewState
    ''' <summary>
    ''' Cached dataset. Nothing means "not loaded yet".
    ''' </summary>
    Private propertyData As DeptorsPropertyDS

    ''' <summary>
    ''' Инициализация состояния.
    ''' </summary>
    ''' <param name="view">Представление, к которому принадлежит состояние.</param>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            ' Reading this triggers the lazy load in DS_DeptorsProperty when nothing is cached.
            Return DS_DeptorsProperty.DeptorsProperty
        End Get
    End Property


    Public Property DS_DeptorsProperty() As DeptorsPropertyDS
        Get
            ' Runs on every read, before the cache is checked.
            CheckFirstLoading()

            If propertyData Is Nothing Then
                ' Turns the first current filter into a WHERE clause plus its parameters. The
                ' clause text starts with " WHERE ".
                Dim specifier As New CombinedFilterParams(CurrentFilter.First, " WHERE ")

                ' Queried only when the cache is empty. Later reads reuse this dataset until
                ' ClearDataSource or the setter replaces it.
                propertyData = OBVEVO.Data.BO.DeptorsPropertyBO.GetByFilter(AMAState.ManProcId, specifier.FilterWhere, specifier.FilterParams)
            End If

            Return propertyData
        End Get
        Set(ByVal value As DeptorsPropertyDS)
            propertyData = value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        ' Forces the next DataSource read to query the store again.
        propertyData = Nothing
    End Sub


    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' Matches the ID column that the controller reads from each row for edit and delete.
            Return "ID"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return DeptorsPropertyFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return DeptorsPropertyFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
        Get
            Return AMAFilterTypes.DeptorsProperty
        End Get
    End Property

End Class ' DebtorsPropertyViewState
End Namespace
