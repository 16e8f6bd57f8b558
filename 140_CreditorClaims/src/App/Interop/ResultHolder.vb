Namespace App.Interop
''' <summary>
''' The answer a page's script call (the OpenSite and save calls of the browser forms) gets back as
''' JSON: {"result": value}; the names are the ones the pages read.
''' </summary>
Public Class ResultHolder(Of T)

    Public Property result As T

    Public Sub New(ByVal value As T)
        result = value
    End Sub

End Class
End Namespace
