' Sort comparer for grid columns holding date text. Non-string values sort before strings, and two
' non-strings tie.
Namespace CreditorClaims
Public Class DateTimeComparer

    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim typeX = x.GetType
        Dim typeY = y.GetType

        If Not typeX.IsAssignableFrom(GetType(String)) And Not typeY.IsAssignableFrom(GetType(String)) Then
            Return 0
        End If

        If Not typeX.IsAssignableFrom(GetType(String)) Then
            Return -1
        End If
        If Not typeY.IsAssignableFrom(GetType(String)) Then
            Return 1
        End If
        Dim valueX As Date
        Dim valueY As Date

        ' Strings are parsed with the current culture, and text that is not a date makes
        ' DateTime.Parse throw FormatException.
        valueX = DateTime.Parse(x.ToString())
        valueY = DateTime.Parse(y.ToString())

        Return valueX.CompareTo(valueY)

    End Function

End Class
End Namespace
