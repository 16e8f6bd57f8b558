Namespace App.Interop
''' <summary>
''' The answer a page's script call gets back as JSON: {"result": value}. Written from its callers
''' (the OpenSite and save calls of the browser forms); the names are the ones the pages read.
''' </summary>
Public Class ResultHolder(Of T)

    Public Property result As T

    Public Sub New(ByVal value As T)
        result = value
    End Sub

End Class
End Namespace
