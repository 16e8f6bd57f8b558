' Edits and stores a procedure's ЕФРСБ message settings as JSON. OpenForm shows the settings
' dialog, and OpenFormWithSavingInDB also saves the result. The two
' GetEfrsbMessageSettingsOrDefault overloads read settings back from a stored row or from JSON
' text, falling back to a new default object.
Imports OBVEVO.Domain.Efrsb
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.ManagerProcedureDS
Imports log4net
Imports Newtonsoft.Json

Namespace OBVEVO.Interop.Controllers
    Public Class EfrsbMessageSettingsController
        Public Shared _log As ILog = LogManager.GetLogger(GetType(EfrsbMessageSettingsController))

        Public Shared Function OpenForm(ByVal efrsbMessageSettingsInfo As EfrsbMessageSettingsInfo,
                                        Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As EfrsbMessageSettingsInfo
            ' The form is disposed when the Using block ends, after the edited settings have been
            ' read from it. Only an OK result returns them; any other result returns Nothing.
            Using formEfrsbMessageSettings As New Forms.FormEfrsbMessageSettings(efrsbMessageSettingsInfo)
                If formEfrsbMessageSettings.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                    Return formEfrsbMessageSettings.GetEfrsbMessageSettingsInfo
                Else
                    Return Nothing
                End If
            End Using
        End Function

        Public Shared Sub SaveDataInDB(ByVal manProcId As Guid, ByVal efrsbMessageSettingsInfo As EfrsbMessageSettingsInfo)
            ' The whole settings object is passed to the database as the JSON text from GetJson.
            ManagerProcedureBO.UpdateEfrsbMessageSettings(manProcId, efrsbMessageSettingsInfo.GetJson())
        End Sub

        Public Shared Function OpenFormWithSavingInDB(ByVal manProcId As Guid, ByVal efrsbMessageSettingsInfo As EfrsbMessageSettingsInfo,
                                      Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As EfrsbMessageSettingsInfo
            Dim efrsbMessageSettingsInfoNew = OpenForm(efrsbMessageSettingsInfo, owner)
            ' A cancelled dialog saves nothing and returns Nothing, so the caller can tell that no
            ' settings were chosen.
            If efrsbMessageSettingsInfoNew IsNot Nothing Then
                SaveDataInDB(manProcId, efrsbMessageSettingsInfoNew)
            End If
            Return efrsbMessageSettingsInfoNew
        End Function

        Public Shared Function GetDefaultEfrsbMessageSettings() As EfrsbMessageSettingsInfo
            Return New EfrsbMessageSettingsInfo()
        End Function

        Public Shared Function GetEfrsbMessageSettingsOrDefault(ByVal manProcRow As ManagerProcedureRow) As EfrsbMessageSettingsInfo
            ' A null or empty column gives the defaults without trying to parse.
            If manProcRow.Isefrsb_message_settings_jsonNull OrElse String.IsNullOrEmpty(manProcRow.efrsb_message_settings_json) Then
                Return GetDefaultEfrsbMessageSettings()
            Else
                Return GetEfrsbMessageSettingsOrDefault(manProcRow.efrsb_message_settings_json)
            End If
        End Function

        Public Shared Function GetEfrsbMessageSettingsOrDefault(ByVal json As String) As EfrsbMessageSettingsInfo
            Try
                ' Malformed JSON is logged and replaced by the defaults instead of raising an
                ' exception to the caller.
                Return JsonConvert.DeserializeObject(Of EfrsbMessageSettingsInfo)(json)
            Catch ex As Exception
                _log.Error("Произошла ошибка при преобразовании настроект сообщения ЕФРСБ из json", ex)
            End Try
            Return GetDefaultEfrsbMessageSettings()
        End Function
    End Class
End Namespace
