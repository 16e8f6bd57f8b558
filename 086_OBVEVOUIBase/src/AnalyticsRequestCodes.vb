Imports OBVEVO.Common.CS.DataMap

' The codes of an analytics request (AnalyticsQuery.status, AnalyticsQuery.type) that the request grid,
' the request windows and the reports show by description. No part holds them; written from their callers.

''' <summary>
''' Состояние запроса к аналитике: 2 - ещё не готов, 3 - ничего не найдено, иначе результат готов.
''' </summary>
Public Enum StatusRequest
    <CodeAndDescription("1", "Готов")> Ready = 1
    <CodeAndDescription("2", "Не готов")> NotReady = 2
    <CodeAndDescription("3", "Не найдено")> NotFound = 3
End Enum

''' <summary>
''' Вид запроса к аналитике. Коды видов дает сервер аналитики, в исходных файлах их нет, поэтому вид
''' описания не получает (пустая строка).
''' </summary>
Public Enum TypeRequest
    Unknown = 0
End Enum
