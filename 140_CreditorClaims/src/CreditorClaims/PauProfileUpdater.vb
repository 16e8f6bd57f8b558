' Scheduled task that once a day refreshes a profile cached as JSON in the user's application data
' folder. DoWork hands off to StartWorker, and the work itself runs in Worker_DoWork. It reads the
' cached revision, asks the AMAP client for a fresher profile from that revision, and overwrites
' the cache when a profile comes back.
Imports System.ComponentModel
Imports log4net
Imports OBVEVO.Common

Namespace CreditorClaims
    Public Class PauProfileUpdater
        Inherits ScheduledTask

        Private ReadOnly log As ILog = log4net.LogManager.GetLogger(Me.GetType())

        Public Sub New()
            ' 86400 seconds gives one day between runs.
            _repeatSeconds = 86400
        End Sub

        Protected Overrides Sub DoWork()
            StartWorker()
        End Sub

        Private ReadOnly Property PAUProfilePath As String
            Get
                Return IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                    "EvvoTo\AMA\pauProfile.txt")
            End Get
        End Property

        Private Sub UpdateProfilePAU()
            log.Debug("Получение профиля LORDATEC")
            ' This stays 0 when the cache file is missing or empty, so the request then starts
            ' from revision 0.
            Dim revision As Integer
            Try
                Dim current As gartaro.valvinia.amap.Профиль_LORDATEC
                If IO.File.Exists(PAUProfilePath) Then
                    Dim file = IO.File.ReadAllText(PAUProfilePath, System.Text.Encoding.UTF8)

                    If Not String.IsNullOrEmpty(file) Then
                        current = Newtonsoft.Json.JsonConvert.DeserializeObject(Of gartaro.valvinia.amap.Профиль_LORDATEC)(file)
                        revision = DirectCast(current, gartaro.valvinia.amap.старый_Профиль_LORDATEC).Revision
                    End If
                End If

                Dim amapClient = New gartaro.valvinia.amap.Client(Settings.Instance.AmapLink)
                current = amapClient.Загрузить_свежий_профиль(revision)
                ' When the client returns Nothing, the cached file is left untouched.
                If current IsNot Nothing Then
                    IO.File.WriteAllText(PAUProfilePath, Newtonsoft.Json.JsonConvert.SerializeObject(current), System.Text.Encoding.UTF8)
                End If

            Catch ex As gartaro.valvinia.Client.HttpResponseException
            Catch ex As gartaro.valvinia.Client.Exception
                ' An HttpResponseException is caught by the clause above and ends the update
                ' without logging. Other client exceptions are logged here, and exceptions of
                ' other types, such as file I/O errors, leave this method.
                log.Error("Произошла ошибка при обращении к сервису AMAP.", ex)
            End Try

        End Sub

        Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
            UpdateProfilePAU()
        End Sub

    End Class
End Namespace
