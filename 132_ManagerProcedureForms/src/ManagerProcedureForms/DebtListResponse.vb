' Data contract that wraps a dictionary of debt descriptions keyed by Guid and serializes it
' through its single DebtList member.
Imports System.Runtime.Serialization

Namespace ManagerProcedureForms
    <DataContract()>
    Public Class DebtListResponse
        Private mDebtList As IDictionary(Of Guid, DebtDescription)

        Public Sub New()
            ' A new instance starts with an empty dictionary, so callers can add entries without a
            ' null check; the setter can still replace it with Nothing.
            DebtList = New Dictionary(Of Guid, DebtDescription)()
        End Sub

        <DataMember()>
        Public Property DebtList() As IDictionary(Of Guid, DebtDescription)
            Get
                Return mDebtList
            End Get
            Set(ByVal value As IDictionary(Of Guid, DebtDescription))
                mDebtList = value
            End Set
        End Property
    End Class
End Namespace
