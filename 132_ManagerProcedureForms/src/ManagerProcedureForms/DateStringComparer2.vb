' Compares two values as dates when both are string-compatible. Null counts as DBNull, and a
' non-string value sorts before a string.
Namespace ManagerProcedureForms
Public Class DateStringComparer2
    Implements IComparer

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim result As Integer

        Dim aType As Type = If(a Is Nothing, GetType(DBNull), a.GetType)
        Dim bType As Type = If(b Is Nothing, GetType(DBNull), b.GetType)

        If Not aType.IsAssignableFrom(GetType(String)) And Not bType.IsAssignableFrom(GetType(String)) Then
            result = 0
        ElseIf Not aType.IsAssignableFrom(GetType(String)) Then
            result = -1
        ElseIf Not bType.IsAssignableFrom(GetType(String)) Then
            result = 1
        Else
            ' Parsing uses the current culture, and text that is not a date makes Date.Parse
            ' throw.
            Dim date1 As Date = Date.Parse(a.ToString)
            Dim date2 As Date = Date.Parse(b.ToString)

            result = date1.CompareTo(date2)
        End If

        Return result
    End Function
End Class
End Namespace
