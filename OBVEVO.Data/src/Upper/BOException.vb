''' <summary>
''' The error a business object or a database upgrade step raises when reading or writing data
''' fails: a message for the user, with the provider's error kept as the inner exception.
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
