' Parses a creditor reference of four numbers: creditor, queue, part and table. Each number is
' wrapped in single characters, the numbers are separated by commas, and the text must end one
' character after the table number. Valid shows whether it matched; otherwise the fields keep -1.
' Queue 3 becomes 10 when the caller's queue is 10.
Namespace OBVEVO.Interop
''' <summary>
''' Класс реестровых требований нарушающих 10%
''' </summary>
Public Class PercentCreditor

    Public _Number As Integer = -1
    Public _Queue As Integer = -1
    Public _Part As Integer = -1
    Public _Table As Integer = -1

    Public Valid As Boolean = False

    Public Sub New(ByVal value As String, queue As Integer)
        Parsing(value, queue)
    End Sub
    Private Sub Parsing(ByVal val As String, queue As Integer)
        ' For example, "«7», «2», «1», «1»" gives creditor 7, queue 2, part 1 and table 1.
        Dim regex As New System.Text.RegularExpressions.Regex("(?<creditor>\d+?).,\s*.(?<queue>\d+?).,\s*.(?<part>\d+?).,\s*.(?<table>\d+?).$")
        Dim m As System.Text.RegularExpressions.Match = regex.Match(val)
        Valid = m.Success
        If Valid Then
            _Number = Integer.Parse(m.Result("${creditor}"))
            _Queue = Integer.Parse(m.Result("${queue}"))
            If (_Queue = 3) AndAlso (queue = 10) Then
                _Queue = 10
            End If
            _Part = Integer.Parse(m.Result("${part}"))
            _Table = Integer.Parse(m.Result("${table}"))
        End If
    End Sub
End Class
End Namespace
