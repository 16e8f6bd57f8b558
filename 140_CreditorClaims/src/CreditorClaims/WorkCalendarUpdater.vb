' Scheduled task that once a day updates work calendars from the datamart service. DoWork hands
' off to StartWorker, and Worker_DoWork runs UpdateRabCal. UpdateRabCal authenticates a datamart
' client with the current license id and default contract number, and on success updates the
' calendars into the configured file storage. Web errors go to HandleWebException, which logs
' either a connectivity message or the URL and HTTP status; any other error is logged with the
' full exception.
Imports System.ComponentModel
Imports System.Net
Imports log4net
Imports OBVEVO.Common

Namespace CreditorClaims
    ''' <summary>
    ''' Периодическая задача, обновляющая рабочие календари с Витрины данных
    ''' </summary>
    ''' <remarks></remarks>
    Public Class WorkCalendarUpdater
        Inherits ScheduledTask

        Private ReadOnly log As ILog = log4net.LogManager.GetLogger(Me.GetType())

        Public Sub New()
            _repeatSeconds = 86400
        End Sub

        ''' <summary>
        ''' Выполняет работу запланированной задачи
        ''' </summary>
        Protected Overrides Sub DoWork()
            StartWorker()
        End Sub

        Private Sub UpdateRabCal()
            log.Debug("Получение рабочих календарей")
            Try
                Dim licid = ""
                Dim licsig = ""

                ' Both values are read from LicenseManager2 before the client exists, so a failure
                ' here is logged by the general handler below.
                licid = LicenseManager2.CurrentLicense.license_id
                licsig = LicenseManager2.DefaultContractNumber

                ' The endpoint is the DataMartLink setting followed by /api.php.
                Dim w = New gartaro.datamart.Client(String.Format("{0}/api.php", OBVEVO.Common.Settings.Instance.DataMartLink))
                Dim dmAuthHelper = New Global.Interop.Datamart.DatamartAuthHelper(OBVEVO.Data.DB.g_Connection)
                ' Authentication uses the stored settings together with the current manager,
                ' license id, contract number and enterprise flag. A False result is only logged,
                ' and nothing is retried within this run.
                If dmAuthHelper.TryAuthBySettings(
                    w, WorkspaceState.CurrentManagerId, licid, licsig, Common.g_IsEnterprise) Then
                    ' The storage root is set from the AConnectedFMRoot setting before the update
                    ' is requested.
                    gartaro.datamart.Рабочие_календари.Использовать_путь_к_файловому_хранилищу(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
                    gartaro.datamart.Рабочие_календари.Обновить_с_сервера(w, Nothing, 24)
                Else
                    log.Error("Не удалось авторизоваться на Витрине данных при попытке обновить рабочий календарь")
                End If
            Catch ee As WebException
                HandleWebException(ee)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных: {0}", ex)
            End Try
        End Sub


        Private Sub HandleWebException(ex As WebException)
            ' A missing or non-HTTP response, as with a failed name lookup or a refused
            ' connection, is reported as a connectivity problem.
            If ex.Response Is Nothing OrElse TypeOf ex.Response IsNot HttpWebResponse Then
                Dim messageBuilder As New Text.StringBuilder

                messageBuilder.Append("Ошибка при получении или обновлении рабочих календарей с Витрины данных.")

                messageBuilder.Append(", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
                log.Error(messageBuilder.ToString())
            Else
                Dim webResponse = DirectCast(ex.Response, HttpWebResponse)
                Dim Url = webResponse.ResponseUri.ToString()
                Dim StatusCode As HttpStatusCode = webResponse.StatusCode
                ' The status is logged as both number and name, for example 503
                ' ServiceUnavailable.
                log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных. Адрес: {0}, Код ответа: {1} {2}", Url, CInt(StatusCode), StatusCode)
                ' Closing the response frees its connection.
                webResponse.Close()
            End If
        End Sub

        Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
            UpdateRabCal()
        End Sub

    End Class
End Namespace
