' Data contract pairing one debtor's identity with that debtor's debts keyed by Guid, both
' serialized under Russian member names.
Imports System.Runtime.Serialization

Namespace ManagerProcedureForms
    <DataContract()>
    Public Class DebtorReport
        Private mDebtorData As DebtorIdentity
        Private mDebtList As IDictionary(Of Guid, OBVEVO.DebtData)

        Public Sub New()
            ' The constructor fills both members so a new report never holds Nothing;
            ' DataContractSerializer does not run constructors when deserializing, so a payload
            ' without one of these members leaves that property Nothing.
            DebtorData = New DebtorIdentity()
            DebtList = New Dictionary(Of Guid, OBVEVO.DebtData)()
        End Sub

        <DataMember(Name:="долгодержатель")>
        Public Property DebtorData() As DebtorIdentity
            Get
                Return mDebtorData
            End Get
            Set(ByVal value As DebtorIdentity)
                mDebtorData = value
            End Set
        End Property

        <DataMember(Name:="задолженности")>
        Public Property DebtList() As IDictionary(Of Guid, OBVEVO.DebtData)
            Get
                Return mDebtList
            End Get
            Set(ByVal value As IDictionary(Of Guid, OBVEVO.DebtData))
                mDebtList = value
            End Set
        End Property

        Public ReadOnly Property GetRequestHash() As String
            Get
                Return String.Empty
            End Get
        End Property
    End Class
End Namespace
