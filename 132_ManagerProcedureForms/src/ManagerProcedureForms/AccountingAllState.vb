' Holds the data state behind the all-transactions grid. AccountingAllModel loads the transactions
' of the current procedure and accounting account under the current filter on first access and
' caches that dataset until ClearDataSource drops it. AccountingModelBase keeps the selected
' account id in a shared field, so every model instance reads the same account.
Option Strict Off
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO


Namespace ManagerProcedureForms
    Public Class AccountingAllModel
        Inherits AccountingModelBase
#Region "Ctor"

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

#End Region
#Region "Properties"
        Private _ds As InternalDS

        ''' <summary>
        ''' Reading this triggers the deferred load in DS_AccountingAll.
        ''' </summary>
        Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
            Get
                Return DS_AccountingAll.AccountingAll
            End Get
        End Property

        ''' <summary>
        ''' On the first read after construction or ClearDataSource, the current filter pair is
        ''' split into a WHERE clause and its parameters and the dataset is fetched; later reads
        ''' return the cached copy even if the filter or AccountingAccount has changed since, so a
        ''' reload needs ClearDataSource first.
        ''' </summary>
        Public Property DS_AccountingAll() As InternalDS
            Get
                CheckFirstLoading()
                If _ds Is Nothing Then
                    Dim filterSplited As New NamedFilterParams(Me.CurrentFilter.First, Me.CurrentFilter.Second, " WHERE ")
                    _ds = OBVEVO.Data.BO.AccountTransactionBO.GetByFilter(Me.AMAState.ManProcId, AccountingAccount, filterSplited.FilterWhere, filterSplited.FilterParams, True)
                End If
                Return _ds
            End Get
            Set(ByVal value As InternalDS)
                _ds = value
            End Set
        End Property

        ''' <summary>
        ''' Only drops the cache; the next read of DS_AccountingAll or DataSource performs the
        ''' reload.
        ''' </summary>
        Public Overrides Sub ClearDataSource()
            _ds = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "transaction_id"
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
            Get
                Return AMAFilterTypes.AccountTransactions
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As Global.GARTARO.Filters.Core.FilterItemsSpecs
            Get
                Return OBVEVO.Data.AccountingFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
            Get
                Return OBVEVO.Data.AccountingFO.Instance.PredefinedFilters
            End Get
        End Property
        Public Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
            Get
                Return OBVEVO.Data.AccountingFO.Instance.SecondPredefinedFilters
            End Get
        End Property
#End Region

    End Class

    Public Class AccountingModelBase
        Inherits GridViewState
        ''' <summary>
        ''' Starts as Guid.Empty and is shared by every model in the process; being public, it can
        ''' be changed directly as well as through AccountingAccount.
        ''' </summary>
        Public Shared _accountingAccountId As Guid = Guid.Empty
#Region "Ctor"

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

#End Region

        Public Shared Property AccountingAccount() As Guid
            Get
                Return _accountingAccountId
            End Get
            Set(ByVal value As Guid)
                _accountingAccountId = value
            End Set
        End Property


    End Class

End Namespace
