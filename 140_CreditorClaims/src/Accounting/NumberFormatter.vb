' Formats decimal amounts with grouped thousands and two decimals, and doubles as percentages with
' at most two decimals.
Namespace Accounting
Friend Module NumberFormatter
    Public Function FormatAmount(amount As Decimal) As String
        Return String.Format("{0:N2}", amount)
    End Function

    Public Function FormatPercent(i As Double) As String
        Return String.Format("{0:##0.##}%", i)
    End Function

End Module
End Namespace
