''' <summary>
''' Orders creditor claim history rows and bundles creditor registry rows with a queue and part
''' number. The comparer sorts by line number, then paid date, then claim number. A null line or
''' claim number counts as -1, and a null date becomes the default Date value. The holder class
''' keeps the list it is given and forces the part to 1 for queues 1 and 2.
''' </summary>
Public Class HistoryComparer
    Implements System.Collections.Generic.IComparer(Of Data.CreditorRegistryDS.CreditorClaimHistoryRow)

    Function Compare(ByVal x As Data.CreditorRegistryDS.CreditorClaimHistoryRow, ByVal y As Data.CreditorRegistryDS.CreditorClaimHistoryRow) As Integer Implements System.Collections.Generic.IComparer(Of Data.CreditorRegistryDS.CreditorClaimHistoryRow).Compare
        Dim xNumberLine As Long = -1
        If Not (x.Isnumber_lineNull) Then xNumberLine = x.number_line
        Dim yNumberLine As Long = -1
        If Not (y.Isnumber_lineNull) Then yNumberLine = y.number_line
        If xNumberLine = yNumberLine Then
            Dim xDatePaid As Date = Nothing
            If Not (x.Isdate_paidNull) Then xDatePaid = x.date_paid
            Dim yDatePaid As Date = Nothing
            If Not (y.Isdate_paidNull) Then yDatePaid = y.date_paid
            If xDatePaid = yDatePaid Then
                Dim xClaimNo As Long = -1
                If Not (x.Is_claim_noNull) Then xClaimNo = x._claim_no
                Dim yClaimNo As Long = -1
                If Not (y.Is_claim_noNull) Then yClaimNo = y._claim_no
                Return xClaimNo.CompareTo(yClaimNo)
            End If
            Return xDatePaid.CompareTo(yDatePaid)
        Else
            Return xNumberLine.CompareTo(yNumberLine)
        End If
    End Function
End Class

Public Class CreditorRegistryWithNote
    Public queue As Byte
    Public part As Byte
    Public registryList As Generic.List(Of Data.CreditorRegistryDS.CreditorRegistryRow)

    Public Sub New(ByVal queueNo As Byte, ByVal partNo As Byte, ByVal registries As Generic.List(Of Data.CreditorRegistryDS.CreditorRegistryRow))
        queue = queueNo
        part = partNo
        ' New(2, 3, list) stores part 1, while New(3, 3, list) keeps part 3.
        If queue = 1 OrElse queue = 2 Then part = 1
        registryList = registries
    End Sub

End Class
