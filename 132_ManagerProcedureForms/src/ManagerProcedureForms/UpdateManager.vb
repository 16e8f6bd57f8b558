' Checks a version list from the license server for an update and downloads it in the background,
' checking the file's MD5. The chosen version is the newest release dated no later than the
' workspace's maximum support date, or a four-part patch of that release. That version counts as
' newer only if its listed date is later than the date of the installed version. The class is used
' as a single shared instance that caches the version list and keeps registered notifiers. Once a
' verified package is on disk, each notifier gets its path, and StartUpdater runs Updater.exe with
' that path.
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Common

Namespace ManagerProcedureForms
Public Class UpdateManager
    Implements IProcedureSink

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UpdateManager))

    Private Shared _instance As UpdateManager = Nothing

    ''' <summary>
    ''' Shared cache filled on the first LoadVersions call and never reset in this class, so the
    ''' list is fetched at most once per process.
    ''' </summary>
    Private Shared _versions As GARTARO.ServerLicense.Models.versions = Nothing

    ''' <summary>
    ''' Set by PrepareDownload before any download starts, then read by the completion handler and
    ''' handed to the notifiers.
    ''' </summary>
    Public UpdateFilePath As String = String.Empty

    Private _notifiers As List(Of IUpdateNotifier) = New List(Of IUpdateNotifier)

    Public Shared Function GetInstance() As UpdateManager
        If _instance Is Nothing Then
            _instance = New UpdateManager
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' Entry point for the check; any exception from parsing, comparing or starting the download is
    ''' logged and swallowed.
    ''' </summary>
    Public Sub CheckForUpdate()
        Try
            Dim updateVersion As String = FindVersionForDate(WorkspaceState.MaxSupportDate)
            Dim isNeedUpdate As Boolean = False
            If Not String.IsNullOrEmpty(updateVersion) Then
                isNeedUpdate = IsNewerVersion(updateVersion, GetProductVersion)
            End If

            If isNeedUpdate Then
                PrepareDownload(updateVersion)
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке обновления: {0}", ex.Message)
        End Try
    End Sub

    Private Function GetProductVersion() As String
        Dim pauversion() As String = Settings.Instance.PRODUCT_VERSION_FULL.Split(".")
        Dim productversion As String = String.Empty
        If (pauversion.Count = 4) AndAlso (CDbl(pauversion(3)) = 0) Then
            productversion = Join(pauversion.Take(3).ToArray, ".")
        Else
            productversion = Settings.Instance.PRODUCT_VERSION_FULL
        End If
        Return productversion
    End Function

    Public Function LoadVersions() As GARTARO.ServerLicense.Models.versions
        If _versions Is Nothing Then
            Dim slfun As New GARTARO.ServerLicense.SLFunctions
            Dim answer = slfun.GetVersions()
            If Not String.IsNullOrEmpty(answer) Then
                ' An empty server answer stores an empty list, which is also cached, so a failed
                ' fetch is not retried in this process.
                _versions = GARTARO.ServerLicense.Models.JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.versions)(answer)
            Else
                _versions = New GARTARO.ServerLicense.Models.versions
            End If
        End If
        Return _versions
    End Function

    Public Function GetVersionsNewestFirst() As IOrderedEnumerable(Of GARTARO.ServerLicense.Models.versionItem)
        Dim versions As GARTARO.ServerLicense.Models.versions = LoadVersions()
        ' The date strings are parsed while the result is enumerated, so a bad date throws at the
        ' caller's enumeration.
        Dim Ordered = versions.OrderByDescending(Function(x) Date.Parse(x.date))
        Return Ordered
    End Function

    Public Function FindVersionForDate(ByVal maxSupportDate As DateTime) As String
        Dim Ordered = GetVersionsNewestFirst()
        ' Picks the newest three-part version whose date is on or before the support date.
        Dim versionItemTrue = Ordered.Where(Function(x) (Date.Parse(x.date).Date <= maxSupportDate.Date) And (x.version.Split(".").Count = 3)).FirstOrDefault
        If versionItemTrue IsNot Nothing Then
            Dim versionItemWithUnder = Ordered.Where(Function(x) (x.version.Split(".").Count = 4) And x.version.StartsWith(versionItemTrue.version & ".")).FirstOrDefault
            If versionItemWithUnder Is Nothing Then
                Return versionItemTrue.version
            Else
                Return versionItemWithUnder.version
            End If
        End If
        Return String.Empty
    End Function

    Public Function IsNewerVersion(ByVal newVersion As String, ByVal currentVersion As String) As Boolean
        ' Equal strings, a version absent from the list, or an unparsable date all give False.
        If Not newVersion = currentVersion Then
            Dim Ordered = GetVersionsNewestFirst()
            Dim ver2 = Ordered.Where(Function(x) x.version = currentVersion).FirstOrDefault
            Dim ver1 = Ordered.Where(Function(x) x.version = newVersion).FirstOrDefault
            If ver2 IsNot Nothing AndAlso ver1 IsNot Nothing Then
                Dim d1, d2 As DateTime
                If DateTime.TryParse(ver1.date, d1) AndAlso DateTime.TryParse(ver2.date, d2) Then
                    Return (d1 > d2)
                End If
            End If
        End If
        Return False
    End Function

    Public Sub PrepareDownload(ByVal version As String)
        Dim versions As GARTARO.ServerLicense.Models.versions = LoadVersions()
        Dim verItem = versions.Where(Function(x) x.version = version).FirstOrDefault()
        If verItem IsNot Nothing AndAlso
                verItem.download_link IsNot Nothing Then
            ' The local file name is the last segment of the download link, placed in the update
            ' storage folder.
            Dim filePath As String = Path.Combine(LicenseStore.StorageDirectoryUpdate, Path.GetFileName(verItem.download_link))
            UpdateFilePath = filePath
            CleanOldUpdates()
            If File.Exists(filePath) Then
                ' A file already present with the expected MD5 goes straight to the notifiers with
                ' no download; on a mismatch it falls through and is downloaded again.
                If ComputeMd5(filePath).ToUpper = verItem.md5_file.ToUpper Then
                    OnProcedureCancelled()
                    Exit Sub
                End If
            End If
            ' With background download switched off, nothing further happens and no notifier is
            ' called.
            If Settings.Instance.ABackgroundDownloadUpdate Then
                Using client As New System.Net.WebClient
                    Dim address As New Uri(verItem.download_link)
                    If Settings.Instance.AUseProxy Then client.Proxy = Settings.Instance.Proxy
                    AddHandler client.DownloadProgressChanged, AddressOf OnDownloadProgressChanged
                    AddHandler client.DownloadFileCompleted, AddressOf OnDownloadFileCompleted
                    ' The expected MD5 is passed as the user state, so the completion handler can
                    ' check the file without looking the version up again.
                    client.DownloadFileAsync(address, filePath, verItem.md5_file)
                End Using
            End If
        End If
    End Sub

    Private Function ComputeMd5(ByVal filepath As String) As String
        Return Util.MD5SUM(File.ReadAllBytes(filepath))
    End Function

    Private Sub CleanOldUpdates()
        Try
            Dim folder As New System.IO.DirectoryInfo(LicenseStore.StorageDirectoryUpdate)
            Dim files As FileInfo() = folder.GetFiles()
            For Each file As FileInfo In files
                ' Files created before the date three months back are deleted; any error in the
                ' cleanup is ignored.
                If (file.CreationTime.Date < Date.Now.AddMonths(-3).Date) Then
                    file.Delete()
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartUpdater(ByVal updateFilePath As String, ByVal owner As IWin32Window)
        ' If more than one user is active, only an info message is shown and nothing is launched.
        If OBVEVO.Data.BO.LegacyBO.GetActiveUserList().Count > 1 Then
            Dim msg1 As String = "Для корректного обновления LORDATEC, закройте программу на всех рабочих местах."
            Alert.Info(owner, msg1)
            Exit Sub
        End If

        Dim msg As String = "Для обновления программы ее необходимо закрыть." & vbNewLine & vbNewLine & "Закрыть программу?"
        If Alert.YesNo(owner, msg) Then
            Dim PathExe As String = Path.Combine(Application.StartupPath, "Updater.exe")
            Dim proc As New Process
            proc.StartInfo.FileName = PathExe
            ' The path is quoted so that spaces in it reach the updater as one argument.
            proc.StartInfo.Arguments = """" & updateFilePath & """"
            proc.Start()
            Application.Exit()
        End If
    End Sub

    Private Sub OnDownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)

    End Sub

    ''' <summary>
    ''' A successful download with a matching checksum notifies the notifiers; a mismatch or a
    ''' missing file is logged and the file deleted; a transfer error is only logged.
    ''' </summary>
    Private Sub OnDownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error Is Nothing Then
            Dim expectedMd5 As String = TryCast(e.UserState, String)
            If Not String.IsNullOrEmpty(expectedMd5) AndAlso File.Exists(UpdateFilePath) AndAlso
                    ComputeMd5(UpdateFilePath).ToUpper = expectedMd5.ToUpper Then
                OnProcedureCancelled()
            Else
                _log.ErrorFormat("Контрольная сумма файла обновления не совпадает: {0}", UpdateFilePath)
                Try
                    If File.Exists(UpdateFilePath) Then File.Delete(UpdateFilePath)
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при удалении файла обновления: {0}", ex.Message)
                End Try
            End If
        Else
            _log.ErrorFormat("Ошбика при получении файла обновления: {0}", e.Error)
        End If
    End Sub

    ''' <summary>
    ''' Registers a notifier once; adding a duplicate has no effect.
    ''' </summary>
    Public Sub OnProcedureSelected(ByVal notifier As IUpdateNotifier) Implements IProcedureSink.OnProcedureSelected
        If Not _notifiers.Contains(notifier) Then
            _notifiers.Add(notifier)
        End If
    End Sub

    Public Sub OnProcedureChanged(ByVal notifier As IUpdateNotifier) Implements IProcedureSink.OnProcedureChanged
        _notifiers.Remove(notifier)
    End Sub


    ''' <summary>
    ''' Each registered notifier is given the current UpdateFilePath; called both when a matching
    ''' file already exists and after a verified download.
    ''' </summary>
    Public Sub OnProcedureCancelled() Implements IProcedureSink.OnProcedureCancelled
        For Each item In _notifiers
            item.ShowNotifyUpdate(UpdateFilePath)
        Next
    End Sub
End Class
End Namespace
