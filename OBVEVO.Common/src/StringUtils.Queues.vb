Imports System.Collections
Imports System.Text.RegularExpressions
Imports OBVEVO.Domain.Declension

Partial Public Module StringUtils

  ''' <summary>Stems of the ordinals "первая" … "пятая" and their endings in the cases of Padezh.</summary>
  Private ReadOnly QueueOrdinals As String() = {"перв", "втор", "треть", "четверт", "пят"}

  Private Function QueueOrdinal(ByVal number As Integer, ByVal padezh As Padezh) As String
    Dim soft As Boolean = number = 3
    Dim ending As String
    Select Case padezh
      Case Padezh.Nominative
        ending = If(soft, "я", "ая")
      Case Padezh.Accusative
        ending = If(soft, "ю", "ую")
      Case Else
        ending = If(soft, "ей", "ой")
    End Select
    Dim noun As String
    Select Case padezh
      Case Padezh.Nominative, Padezh.Accusative
        noun = "очередь"
      Case Padezh.Ablative
        noun = "очередью"
      Case Else
        noun = "очереди"
    End Select
    Return QueueOrdinals(number - 1) & ending & " " & noun
  End Function

  ''' <summary>
  ''' The name of a registry queue and part in the case asked for, as the registry lists, forms and
  ''' messages show it: "Первая очередь" in the nominative (the group titles), "третьей очереди
  ''' (часть 2)" in the others. Queues: 1, 2, 3 (a developer's fourth, when builder is set), 4,
  ''' 10 (a developer's third), 11-15 the current claims' first to fifth, 41-44 the first to fourth
  ''' counted out of the registry, 50 before the liquidation quota. Parts are named for queues 3, 10,
  ''' 43, 44 and 50; an unknown queue gives an empty string.
  ''' </summary>
  Public Function CreditorQueueName2(ByVal queue As Byte, ByVal part As Byte, Optional ByVal builder As Boolean = False, Optional ByVal padezh As Padezh = Padezh.Nominative) As String
    Dim number As Integer
    Dim suffix As String = String.Empty
    Dim hasParts As Boolean = False
    Select Case queue
      Case 1, 2, 4
        number = queue
      Case 3
        number = If(builder, 4, 3)
        hasParts = True
      Case 10
        number = 3
        hasParts = True
      Case 11 To 15
        number = queue - 10
      Case 41 To 44
        number = queue - 40
        suffix = " за реестром"
        hasParts = queue >= 43
      Case 50
        Return "Перед распределением ликвидационной квоты" & If(part >= 1 AndAlso part <= 4, String.Format(" (часть {0})", part), String.Empty)
      Case Else
        Return String.Empty
    End Select
    If hasParts AndAlso part >= 1 AndAlso part <= 4 Then suffix &= String.Format(" (часть {0})", part)
    Dim name As String = QueueOrdinal(number, padezh) & suffix
    If padezh = Padezh.Nominative Then name = Char.ToUpper(name(0)) & name.Substring(1)
    Return name
  End Function

  ''' <summary>The names of the current claims' queues (11-15) in their order, as the current registry groups its rows.</summary>
  Public Function ListCreditorQueueCur() As ArrayList
    Dim list As New ArrayList()
    For queue As Byte = 11 To 15
      list.Add(CreditorQueueName2(queue, 0))
    Next
    Return list
  End Function

  ''' <summary>
  ''' A court's name as given and shortened: "Арбитражного суда города Москвы" gives "АС города
  ''' Москвы", as the claim forms shorten it; a name without "арбитражн… суд…" stays whole.
  ''' </summary>
  Public Sub GetFullAndShortCourt(ByVal courtName As String, ByRef fullName As String, ByRef shortName As String)
    fullName = courtName
    shortName = Regex.Replace(If(courtName, String.Empty), "арбитражн[А-ЯЁа-яё]+\s+суд[А-ЯЁа-яё]?\s", "АС ", RegexOptions.IgnoreCase)
  End Sub

End Module
