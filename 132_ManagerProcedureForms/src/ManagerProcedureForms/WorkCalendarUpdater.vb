' A scheduled task, run once a day, that refreshes the work calendars from the datamart service.
' Each run starts the base class worker, whose DoWork handler calls UpdateCalendars. That method
' logs in to the datamart with the current manager and license. Only when the login succeeds does
' it point the calendars at the file storage root and ask the server for an update. Web errors are
' logged with their HTTP details, and any other exception is logged as a whole.
Imports System.Net
Imports System.Text

Namespace ManagerProcedureForms
Public Class WorkCalendarUpdater
    Inherits ScheduledTask
    Private ReadOnly _log As log4net.ILog

    Public Sub New()
        _log = log4net.LogManager.GetLogger(Me.GetType())
        ' The task repeats every 86400 seconds, which is once every 24 hours.
        _repeatSeconds = 86400
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    Private Sub UpdateCalendars()
        _log.Debug("Получение рабочих календарей")
        Try
            Dim license_id = LicenseManager2.CurrentLicense.license_id
            Dim contractNumber = LicenseManager2.DefaultContractNumber
            ' The service address is the configured DataMartLink with "/api.php" appended.
            Dim datamartServiceUrl = $"{OBVEVO.Common.Settings.Instance.DataMartLink}/api.php"
            Dim datamartClient As New gartaro.datamart.Client(datamartServiceUrl)
            Dim authHelper As New Interop.Datamart.DatamartAuthHelper(OBVEVO.Data.DB.g_Connection)
            Dim isAuthorized As Boolean = authHelper.TryAuthBySettings(datamartClient, WorkspaceState.CurrentManagerId, license_id, contractNumber, OBVEVO.Common.Common.g_IsProPlus)
            If isAuthorized Then
                ' The file storage path is set before the update, so the downloaded calendars are
                ' saved under that root.
                gartaro.datamart.Рабочие_календари.Использовать_путь_к_файловому_хранилищу(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
                gartaro.datamart.Рабочие_календари.Обновить_с_сервера(datamartClient, Nothing, 24)
            Else
                _log.Error("Не удалось авторизоваться на Витрине данных при попытке обновить рабочий календарь")
            End If
        Catch ex As WebException
            LogWebException(ex)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных: {0}", ex)
        End Try
    End Sub

    Private Sub LogWebException(ByVal webError As WebException)
        ' When there is an HTTP response, the log shows its address and status as both a number
        ' and a name. A not-found reply, for example, logs as "404 NotFound".
        If (Not webError.Response Is Nothing) AndAlso TypeOf webError.Response Is HttpWebResponse Then
            Dim wrWebResponse As HttpWebResponse = DirectCast(webError.Response, HttpWebResponse)
            Dim strUri = wrWebResponse.ResponseUri.ToString()
            Dim hscResponse = wrWebResponse.StatusCode
            _log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных. Адрес: {0}, Код ответа: {1} {2}", strUri, CInt(hscResponse), hscResponse)
        Else
            ' With no HTTP response, for example when the connection fails, a fixed connectivity
            ' message is logged instead.
            Dim sbLogMessage As New StringBuilder()
            sbLogMessage.Append("Ошибка при получении или обновлении рабочих календарей с Витрины данных.")
            sbLogMessage.Append(", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
            _log.Error(sbLogMessage.ToString())
        End If
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        UpdateCalendars()
    End Sub

End Class
End Namespace
