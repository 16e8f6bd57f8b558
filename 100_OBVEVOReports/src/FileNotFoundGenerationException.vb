''' <summary>
''' An Exception subclass whose only addition is a message-only constructor.
''' </summary>
Public Class FileNotFoundGenerationException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
