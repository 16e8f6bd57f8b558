' Handles the message list's buttons: deleting all of the current user's messages, deleting one
' message, and opening the message settings dialog. Each deletion writes through its own
' connection and then reloads the UCNotificationState held in DataContext.
Imports System.Windows
Imports System.Windows.Controls

Imports OBVEVO.Data
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Partial Public Class UCMessagesList
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        Using conn As IDbConnection = DB.GetConnectionByConfig
            DB.OpenDbConnection(conn)

            BO.MessageBO.SetDeletedAll(CreditorClaims.WorkspaceState.CurrentUser.Id, conn)

            conn.Close()
        End Using
        CType(DataContext, UCNotificationState).Refresh
        ' Marks the click handled so it does not bubble up to parent handlers.
        e.Handled = True
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim frmSetting As New CreditorClaims.MessageSettingsForm
        frmSetting.ShowDialog()
    End Sub

    Private Sub DeleteMessage_Click(sender As Object, e As RoutedEventArgs)
        ' The clicked button's DataContext must be a MessagesRow; DirectCast throws otherwise.
        Dim message As MessagesDS.MessagesRow = DirectCast(DirectCast(sender, Controls.Button).DataContext, MessagesDS.MessagesRow)

        Using conn As IDbConnection = DB.GetConnectionByConfig
            DB.OpenDbConnection(conn)

            BO.MessageBO.SetDeletedMessageById(message.message_id, conn)

            conn.Close()
        End Using
        CType(DataContext, UCNotificationState).Refresh
    End Sub

End Class

End Namespace
