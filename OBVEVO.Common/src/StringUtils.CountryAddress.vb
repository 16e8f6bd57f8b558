Partial Public Module StringUtils

    ''' <summary>The address with its country (the fund extract prints the creditor's so).</summary>
    Public Function Address(postIndex As String, country As String, region As String, city As String, street As String) As String
        Return Address(postIndex, country, region, city, street, False)
    End Function

End Module
