' Data contract for one debt: the debtor's identity, the starting and remaining amounts, and the
' date the debt arose, kept as text. All members are serialized under Russian names.
Imports System.Runtime.Serialization

Namespace OBVEVO
    ''' <summary>
    ''' This class is in namespace OBVEVO, so it reaches DebtorIdentity through
    ''' Global.ManagerProcedureForms.
    ''' </summary>
    <DataContract()>
    Public Class DebtData
        <DataMember(Name:="дебитор")>
        Public DebitorOwner As Global.ManagerProcedureForms.DebtorIdentity
        <DataMember(Name:="начальнаяСуммаЗадолженности")>
        Public StartAmount As Decimal
        <DataMember(Name:="остатокСуммыЗадолженности")>
        Public RestAmount As Decimal
        <DataMember(Name:="датаВозникновенияЗадолженности")>
        Public DateOfCreation As String

        ''' <summary>
        ''' The defaults give a usable empty debt with a non-null debtor and zero amounts;
        ''' DataContractSerializer skips this constructor when deserializing.
        ''' </summary>
        Public Sub New()
            DebitorOwner = New Global.ManagerProcedureForms.DebtorIdentity()
            StartAmount = 0D
            RestAmount = 0D
            DateOfCreation = String.Empty
        End Sub
    End Class
End Namespace
