Namespace App.ContractValidation
''' <summary>
''' A page's answer after a file was stored: the new record's id, the result flag and the stored
''' path. Written from its caller (CourtDocumentsForm.AddCourtDoc).
''' </summary>
Public Class FileResult(Of TId, TResult, TPath)
    Inherits App.Interop.ResultHolder(Of TResult)

    Public Property id As TId
    Public Property filePath As TPath

    Public Sub New(ByVal idValue As TId, ByVal value As TResult, ByVal path As TPath)
        MyBase.New(value)
        id = idValue
        filePath = path
    End Sub

End Class
End Namespace
