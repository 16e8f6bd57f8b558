' Turns a text query into lookup-grid rows by asking a LookupAnalyticsAPI service. LoadDataSearch
' must run first: it keeps the API and filter, caps results at 25, and builds a result schema from
' the filter's columns plus any analytics columns not already present. Find then calls Search and
' maps each returned ContactLite onto a new row of that schema. Find yields nothing while
' EnableSearch is False or after Dispose.
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.SharpUtils.AsyncSearch

Namespace Lookup.Searcher
    ''' <summary>
    ''' Класс, реализующий ассинхронный поиск и отображение результатов в базовом контроле LookupControl
    ''' </summary>
    Public Class LookupAnalyticsSearcher : Implements ISearcher
        ''' <summary>
        ''' Starts False, so Find does nothing until a caller turns it on.
        ''' </summary>
        Private _enableSearch As Boolean
        Private _lookupAnalyticsAPI As LookupAnalyticsAPI
        ''' <summary>
        ''' Supplies only the schema for result rows; rows made from it are never added to it.
        ''' </summary>
        Private _analyticsTable As DataTable
        Private _lookupFilter As LookupFilter

        Public Property EnableSearch As Boolean
            Get
                Return _enableSearch
            End Get
            Set(value As Boolean)
                _enableSearch = value
            End Set
        End Property

        Public Sub LoadDataSearch(api As LookupAnalyticsAPI, filter As LookupFilter)
            _lookupAnalyticsAPI = api
            _lookupFilter = filter
            _analyticsTable = New DataTable()
            ' Sets the API's result cap before any search runs.
            _lookupAnalyticsAPI.MaximumNumberResults = 25

            If Not IsNothing(filter) Then
                For Each col As ColumnInfo In filter.Columns
                    ' A name also present in ColumnsAnalytics is added only once, below.
                    _analyticsTable.Columns.Add(col.FieldName)
                Next
            End If

            'Добавляем в таблицу результатов колонки, которые есть в аналитики, а в справочнике их нет.
            For Each col As ColumnInfo In LookupFilter.ColumnsAnalytics
                If Not _analyticsTable.Columns.Contains(col.FieldName) Then
                    _analyticsTable.Columns.Add(col.FieldName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Поиск и отображение результатов.
        ''' </summary>
        Public Iterator Function Find(ByVal otxt As Object) As System.Collections.IEnumerable Implements ISearcher.Find
            ' If any check fails, the enumeration ends empty; disposal is checked only here.
            If Not IsNothing(_lookupAnalyticsAPI) AndAlso EnableSearch AndAlso Not Me._disposed Then
                'Если объект не отменен, то выполняем поиск и возвращаем результат

                Dim search As String = CStr(otxt)
                ' Reads _lookupFilter.Analytics for the category only when a filter was given.
                Dim options As New SearchOptions()
                If Not IsNothing(_lookupFilter) Then options.Category = _lookupFilter.Analytics.CategorySearch
                ' Yields exactly one item, the whole row list, so the consumer must enumerate that
                ' item in turn.
                Yield find_analytics(_lookupAnalyticsAPI.Search(search, options))

            End If
        End Function

        ''' <summary>
        ''' Builds one detached row per contact, in the order returned; an empty list gives an empty
        ''' result.
        ''' </summary>
        Private Function find_analytics(ByVal d As IList(Of ContactLite)) As System.Collections.IEnumerable
            Dim rows As New List(Of DataRow)

            For Each subscriber As ContactLite In d
                Dim row As DataRow = _analyticsTable.NewRow()
                If Not IsNothing(_lookupFilter) Then
                    ' The first filter column shows the short title, or the full title when the
                    ' short one is null or empty; e.g. stitle "" and title "Alpha" gives "Alpha".
                    row(_lookupFilter.Columns(0).FieldName) = IIf(String.IsNullOrEmpty(subscriber.stitle), subscriber.title, subscriber.stitle)
                End If
                ' Null text fields become empty strings; only id is copied unchanged.
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address) = IIf(subscriber.address IsNot Nothing, subscriber.address, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn) = IIf(subscriber.ogrn IsNot Nothing, subscriber.ogrn, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) = IIf(subscriber.inn IsNot Nothing, subscriber.inn, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.okpo) = IIf(subscriber.okpo IsNot Nothing, subscriber.okpo, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle) = IIf(subscriber.stitle IsNot Nothing, subscriber.stitle, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.title) = IIf(subscriber.title IsNot Nothing, subscriber.title, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio) = IIf(subscriber.fio IsNot Nothing, subscriber.fio, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) = subscriber.id
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.addressf) = IIf(subscriber.addressf IsNot Nothing, subscriber.addressf, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg) = IIf(subscriber.date_reg IsNot Nothing, subscriber.date_reg, String.Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.region) = IIf(subscriber.region IsNot Nothing, subscriber.region, String.Empty)
                rows.Add(row)
            Next
            Return rows
        End Function

        ''' <summary>
        ''' Set by Dispose and read only at the start of Find.
        ''' </summary>
        Private _disposed As Boolean = False

        Public Sub Dispose() Implements IDisposable.Dispose
            _disposed = True
        End Sub
    End Class
End Namespace
