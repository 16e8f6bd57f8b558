''' <summary>Whether a claim takes part in a distribution of money: included into the registry or not.</summary>
Public Enum ClaimStatus
    Included = 0
    NotIncluded = 1
End Enum

''' <summary>
''' A claim a sum of money is distributed among: its creditor, what is left of it, its share of
''' all claims' rest (Percent) and what the distribution pays of it (SumToPaid).
''' </summary>
Public Class ClaimInfo

    Public Property ClaimID As Guid
    Public Property Name As String = String.Empty
    Public Property CreditorName As String = String.Empty
    Public Property ClaimSum As Decimal
    Public Property RestSum As Decimal
    Public Property SumToPaid As Decimal
    Public Property DateIn As Date
    Public Property Status As ClaimStatus
    ''' <summary>The share of the claim's rest in the rest of all claims (0.25 for a quarter).</summary>
    Public Property Percent As Double
    ''' <summary>The share in percent, to two decimals.</summary>
    Public Property PercentRound As Double

    ''' <summary>The claim's share of a sum, to the kopeck.</summary>
    Public Function DistributeValue(ByVal total As Decimal) As Double
        Return Math.Round(CDbl(total) * Percent, 2)
    End Function

    ''' <summary>What the distribution pays of the claim's rest, in percent ("25,00 %").</summary>
    Public Function GetPaidPercentString() As String
        If RestSum = 0 Then Return (0D).ToString("N2") & " %"
        Return Math.Round(SumToPaid / RestSum * 100, 2).ToString("N2") & " %"
    End Function

End Class
