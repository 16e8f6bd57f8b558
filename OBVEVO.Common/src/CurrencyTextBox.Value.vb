Imports System.Text.RegularExpressions

Partial Public Class CurrencyTextBox

    ''' <summary>The sum's text without the group spaces that leaving the box writes into it.</summary>
    Public Function GetValue() As String
        Return Regex.Replace(If(Text, String.Empty), "[\s\u00A0]", String.Empty)
    End Function
End Class
