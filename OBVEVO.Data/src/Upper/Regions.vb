''' <summary>
''' The region's OKATO code in the five-digit form the data mart keys its living wages by ("45 000";
''' "00 000" is the whole country), from the region's name: the mass living-wage repayment looks up a
''' debtor's region with it. "" when the name stands for no subject.
''' </summary>
Public NotInheritable Class Regions

    Private Sub New()
    End Sub

    Public Shared Function Get_OKATO_by_Region(ByVal region As String) As String
        Dim okato As String = RegionAddressDictionary.OkatoByCode(RegionAddressHelper.CodeByRegion(region))
        If okato.Length = 2 Then Return okato & " 000"
        Return okato
    End Function

End Class
