' Filters a locally loaded lookup table against typed text and hands back matches in chunks. After
' LoadDataSearch, the first Find builds a display table from the filter's columns plus analytics
' columns, fills it from filter.LoadData, and yields it paired with the source rows, kept
' index-aligned. Later calls scan every row, keep those where each space-separated word appears in
' some filter column, and yield lists of (display row, source row) pairs. Dispose stops loading
' and suppresses further results.
Imports OBVEVO.SharpUtils.AsyncSearch
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Grids

Namespace Lookup.Searcher
    ''' <summary>
    ''' Класс, реализующий ассинхронный поиск и отображение результатов в LookupControl
    ''' </summary>
    Public Class LookupDataBaseSearcher : Implements ISearcher
        ''' <summary>
        ''' With 2500 matches the caller gets lists of 1000 and 1000 from FindInRow, then the last
        ''' 500 from Find.
        ''' </summary>
        Private Const CHUNK_SIZE = 1000 ' размер данных, после которого идет возврат ISearcher
        ''' <summary>
        ''' _arrRows(i) is the source row behind _dt.Rows(i).
        ''' </summary>
        Private Property _arrRows As ArrayList
        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger("LookupDataBaseSearcher")
        Private _dt As DataTable = Nothing
        Private _lookupFilter As LookupFilter
        Private _disposed As Boolean = False
        ''' <summary>
        ''' Clearing _dt makes the next Find reload and yield the table again.
        ''' </summary>
        Public Sub LoadDataSearch(filter As LookupFilter)
            _lookupFilter = filter
            _dt = Nothing
            _arrRows = Nothing
        End Sub

        Public Iterator Function Find(ByVal otxt As Object) As System.Collections.IEnumerable Implements ISearcher.Find
            'Метод ассинхроного поиска.
            Dim search As String
            Try
                If _dt Is Nothing Then
                    'Первый вызов: загружаем данные и возвращаем таблицу вместе с исходными строками
                    _arrRows = New ArrayList()
                    _dt = InitializeLoadTable(_lookupFilter)
                    ' This first item is a KeyValuePair, not a match list, so the consumer must
                    ' tell the two kinds apart.
                    Yield New KeyValuePair(Of DataTable, ArrayList)(_dt, _arrRows)
                    If String.IsNullOrEmpty(otxt) Then
                        Return
                    End If
                End If
                ' Later calls with empty text give an empty search, which FindInRow treats as
                ' matching every row.
                search = otxt.ToString().ToLower()
                ' Shared by all FindInRow calls, so matches accumulate across rows until a chunk
                ' fills.
                Dim resultList = New List(Of KeyValuePair(Of DataRow, DataRow))
                For indx = 0 To _dt.Rows.Count - 1
                    'Перебираем строки DataTable к которой привязан LookupControl
                    If Me._disposed Then
                        'Если объект отменен, то пропускаем строку
                        Continue For
                    Else
                        ' FindInRow yields the shared list itself and clears it when resumed, so
                        ' each chunk must be used or copied before the next item is requested.
                        For Each f As ICollection(Of KeyValuePair(Of DataRow, DataRow)) In FindInRow(_dt.Rows(indx), _arrRows(indx), search, resultList, _lookupFilter.Columns)
                            If _disposed Then
                                Continue For
                            Else
                                'Если объект не отменен, то возвращаем отобранные резульаты
                                Yield f
                            End If
                        Next
                    End If
                Next
                ' Yields the remainder smaller than CHUNK_SIZE.
                If (Not Me._disposed) AndAlso Not IsNothing(resultList) AndAlso resultList.Count <> 0 Then
                    Yield resultList
                End If
            Catch ex As NullReferenceException
                ' A NullReferenceException ends the enumeration, logged only at Debug level.
                _log.Debug(ex)
            End Try
        End Function

        ''' <summary>
        ''' A row matches when every word of s occurs in at least one column as a lowercase ordinal
        ''' substring; e.g. "ab cd" matches a row with "xABx" in one column and "Cd" in another.
        ''' </summary>
        Private Iterator Function FindInRow(ByVal row As DataRow, ByVal trow As DataRow, ByVal s As String,
            ByVal result As ICollection(Of KeyValuePair(Of DataRow, DataRow)), ByVal cols As ColumnInfo()) As System.Collections.IEnumerable
            Dim isfound = False
            For Each x In s.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                For Each colFinfo In cols
                    isfound = row.Item(colFinfo.FieldName).ToString().ToLower().IndexOf(x.ToLower().Trim(), StringComparison.Ordinal) >= 0
                    If isfound Then
                        Exit For
                    End If
                Next
                If Not isfound Then
                    Exit For
                End If
            Next
            ' Empty s splits into no words, leaving isfound False, so this test is what lets empty
            ' text match every row.
            If isfound OrElse s = String.Empty Then
                result.Add(New KeyValuePair(Of DataRow, DataRow)(row, trow))

                If CHUNK_SIZE = result.Count Then
                    Yield result
                    result.Clear()
                End If
            End If
        End Function

#Region "DataTable init"

        ''' <summary>
        ''' Without a filter the source is an empty table, so InitRows adds no rows and never reads
        ''' filter.Columns.
        ''' </summary>
        Private Function InitializeLoadTable(filter As LookupFilter) As DataTable
            Dim dt As New DataTable()
            If Not IsNothing(filter) Then
                For Each col As ColumnInfo In filter.Columns
                    InitLoadTableColumn(dt, col)
                Next
            End If

            'Добавляем в таблицу результатов колонки, которые есть в аналитики, а в справочнике их нет.
            For Each col As ColumnInfo In LookupFilter.ColumnsAnalytics
                InitLoadTableColumn(dt, col)
            Next
            Dim sdt As DataTable
            If Not IsNothing(filter) Then
                sdt = filter.LoadData()
            Else
                sdt = New DataTable()
            End If
            If sdt IsNot Nothing Then
                InitRows(dt, sdt, filter)
            End If
            Return dt
        End Function

        Private Sub InitLoadTableColumn(dt As DataTable, colf As ColumnInfo)
            ' A name already present is skipped, so the first ColumnInfo for a name fixes its
            ' type; non-Boolean columns get the DataTable default of String.
            If colf.ColumnType = GridColumnTypes.Boolean Then
                'Если колонка типа CheckBox
                If dt.Columns.IndexOf(colf.FieldName) < 0 Then
                    'Если колонка с указным именем не присутствует в DataTable
                    dt.Columns.Add(colf.FieldName, GetType(Boolean))
                End If
            Else
                'Остальные типы колонок
                If dt.Columns.IndexOf(colf.FieldName) < 0 Then
                    'Если колонка с указным именем не присутствует в DataTable
                    dt.Columns.Add(colf.FieldName)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Dispose stops the loop early, leaving the table partly filled but still aligned with
        ''' _arrRows.
        ''' </summary>
        Private Sub InitRows(table As DataTable, sourceTable As DataTable, filter As LookupFilter)
            For Each srow As DataRow In sourceTable.Rows
                If Me._disposed Then
                    'Если объект отменен, то выходим
                    Exit For
                Else
                    Dim row As DataRow = table.NewRow()

                    For Each colFInfo As ColumnInfo In filter.Columns
                        row(colFInfo.FieldName) = srow(colFInfo.FieldName)
                    Next

                    ' Analytics columns have no source data, so they get True for Boolean columns
                    ' and empty text otherwise.
                    For Each col As ColumnInfo In LookupFilter.ColumnsAnalytics
                        If col.ColumnType = GridColumnTypes.Boolean Then
                            row(col.FieldName) = True
                        Else
                            row(col.FieldName) = String.Empty
                        End If
                    Next
                    If IsNothing(Me._arrRows) Then
                        Me._arrRows = New ArrayList()
                    End If
                    table.Rows.Add(row)
                    Me._arrRows.Add(srow)
                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Only sets a flag that Find and InitRows check as they go.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _disposed = True
        End Sub
    End Class

End Namespace
