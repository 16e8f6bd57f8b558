' Formats numbers as display text: percentages with up to two decimals plus a sign, money with
' exactly two.
Namespace Hashing

Friend Module NumberFormatter

    Public Function FormatPercent(ByVal value As Double) As [String]
        Return String.Format("{0:##0.##}%", value)
    End Function

    Public Function FormatMoney(ByVal value As Decimal) As [String]
        Return [String].Format("{0:N2}", value)
    End Function
End Module

End Namespace
