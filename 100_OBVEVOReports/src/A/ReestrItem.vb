' Holds a creditor name and sum, set once through the constructor.
Imports OBVEVO.Reports
Namespace Global.A
    Friend Class ReestrItem
        Public Property CreditorName As String
        Public Property CreditorSum As Double
        Public Sub New(name As String, sum As Double)
            CreditorName = name
            CreditorSum = sum
        End Sub
    End Class
End Namespace
