' Same item list grid under its own name, returning Nothing instead of a column as its default
' group column.
Namespace CreditorClaims
Public Class ListMassaGrid
    Inherits ItemListView
    Public Overrides ReadOnly Property GridName As String
        Get
            Return "MassaAllByList grid"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            Return Nothing
        End Get
    End Property
End Class
End Namespace
