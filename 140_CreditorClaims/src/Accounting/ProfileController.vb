' Controller for a profile view. On construction it stores itself in a shared property. It offers
' no right-side toolbar actions, and it passes every enabled command to the base analytics
' controller under a wait cursor.
Namespace Accounting
Public Class ProfileController
    Inherits CreditorClaims.AnalyticsController

    Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        AnalyticsProfileControllerInstance = Me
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

        ' The cursor is reset in Finally, so it clears even when the base command throws and the
        ' error box is shown.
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

    Public Shared Property AnalyticsProfileControllerInstance As ProfileController

End Class
End Namespace
