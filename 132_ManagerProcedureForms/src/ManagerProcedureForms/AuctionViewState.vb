' Holds the auction view's cached AuctionAdapter between calls. The controller replaces it through
' SetAuctionSourceCache, and readers get it through AuctionSourceCache or Adapter. ClearDataSource
' drops it unless NotClearCacheWhenRefresh is set.
Imports log4net
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Auction
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Public Class AuctionViewState
        Inherits DataSourceView

        Private _AuctionSourceCache As AuctionAdapter = Nothing

        Public Sub New(ByVal AsView As IView)
            MyBase.New(AsView)
            ' With False, every ClearDataSource call empties the cache, so the next reader has to
            ' reload it.
            NotClearCacheWhenRefresh = False
        End Sub

        Public Overrides ReadOnly Property Adapter As BaseAdapter
            Get
                ' An empty cache is filled with the GetBiddingsByMPId result.
                If _AuctionSourceCache Is Nothing Then _AuctionSourceCache = GetBiddingsByMPId()
                Return _AuctionSourceCache
            End Get
        End Property

        ''' <summary>
        ''' Unlike Adapter, this returns the cache as it is and may return Nothing.
        ''' </summary>
        Public ReadOnly Property AuctionSourceCache As AuctionAdapter
            Get
                Return _AuctionSourceCache
            End Get
        End Property

        Private _NotClearCacheWhenRefresh As Boolean
        Public Property NotClearCacheWhenRefresh As Boolean
            Get
                Return _NotClearCacheWhenRefresh
            End Get
            Set(ByVal value As Boolean)
                _NotClearCacheWhenRefresh = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            ' The cache survives a refresh only when NotClearCacheWhenRefresh is True.
            If Not NotClearCacheWhenRefresh Then _AuctionSourceCache = Nothing
        End Sub

        ''' <summary>
        ''' вызов из контроллера
        ''' </summary>
        Public Sub SetAuctionSourceCache(ByVal ThisAdapter As AuctionAdapter)
            _AuctionSourceCache = ThisAdapter
        End Sub

        Private Function GetBiddingsByMPId() As AuctionAdapter
            Return Nothing
        End Function

    End Class
End Namespace
