' One debt entry in DebtsRequest's dictionary, serialized with Russian member names. The
' constructor gives zero amounts, an empty date string and a fresh debtor object.
Imports System.Runtime.Serialization

Namespace OBVEVO

<DataContract>
Public Class DebtData
    <DataMember(Name:="дебитор")>
    Public DebitorOwner As CreditorClaims.DebtorInfo2
    <DataMember(Name:="начальнаяСуммаЗадолженности")>
    Public StartAmount As Decimal
    <DataMember(Name:="остатокСуммыЗадолженности")>
    Public RestAmount As Decimal
    <DataMember(Name:="датаВозникновенияЗадолженности")>
    Public DateOfCreation As String

    Public Sub New()
        DebitorOwner = New CreditorClaims.DebtorInfo2()
        StartAmount = 0D
        RestAmount = 0D
        DateOfCreation = String.Empty
    End Sub
End Class

End Namespace
