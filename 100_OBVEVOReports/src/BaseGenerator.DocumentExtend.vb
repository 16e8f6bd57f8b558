Imports OBVEVO.Data.BO

Partial Public MustInherit Class BaseGenerator

    ''' <summary>
    ''' The output kind of this document's template, read from its extend: "system" (the program's
    ''' XSLT output), "openxml", else "word"; an empty extend gives "".
    ''' </summary>
    Public ReadOnly Property GetDocumentExtend As String
        Get
            Dim row = DocumentBO.GetRowById(DocumentID)
            If row Is Nothing OrElse row.IsextendNull OrElse String.IsNullOrEmpty(row.extend) Then Return String.Empty
            If row.extend.EndsWith("system") Then Return "system"
            If row.extend.EndsWith("openxml") Then Return "openxml"
            Return "word"
        End Get
    End Property

End Class
