' Event arguments that carry a single Handled flag, which handlers can set and read back.
Namespace CreditorClaims
    Public Class SummaryEventArgs
        Inherits EventArgs

        Private _handled As Boolean

        Public Property Handled As Boolean
            Get
                Return _handled
            End Get
            Set(value As Boolean)
                _handled = value
            End Set
        End Property
    End Class
End Namespace
