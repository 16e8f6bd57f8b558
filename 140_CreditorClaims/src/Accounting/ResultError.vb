Namespace Accounting
''' <summary>
''' A page's answer when storing a file failed: the result flag, the error text and the path that
''' was tried. Written from its caller (CourtDocumentsForm.AddCourtDoc).
''' </summary>
Public Class ResultError(Of TResult, TError, TPath)
    Inherits App.Messaging.ResultOrError(Of TResult, TError)

    Public Property filePath As TPath

    Public Sub New(ByVal value As TResult, ByVal errorValue As TError, ByVal path As TPath)
        MyBase.New(value, errorValue)
        filePath = path
    End Sub

End Class
End Namespace
