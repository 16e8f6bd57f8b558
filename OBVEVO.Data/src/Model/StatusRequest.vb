Imports OBVEVO.Common.CS.DataMap

' The status codes of an analytics request (AnalyticsQuery.status) that the request grids show as
' icons (RequestGridBase, StatusIconCellViewer, TheSearchRequestViewer): 1 - ready, 2 - still in
' the queue, 3 - nothing found.

''' <summary>
''' Состояние запроса к аналитике.
''' </summary>
Public Enum StatusRequest
    <CodeAndDescription("1", "Готов")> Done = 1
    <CodeAndDescription("2", "Не готов")> InProcess = 2
    <CodeAndDescription("3", "Не найдено")> [Error] = 3
End Enum
