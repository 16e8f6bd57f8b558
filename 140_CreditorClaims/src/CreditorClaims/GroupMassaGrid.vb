' Item list grid with a fixed grid name that groups its rows by the g_name column by default.
Namespace CreditorClaims
Public Class GroupMassaGrid
    Inherits ItemListView
    Public Overrides ReadOnly Property GridName As String
        Get
            Return "MassaAllByGroup grid"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            Return "g_name"
        End Get
    End Property
End Class
End Namespace
