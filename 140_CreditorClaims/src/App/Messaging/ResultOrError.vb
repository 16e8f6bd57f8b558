Namespace App.Messaging
''' <summary>
''' A failed script call's answer as JSON: {"result": value, "error": message}; the page tells
''' failure from success by the "error" field.
''' </summary>
Public Class ResultOrError(Of T, TError)
    Inherits App.Interop.ResultHolder(Of T)

    Public Property [error] As TError

    Public Sub New(ByVal value As T, ByVal errorValue As TError)
        MyBase.New(value)
        [error] = errorValue
    End Sub

End Class
End Namespace
