' Orders claim history rows ascending by line number, then payment date, then claim number, each
' key used only when the previous ones tie.
Imports OBVEVO.Data

Public Class HistoryOutComparer
    Implements IComparer(Of CreditorRegistryDS.CreditorClaimHistoryRow)

    Public Function Compare(x As CreditorRegistryDS.CreditorClaimHistoryRow, y As CreditorRegistryDS.CreditorClaimHistoryRow) As Integer Implements IComparer(Of CreditorRegistryDS.CreditorClaimHistoryRow).Compare
        ' A null line number counts as -1, so it sorts before any non-negative one; null against 3
        ' gives -1.CompareTo(3), which is negative.
        Dim datanom As Long = -1 : If Not x.Isnumber_lineNull Then datanom = x.number_line
        Dim chetnom As Long = -1 : If Not y.Isnumber_lineNull Then chetnom = y.number_line
        If datanom = chetnom Then
            ' Null payment dates become Date.MinValue and sort first among rows with equal line
            ' numbers.
            Dim dataStr As Date = Date.MinValue : If Not x.Isdate_paidNull Then dataStr = x.date_paid
            Dim chetStr As Date = Date.MinValue : If Not y.Isdate_paidNull Then chetStr = y.date_paid
            If dataStr = chetStr Then
                ' Null claim numbers count as -1, and rows equal on all three keys return 0.
                Dim dataClaim As Long = -1 : If Not x.Is_claim_noNull Then dataClaim = x._claim_no
                Dim chetClaim As Long = -1 : If Not y.Is_claim_noNull Then chetClaim = y._claim_no
                Compare = dataClaim.CompareTo(chetClaim)
            Else
                Compare = dataStr.CompareTo(chetStr)
            End If
        Else
            Compare = datanom.CompareTo(chetnom)
        End If
    End Function
End Class
