' Handles the delete and settings buttons in the message list. Each deletion is written to the
' database, and then the bound UCNotificationState is reloaded so the list reflects it.
Imports System.Windows.Controls
Imports OBVEVO.Data
Imports System.Windows
Namespace OBVEVO.UI
Public Class UCMessagesList

	Private Sub DeleteAll_Click(sender As Object, e As RoutedEventArgs)
		Using _dbConnection = DB.GetConnectionByConfig
			DB.OpenDbConnection(_dbConnection)
			BO.MessageBO.SetDeletedAll(CreditorClaims.WorkspaceState.CurrentUser.Id, _dbConnection)
			_dbConnection.Close()
		End Using
		DirectCast(Me.DataContext, UCNotificationState).Refresh()
		' Marks the routed event handled so it does not bubble to parent controls.
		e.Handled = True
	End Sub

	Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs)
		Dim _settingsWindow As New CreditorClaims.MessageSettingsForm
		_settingsWindow.ShowDialog()
	End Sub

	Private Sub DeleteMessage_Click(sender As Object, e As RoutedEventArgs)
		' The button's DataContext must be a MessagesRow; anything else throws here.
		Dim messageRow = DirectCast(CType(sender, Button).DataContext, MessagesDS.MessagesRow)
		Using _dbConnection = DB.GetConnectionByConfig
			DB.OpenDbConnection(_dbConnection)
			BO.MessageBO.SetDeletedMessageById(messageRow.message_id, _dbConnection)
			_dbConnection.Close()
		End Using
		DirectCast(Me.DataContext, UCNotificationState).Refresh()
	End Sub

End Class
End Namespace
