Namespace Accounts
''' <summary>
''' A page's answer about one record: its id and the result flag. Written from its callers
''' (CourtDocumentsForm's update and delete calls).
''' </summary>
Public Class IdResult(Of TId, TResult)
    Inherits App.Interop.ResultHolder(Of TResult)

    Public Property id As TId

    Public Sub New(ByVal idValue As TId, ByVal value As TResult)
        MyBase.New(value)
        id = idValue
    End Sub

End Class
End Namespace
