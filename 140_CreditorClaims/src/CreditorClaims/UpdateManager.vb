' Checks a server-published version list for an update that the support end date allows, downloads
' the matching distribution in the background, checks its MD5 sum and tells registered notifiers
' where the file is. CheckForUpdate drives the flow. GetVersionForDate picks the target version,
' IsNewerVersionDate compares its release date with the running version's entry, and StartDownload
' fetches or reuses the file. A matching local copy and a verified finished download both end in
' Reset, which passes DownloadedFilePath to every subscriber. The version list is fetched once and
' cached for the life of the process, and LaunchUpdater later hands the file to the external
' updater.
Imports System.IO
Imports System.Net
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports log4net

Namespace CreditorClaims
Public Class UpdateManager
    Implements IProcedureObserver

    ''' <summary>
    ''' Set by StartDownload before any download begins and read by Reset, so notifiers receive the
    ''' latest target path even when the file is reused from disk.
    ''' </summary>
    Public DownloadedFilePath As String = String.Empty

    Private subscribers As List(Of IUpdateNotifier) = New List(Of IUpdateNotifier)

    Private Shared Logger As ILog = LogManager.GetLogger(GetType(UpdateManager))
    Private Shared instance As UpdateManager = Nothing
    ''' <summary>
    ''' Filled by the first GetVersionList call and reused afterwards, so a later change on the
    ''' server is not seen until the process restarts.
    ''' </summary>
    Private Shared versionsFromServer As GARTARO.ServerLicense.Models.versions = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates the shared instance on the first call and returns the same one afterwards; the
    ''' notification form reaches the manager this way.
    ''' </summary>
    Public Shared Function GetInstance() As UpdateManager
        If instance Is Nothing Then
            instance = New UpdateManager()
        End If

        Return instance
    End Function

    ''' <summary>
    ''' Any exception, such as a failed server call or an unparsable date in the list, is only
    ''' logged, so a failed check never interrupts the application.
    ''' </summary>
    Public Sub CheckForUpdate()
        Try
            Dim maxSupportDate = GetVersionForDate(WorkspaceState.MaxSupportDate)

            Dim show = False


            ' An empty string means no three-part version was released on or before the support
            ' end date, so nothing is compared or downloaded.
            If Not String.IsNullOrEmpty(maxSupportDate) Then
                show = IsNewerVersionDate(maxSupportDate, GetCurrentVersion())
            End If

            If show Then
                StartDownload(maxSupportDate)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке обновления: {0}", ex.Message)
        End Try
    End Sub

    Private Function GetCurrentVersion() As String
        Dim uu As String

        Dim mmo = Settings.Instance.PRODUCT_VERSION_FULL.Split("."c)
        If mmo.Count = 4 And CDbl(mmo(3)) = 0 Then
            uu = Join(mmo.Take(3).ToArray(), ".")
        Else
            uu = Settings.Instance.PRODUCT_VERSION_FULL
        End If

        Return uu
    End Function
    Public Function GetVersionList() As GARTARO.ServerLicense.Models.versions
        ' An empty response caches an empty list, so later calls do not ask the server again and
        ' every lookup finds nothing.
        If versionsFromServer Is Nothing Then
            Dim versionsString As String = (New GARTARO.ServerLicense.SLFunctions()).GetVersions()
            If Not String.IsNullOrEmpty(versionsString) Then
                versionsFromServer = GARTARO.ServerLicense.Models.JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.versions)(versionsString)
            Else
                versionsFromServer = New GARTARO.ServerLicense.Models.versions()
            End If
        End If

        Return versionsFromServer
    End Function

    Public Function GetOrderedVersions() As IOrderedEnumerable(Of GARTARO.ServerLicense.Models.versionItem)
        Dim vers = GetVersionList()
        ' Newest release date first. The ordering is lazy, so it is re-sorted on each enumeration,
        ' and DateTime.Parse throws there on a malformed date.
        Return vers.OrderByDescending(Function(fm) DateTime.Parse(fm.date))
    End Function
    Public Function GetVersionForDate(maxSupportDate As DateTime) As String
        Dim sorted = GetOrderedVersions()

        ' Picks the newest three-part release dated on or before the support end. For example, if
        ' 3.12.0 is dated before the end and 3.13.0 after it, 3.12.0 is chosen.
        Dim vii As GARTARO.ServerLicense.Models.versionItem = sorted.Where(Function(fm) DateTime.Parse(fm.date).Date <= maxSupportDate.Date And fm.version.Split("."c).Count = 3).FirstOrDefault()
        If vii IsNot Nothing Then
            Dim vibv As GARTARO.ServerLicense.Models.versionItem = sorted.Where(Function(fm) fm.version.Split("."c).Count = 4 And fm.version.Contains(vii.version)).FirstOrDefault()
            Return If(vibv Is Nothing, vii.version, vibv.version)
        End If


        Return String.Empty
    End Function
    Public Function IsNewerVersionDate(maxSupportDate As String, currentVersion As String) As Boolean
        ' Identical strings return False at once. Otherwise versions are ranked by their listed
        ' release dates, not by their numbers, and a version missing from the list or an
        ' unparsable date also yields False.
        If maxSupportDate = currentVersion Then
            Return False
        End If

        Dim versions = GetOrderedVersions()
        Dim vii As GARTARO.ServerLicense.Models.versionItem = versions.Where(Function(fm) fm.version = currentVersion).FirstOrDefault()
        Dim variableItem As GARTARO.ServerLicense.Models.versionItem = versions.Where(Function(fm) fm.version = maxSupportDate).FirstOrDefault()
        If vii IsNot Nothing AndAlso variableItem IsNot Nothing Then
            Dim dateNext = variableItem.date
            Dim dateCurrent = vii.date

            Dim next_at As DateTime
            Dim current_at As DateTime

            If Date.TryParse(dateNext, next_at) AndAlso
            Date.TryParse(dateCurrent, current_at) Then
                Return DateTime.Compare(next_at, current_at) > 0
            End If
        End If

        Return False
    End Function

    Public Sub StartDownload(maxSupportDate As String)
        ' If the version is not in the list or has no download link, nothing happens and
        ' DownloadedFilePath keeps its previous value.
        Dim versionItem As GARTARO.ServerLicense.Models.versionItem = GetVersionList().Where(Function(fm) fm.version = maxSupportDate).FirstOrDefault()
        If versionItem IsNot Nothing AndAlso versionItem.download_link IsNot Nothing Then
            Dim updatePath = IO.Path.Combine(LicenseStorage.StorageDirectoryUpdate, Path.GetFileName(versionItem.download_link))
            DownloadedFilePath = updatePath
            ' Cleanup runs before the existence check, so a copy created more than three months
            ' ago is deleted here and fetched again.
            CleaningFolderUpdateFromOldDistributions()

            If File.Exists(updatePath) Then
                Dim md5 = CalculateMD5Checksum(updatePath)
                ' The comparison ignores case. A matching copy is announced at once without a
                ' download, while a mismatched one is overwritten by the download below.
                If md5.ToUpper() = versionItem.md5_file.ToUpper() Then
                    Reset()
                    Return
                End If
            End If

            ' With background download turned off in settings, no file is fetched and subscribers
            ' are not notified.
            If Settings.Instance.ABackgroundDownloadUpdate() Then
                Using webClient As New WebClient()
                    Dim uriLink As New Uri(versionItem.download_link)
                    If Settings.Instance.AUseProxy Then
                        webClient.Proxy = Settings.Instance.Proxy
                    End If

                    AddHandler webClient.DownloadProgressChanged, AddressOf DownloadProgressChanged
                    AddHandler webClient.DownloadFileCompleted, AddressOf DownloadFileCompleted

                    ' The target path and the expected MD5 travel as the user state, so the
                    ' completion handler can check the file it receives.
                    webClient.DownloadFileAsync(uriLink, updatePath, Tuple.Create(updatePath, versionItem.md5_file))
                End Using
            End If
        End If
    End Sub

    Private Function CalculateMD5Checksum(filePath As String) As String
        Return Util.MD5SUM(File.ReadAllBytes(filePath))
    End Function

    ''' <summary>
    ''' A missing path, a missing expected sum or an absent file counts as a mismatch instead of
    ''' throwing.
    ''' </summary>
    Private Function IsChecksumMatching(filePath As String, expectedMd5 As String) As Boolean
        If String.IsNullOrEmpty(filePath) OrElse String.IsNullOrEmpty(expectedMd5) OrElse Not File.Exists(filePath) Then
            Return False
        End If

        Return CalculateMD5Checksum(filePath).ToUpper() = expectedMd5.ToUpper()
    End Function

    ''' <summary>
    ''' Deletes update files created before the date three months back. Any error, such as a missing
    ''' directory, ends the pass silently and leaves the remaining files in place.
    ''' </summary>
    Private Sub CleaningFolderUpdateFromOldDistributions()
        Try
            Dim dir = New DirectoryInfo(LicenseStorage.StorageDirectoryUpdate)
            Dim files = dir.GetFiles()

            For Each fileInfo In files
                If fileInfo.CreationTime.Date < DateTime.Now.AddMonths(-3).Date Then
                    fileInfo.Delete()
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refuses to continue while the active user list holds more than one entry and shows a message
    ''' instead. Once the user confirms, it starts Updater.exe from the application folder with the
    ''' file path as its argument and exits.
    ''' </summary>
    Public Sub LaunchUpdater(filePath As String, owner As IWin32Window)
        Dim vvo = LegacyBO.GetActiveUserList()
        If (vvo.Count > 1) Then
            Dim message = "Для корректного обновления LORDATEC, закройте программу на всех рабочих местах."

            Alert.Info(owner, message)

            Return
        End If

        Dim message2 = "Для обновления программы ее необходимо закрыть." & vbCrLf & vbCrLf & "Закрыть программу?"
        If Alert.YesNo(owner, message2) Then

            Dim fileUpdater = Path.Combine(Application.StartupPath, "Updater.exe")

            Dim updaterProcess = New Process()
            updaterProcess.StartInfo.FileName = fileUpdater
            updaterProcess.StartInfo.Arguments = filePath
            updaterProcess.Start()

            Application.Exit()
        End If

    End Sub

    Private Sub DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
    End Sub
    ''' <summary>
    ''' A failed transfer is only logged. A finished one is checked against the expected MD5; a
    ''' mismatched file is deleted, with delete errors ignored, and only a verified file triggers
    ''' Reset.
    ''' </summary>
    Private Sub DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error Is Nothing Then
            Dim downloadInfo = TryCast(e.UserState, Tuple(Of String, String))
            If downloadInfo Is Nothing OrElse Not IsChecksumMatching(downloadInfo.Item1, downloadInfo.Item2) Then
                Logger.ErrorFormat("Контрольная сумма файла обновления не совпадает: {0}", If(downloadInfo Is Nothing, String.Empty, downloadInfo.Item1))
                If downloadInfo IsNot Nothing Then
                    Try
                        File.Delete(downloadInfo.Item1)
                    Catch ex As Exception
                    End Try
                End If
                Return
            End If

            'позвать подписчиков
            Reset()
        Else
            Logger.ErrorFormat("Ошбика при получении файла обновления: {0}", e.Error)
        End If
    End Sub
    ''' <summary>
    ''' Adding a notifier that is already present does nothing, so each one is told at most once per
    ''' Reset.
    ''' </summary>
    Public Sub ApplyNotifier(se As IUpdateNotifier) Implements IProcedureObserver.ApplyNotifier
        If subscribers.Contains(se) = False Then
            subscribers.Add(se)
        End If
    End Sub

    Public Sub RemoveNotifier(se As IUpdateNotifier) Implements IProcedureObserver.RemoveNotifier
        ' Removing a notifier that was never added is harmless, because List.Remove just returns
        ' False.
        subscribers.Remove(se)
    End Sub

    ''' <summary>
    ''' Called for both a reused local file and a verified download; subscribers get the file path,
    ''' not the version.
    ''' </summary>
    Public Sub Reset() Implements IProcedureObserver.Reset
        For Each subscriber In subscribers
            subscriber.ShowNotifyUpdate(DownloadedFilePath)
        Next
    End Sub
End Class
End Namespace
