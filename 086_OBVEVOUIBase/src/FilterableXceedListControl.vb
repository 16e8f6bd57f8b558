' Extends the base Xceed list so that an optional row predicate acts as a standing filter layered
' under quick search. Setting Filter, DataLoad and the else branch of DoSearchText all go through
' ClearSearchResult, which lets the base clear the search and then reapplies the predicate.
' DoSearchText instead combines the predicate with the text match row by row, then recomputes
' group visibility from the rows left visible.
Imports Xceed.Grid
Imports OBVEVO.Common.CS.USettings

Public Class FilterableXceedListControl : Inherits BaseXceedListControl
    Private mFilter As Predicate(Of Xceed.Grid.DataRow) = Nothing

    Public Property Filter As Predicate(Of Xceed.Grid.DataRow)
        Get
            Return mFilter
        End Get
        Set(value As Predicate(Of Xceed.Grid.DataRow))
            ' Assigning a filter takes effect at once, because ClearSearchResult reapplies it to
            ' the current rows and drops any active search.
            mFilter = value
            'Пробуем чистить результат поиска, если он задан
            ClearSearchResult()
        End Set
    End Property

    Public Overrides Sub DataLoad(
                                gridInf As GridSettings,
                                controller As IController,
                                dataSource As Object,
                                Optional QSearchEnabled As Boolean = True)
        MyBase.DataLoad(gridInf, controller, dataSource, QSearchEnabled)
        'Фильтруем, если это необходимо
        If Filter IsNot Nothing Then
            ' Base loading runs first so the new rows exist before the predicate is applied;
            ' without this call freshly loaded rows would all show until the next search or filter
            ' change.
            ClearSearchResult()
        End If
    End Sub

    Public Overrides Sub DoSearchText(search_text As String, column_name As String)
        ' A null text or an empty column name clears the search, while an empty but non-null text
        ' still goes through the search path.
        If search_text IsNot Nothing AndAlso Not String.IsNullOrEmpty(column_name) Then
            'Очистка результатов поиска
            For Each grp As Group In Me.Grid.Groups
                ResetVisible(grp)
            Next grp
            ' Splits on runs of whitespace, so "ab  cd" yields the two terms "ab" and "cd" for
            ' ContainsText.
            Dim xcolSearchCells() As String = System.Text.RegularExpressions.Regex.Split(search_text, "\s+")
            'Видимость данных записей по текущему столбцу поиска
            For Each DataRow As Xceed.Grid.DataRow In Me.Grid.DataRows
                Dim cell As Xceed.Grid.Cell = DataRow.Cells(column_name)
                If cell IsNot Nothing Then
                    Dim cell_value As String = GetCellValue(cell)
                    ' A row stays visible only if it passes Filter and matches the terms, so
                    ' filtered-out rows never reappear through search; rows lacking the column
                    ' keep the visibility left by ResetVisible.
                    DataRow.Visible = IsDataRowVisible(DataRow) AndAlso ContainsText(cell_value, xcolSearchCells)
                End If
                'Добавляем возможность поиска по очищенному имени сотрудника с помощью "shortname" (на форме выбора сотрудника)
                If column_name = "ContactFullName" AndAlso Not DataRow.Visible Then
                    cell = DataRow.Cells("shortname")
                    If cell IsNot Nothing Then
                        Dim cell_value As String = GetCellValue(cell)
                        DataRow.Visible = IsDataRowVisible(DataRow) AndAlso ContainsText(cell_value, xcolSearchCells)
                    End If
                End If
            Next DataRow

            'Обновление видимостей групп и разворотов данных групп (в случае, если по текущему столбцу поиска оные получили видимость) 
            For Each grp As Group In Me.Grid.Groups
                ' Each group's visibility comes from UpdateVisible over the rows now visible, and
                ' that visible-row array is rebuilt for every group.
                grp.Visible = UpdateVisible(grp, Me.Grid.DataRows.Cast(Of Xceed.Grid.DataRow).Where(Function(row As Xceed.Grid.DataRow) row.Visible).ToArray)
                grp.Expand()
            Next grp
        Else
            'Очищаем
            ClearSearchResult()
        End If
    End Sub

    ''' <summary>
    ''' With no filter set, every row passes.
    ''' </summary>
    Private Function IsDataRowVisible(row As Xceed.Grid.DataRow) As Boolean
        If Filter Is Nothing Then
            Return True
        Else
            Return Filter(row)
        End If
    End Function

    Public Overrides Sub ClearSearchResult()
        MyBase.ClearSearchResult()
        'Фильтруем, если это необходимо
        If Filter IsNot Nothing Then
            For Each row As Xceed.Grid.DataRow In Me.Grid.DataRows
                row.Visible = Filter(row)
                If Not row.Visible Then
                    ' Rows hidden by the filter are also deselected, so the selection cannot
                    ' include rows the user cannot see.
                    row.IsSelected = False
                End If
            Next row
        End If
    End Sub

End Class
