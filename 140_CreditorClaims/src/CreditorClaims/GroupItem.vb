' Pairs a numeric id with a title that serves as the item's display text, and supplies a comparer
' that sorts such items alphabetically by title.
Namespace CreditorClaims
    Friend NotInheritable Class GroupItem
        '       Код элемента
        '       Название элемента
        Friend Id As Long
        Friend Title As String
        Public Sub New(ByVal itemId As Long, ByVal itemTitle As String)
            Id = itemId
            Title = itemTitle
        End Sub ' New

        '       Предоставляет информацио об элементе
        Public Overrides Function ToString() As String
            ' List controls show an object's ToString, so the item appears by its title alone.
            Return Title
        End Function ' ToString

        Public NotInheritable Class GroupItemComparer
            Implements System.Collections.IComparer
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                ' Both arguments must be GroupItem instances, or the cast throws; titles compare
                ' culture-sensitively through String.CompareTo.
                Return CType(x, GroupItem).Title.CompareTo(CType(y, GroupItem).Title)
            End Function ' Compare

            Public Sub New()
            End Sub ' New
        End Class ' GroupItemComparer

    End Class ' GroupItem
End Namespace
