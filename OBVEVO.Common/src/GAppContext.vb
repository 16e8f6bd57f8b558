''' <summary>
''' The program's one application context. The login and admin forms set its MainForm to the form
''' that is open now; others use that form as the owner of their dialogs and for the wait cursor.
''' </summary>
Public Class GAppContext
    Inherits ApplicationContext

    Private Shared ReadOnly _instance As New GAppContext()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As GAppContext
        Get
            Return _instance
        End Get
    End Property
End Class
