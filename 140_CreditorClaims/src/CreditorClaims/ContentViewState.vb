' Holds the grid state for account transactions: it loads the transaction dataset lazily from the
' current filter pair and the shared accounting account id, caches it until it is cleared, and
' supplies the filter specifications. The account id lives in a shared field, so every state
' object reads the same value.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core

Namespace CreditorClaims
    Public Class AccountingAllViewState
        Inherits AccountingViewState

        Private mDS_AccountingAll As InternalDS
        Public Sub New(ByVal v As OBVEVO.UIBase.IView)
            MyBase.New(v)
        End Sub

        ''' <summary>
        ''' Reading the data source triggers the lazy load through DS_AccountingAll.
        ''' </summary>
        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_AccountingAll.AccountingAll
            End Get
        End Property

        ''' <summary>
        ''' CheckFirstLoading runs on every access. The query runs only while the cache is empty,
        ''' and its result is kept until ClearDataSource or the setter replaces it.
        ''' </summary>
        Public Property DS_AccountingAll() As InternalDS
            Get
                CheckFirstLoading()
                If mDS_AccountingAll Is Nothing Then

                    'Дата сальдо не используется, т.к. мы ищем все проводки по учетной группе (то есть, и начальные сальдо тоже).
                    Dim dfus = New CombinedFilterParams(CurrentFilter.First, CurrentFilter.Second, " WHERE ")

                    mDS_AccountingAll = AccountTransactionBO.GetByFilter(AMAState.ManProcId, AccountingAccount, dfus.FilterWhere, dfus.FilterParams, True)
                End If

                Return mDS_AccountingAll
            End Get

            Set(ByVal value As InternalDS)
                Me.mDS_AccountingAll = value
            End Set
        End Property

        ''' <summary>
        ''' Dropping the cache makes the next access to DS_AccountingAll query again with the
        ''' filters in force at that time.
        ''' </summary>
        Public Overrides Sub ClearDataSource()
            mDS_AccountingAll = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "transaction_id"
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
            Get
                Return OBVEVO.Data.BO.AMAFilterTypes.AccountTransactions
            End Get
        End Property


        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return AccountingFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
            Get
                Return AccountingFO.Instance.PredefinedFilters
            End Get
        End Property


        Public Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
            Get
                Return AccountingFO.Instance.SecondPredefinedFilters
            End Get
        End Property
    End Class

    Public Class AccountingViewState
        Inherits GridViewState

        ''' <summary>
        ''' The value is Guid.Empty until it is set. Being shared, it is the same for every view
        ''' state.
        ''' </summary>
        Public Shared _accountingAccountId As Guid = Guid.Empty

        Public Sub New(ByVal v As OBVEVO.UIBase.IView)
            MyBase.New(v)
        End Sub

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
