''' <summary>
''' The error a BO (and the code around the BOs) reports when reading or writing the database
''' fails; the cause travels as the inner exception.
''' </summary>
Public Class BOException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
