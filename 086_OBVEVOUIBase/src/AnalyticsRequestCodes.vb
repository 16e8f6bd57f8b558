Imports OBVEVO.Common.CS.DataMap

' The type codes of an analytics request (AnalyticsQuery.type; the status codes are OBVEVO.Data.StatusRequest) that the request grid,
' the request windows and the reports show by description.

''' <summary>
''' Вид запроса к аналитике. Коды видов дает сервер аналитики; вид описания не получает (пустая строка).
''' </summary>
Public Enum TypeRequest
    Unknown = 0
End Enum
