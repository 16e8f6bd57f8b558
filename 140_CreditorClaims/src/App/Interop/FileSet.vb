Namespace App.Interop
''' <summary>
''' A page's answer with a document shown as HTML: the result flag, the stored path, the HTML, the
''' document's name and type. Written from its caller (CourtDocumentsForm.GetHtmlFileFromPDF).
''' </summary>
Public Class FileSet(Of TResult, TPath, THtml, TName, TType)
    Inherits ResultHolder(Of TResult)

    Public Property filePath As TPath
    Public Property html As THtml
    Public Property name As TName
    Public Property type As TType

    Public Sub New(ByVal value As TResult, ByVal path As TPath, ByVal htmlText As THtml, ByVal docName As TName, ByVal docType As TType)
        MyBase.New(value)
        filePath = path
        html = htmlText
        name = docName
        type = docType
    End Sub

End Class
End Namespace
