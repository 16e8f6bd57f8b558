Namespace Collections
    Public Class EnvelopeCodes
        Public Const EnvelopeC4 As String = "C4"
        Public Const EnvelopeC5 As String = "C5"
        Public Const EnvelopeC6 As String = "C6"
        Public Const EnvelopeDL As String = "DL"
        Public Const EnvelopeA6 As String = "A6"
        Public Const EnvelopeA7 As String = "A7"
    End Class
End Namespace
