' A scheduled task, run once a day, that refreshes the profile cached in the roaming AppData
' folder. Each run starts the base class worker, whose DoWork handler calls UpdatePauProfile. That
' method reads the revision from the cached file and asks the AMAP client for a newer profile for
' the default contract number. When one comes back, it overwrites the file and reinitialises the
' AMAP settings.
Imports System.IO
Imports System.Text
Imports gartaro.valvinia.amap
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
Public Class PauProfileUpdater
    Inherits ScheduledTask
    Private ReadOnly _log As log4net.ILog
    Private ReadOnly Property PAUProfilePath() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\pauProfile.txt")
        End Get
    End Property

    Public Sub New()
        _log = log4net.LogManager.GetLogger(Me.GetType())
        ' The task repeats every 86400 seconds, which is once every 24 hours.
        _repeatSeconds = 86400
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    Private Sub UpdatePauProfile()
        _log.Debug("Получение профиля LORDATEC")
        ' The revision stays 0 when there is no cached file or the file is empty.
        Dim revision As Integer
        Try
            If File.Exists(PAUProfilePath) Then
                Dim loaded_data = File.ReadAllText(PAUProfilePath, Encoding.UTF8)
                If Not String.IsNullOrEmpty(loaded_data) Then
                    Dim loaded_profile As gartaro.valvinia.amap.Профиль_LORDATEC = JsonConvert.DeserializeObject(Of gartaro.valvinia.amap.Профиль_LORDATEC)(loaded_data)
                    revision = loaded_profile.Revision
                End If
            End If
            Dim contract_number As String = LicenseManager2.DefaultContractNumber
            Dim amap_client As gartaro.valvinia.amap.Client = New gartaro.valvinia.amap.Client(OBVEVO.Common.Settings.Instance.AmapLink)
            Dim profile_from_server As gartaro.valvinia.amap.Профиль_LORDATEC = amap_client.Загрузить_свежий_профиль(revision, contract_number)
            ' When the server returns Nothing, the cached file and the settings are left as they
            ' are.
            If Not profile_from_server Is Nothing Then
                File.WriteAllText(PAUProfilePath, JsonConvert.SerializeObject(profile_from_server), Encoding.UTF8)
                ' Settings are reinitialised only after the new file is written, so they load the
                ' fresh profile.
                DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).ReinitSettings()
            End If
        Catch ama_exc As gartaro.valvinia.Client.HttpResponseException
        Catch ctx_exc As gartaro.valvinia.Client.Exception
            ' Only AMAP client exceptions are caught; file or JSON errors reach the worker.
            _log.Error("Произошла ошибка при обращении к сервису AMAP.", ctx_exc)
        End Try
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        UpdatePauProfile()
    End Sub

End Class
End Namespace
