Imports OBVEVO.Reports.BO

Namespace ManagerProcedureForms
Partial Public Class AssemblyController

    ' The Word handlers that the documents browser calls back with a file name.
    Private Shared Function HtmlToWord(ByVal fileName As String) As String
        Return ComBO.HtmlToWord(fileName)
    End Function

    Private Shared Sub PrintHtmlWordDocument(ByVal fileName As String)
        ComBO.PrintHtmlWordDocument(fileName)
    End Sub

    Private Shared Sub OpenWordDocument(ByVal fileName As String)
        ComBO.OpenWordDocument(fileName)
    End Sub

End Class
End Namespace
