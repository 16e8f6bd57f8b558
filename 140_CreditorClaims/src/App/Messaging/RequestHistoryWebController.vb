' Controller for the web request history view. Constructing it stores it in a shared property for
' global access. It exposes no right toolbar actions, and DoCommand hands each enabled command to
' the base controller.
Namespace App.Messaging
Public Class RequestHistoryWebController
    Inherits CreditorClaims.AnalyticsController

    Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        AnalyticsRequestHistoryWEBControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As OBVEVO.UIBase.Action()
        Get

            Return Nothing
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)

        If Not (EnabledCommand(command)) Then
            Return
        End If

        ' The cursor shows busy during the command. Finally restores it, and Catch turns any
        ' failure into an error box instead of propagating it.
        OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case Else
                    MyBase.DoCommand(command)

            End Select
        Catch ex As Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        Finally
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    Public Shared Property AnalyticsRequestHistoryWEBControllerInstance As RequestHistoryWebController

End Class
End Namespace
