''' <summary>
''' The error a business object or DAO raises when a database operation fails; the cause is the
''' inner exception.
''' </summary>
Public Class BOException
    Inherits Exception

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
