' An addressee id is paired with a name. ToString returns the name, so list controls display it,
' and NameComparer lets item collections be sorted alphabetically.
Namespace ManagerProcedureForms
Friend NotInheritable Class AddresseeItem
    Friend Id As Long
    Friend Name As String

    Public Sub New(ByVal itemId As Long, ByVal itemName As String)
        Id = itemId
        Name = itemName
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public NotInheritable Class NameComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Both arguments must be AddresseeItem, or the cast throws. A Nothing name on x throws
            ' before comparing.
            Return DirectCast(x, AddresseeItem).Name.CompareTo(DirectCast(y, AddresseeItem).Name)
        End Function
    End Class
End Class
End Namespace
