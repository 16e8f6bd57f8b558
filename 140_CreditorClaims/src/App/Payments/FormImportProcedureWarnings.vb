' Shows the warnings used when importing a procedure file and reports whether support is still
' active, behind the IFormImportProcedure interface. Two of the messages contain a clickable link.
' Each builds the full text first, then finds where the link words sit in it, and passes that
' start index and length with the target to LinkMessageBox.
Imports System.Text
Imports GARTARO.Data.CS
Imports OBVEVO.Common
Imports OBVEVO.Interop

Namespace App.Payments
	Public Class FormImportProcedureWarnings
		Implements IFormImportProcedure

		Public Sub ShowWarningMessageAboutFileVersionNotPreviewVersion(Version As Version, Optional iw As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersionNotPreviewVersion
			Dim sb As New StringBuilder()
			sb.Append("В данный момент доступен импорт процедур только из версий не старше ").Append(Version.ToString()).Append(".").AppendLine()
			sb.Append("Если вам необходим импорт процедур из более ранних версий, обратитесь в техническую поддержку ").Append(Settings.Instance.SupportEmail)

			Dim text = sb.ToString()

			' The index is looked up in the finished text rather than counted while building, so
			' rewording the text above keeps the link over the address. IndexOf takes the first
			' occurrence, which is the appended address unless the same string appears earlier.
			Dim labelIndex As Integer = text.IndexOf(Settings.Instance.SupportEmail)
			Dim labelLength As Integer = Settings.Instance.SupportEmail.Length
			Dim link As String = String.Format("mailto:{0}", Settings.Instance.SupportEmail)

			CustomMessageBox.LinkMessageBox.Show(iw, text, labelIndex, labelLength, link, Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 290)
		End Sub

		Private Sub ShowWarningMessageAboutFileVersion(Optional iw As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersion
			Alert.Warning(iw, "Импорт процедуры из новой версии программы в более старую версию программы недоступен.")
		End Sub

		Private Function IsSupportActive() As Boolean Implements IFormImportProcedure.IsSupportActive
			' Both sides are cut to the day, so support counts as active through the whole of its
			' last day. For example, a support date of today at 09:00 still gives True at 18:00
			' today.
			Return CreditorClaims.WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
		End Function

		Private Sub ShowWarningMessageAboutFileVersionNotCurrentVersion(Optional iw As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersionNotCurrentVersion
			Alert.Warning(iw, "Версия импортируемой базы не совпадает с текущей версией программы")
		End Sub

		Private Sub ShowWarningMessageAboutFileIncorrect(Optional iw As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileIncorrect
			Dim instructionText = "экспорт/импорт процедуры"

			Dim sb As New StringBuilder()
			sb.Append("Импортируемый файл не соответствует требованиям к импорту.").AppendLine()
			sb.Append("Убедитесь, что вы импортируете XML-файл, который был ранее экспортирован из пункта меню ""Экспорт процедуры"".").AppendLine().AppendLine()
			sb.Append("Инструкция: ").Append(instructionText)

			Dim text = sb.ToString()

			Dim labelIndex = text.IndexOf(instructionText)
			Dim labelLength = instructionText.Length
			Dim link = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ImportExport)

			CustomMessageBox.LinkMessageBox.Show(iw, text, labelIndex, labelLength, link, Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 350)
		End Sub


	End Class
End Namespace
