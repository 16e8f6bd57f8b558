' Compares two values as dates by parsing their text, so date strings sort by time rather than
' alphabetically.
Namespace CreditorClaims
Public Class DateStringComparer
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare
        Dim dt1 As DateTime = Nothing
        ' A failed parse leaves DateTime.MinValue, so null or unparseable values sort before every
        ' real date; parsing uses the current culture.
        DateTime.TryParse(Convert.ToString(x), dt1)
        Dim dt2 As DateTime = Nothing
        DateTime.TryParse(Convert.ToString(y), dt2)
        Return dt1.CompareTo(dt2)
    End Function
End Class
End Namespace
