' Lets the authorization side fetch closing documents through RPSSModule, save each archive under
' the manager's storage folder and report the outcome to the user in message boxes owned by
' _owner. It also answers support-licence questions from WorkspaceState and opens web pages.
' ResultDocsRequest and GetFolderPathToResultDocs share one folder path.
' GetManagerFolderPathToResultDocs works that path out from _managerId on first use and caches it
' in _resultDocsDirName. Only GetPathToResultDocsFileByDate creates the folder on disk, so before
' any download the lookup method finds no folder and returns Nothing.
Imports log4net
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports System.Windows.Forms
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Domain.Mail.RPSS
Imports OBVEVO.Domain
Imports valvinia.mod.rpss.binded
Imports GARTARO.Data.CS.Managers.RPAuthData

Namespace ManagerProcedureForms
Public Class ResultDocsBridge
    Implements IRPAuthBridge

#Region "constants, fields and properties"

    ''' <summary>
    ''' Ведение журнала.
    ''' </summary>
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ResultDocsBridge))

    ''' <summary>
    ''' Used only to locate the manager's storage folder through FileStorageBO.
    ''' </summary>
    Private ReadOnly _managerId As Guid
    ' ИНН управляющего
    Private ReadOnly _managerInn As String
    ' Владелец окон запросов
    Private ReadOnly _owner As IWin32Window

    ''' <summary>
    ''' Cached folder path; stays Nothing until GetManagerFolderPathToResultDocs first runs, then is
    ''' reused for the life of this bridge.
    ''' </summary>
    Private _resultDocsDirName As String = Nothing

#End Region

#Region "constructor"

    Public Sub New(managerId As Guid, managerInn As String, owner As IWin32Window)
        _managerId = managerId
        _managerInn = managerInn
        _owner = owner
    End Sub

#End Region

#Region "public implementation"

    ''' <summary>
    ''' Returns the folder holding the saved archives, or Nothing when the request fails or brings
    ''' no files, so callers can decide from the result whether to open a folder.
    ''' </summary>
    Public Function ResultDocsRequest(login As String, password As String, dateFrom As Date, dateTo As Date) As String Implements IRPAuthBridge.ResultDocsRequest
        Dim result As ResultDocsResponse
        ' The module is disposed before the response is examined; everything below works only on
        ' the returned ResultDocsResponse.
        Using rpss As RPSSModule = New RPSSModule
            result = rpss.GetResultDocs(_managerInn, login, password, dateFrom, dateTo)
        End Using
        ' A service-side failure is both shown to the user and logged, and Nothing is returned
        ' without touching the disk.
        If Not result.IsOK Then
            Alert.Warning(_owner, "При запросе закрывающих документов произошла ошибка:" & Environment.NewLine & Environment.NewLine & result.Message)
            _log.Error($"При запросе закрывающих документов произошла ошибка: {result.Message}")
            Return Nothing
        End If
        ' A missing or empty dictionary is treated as a normal "not ready yet" outcome, an info
        ' message rather than an error.
        If result.FilesByDate Is Nothing OrElse Not result.FilesByDate.Any Then
            Alert.Info(_owner, "Реестр за указанный период ещё не сформирован Почтой России. Попробуйте запросить позднее.")
            Return Nothing
        End If
        Dim savedCount As Integer = 0
        ' One file per date key. A file that already exists for that date is overwritten, and a
        ' failed write is logged and skipped rather than aborting the loop. For example, three
        ' dates with one failed write give savedCount = 2.
        For Each folder As KeyValuePair(Of Date, Byte()) In result.FilesByDate
            Dim filePath As String = GetPathToResultDocsFileByDate(folder.Key)
            Try
                File.WriteAllBytes(filePath, folder.Value)
                savedCount += 1
            Catch ex As Exception
                _log.Error($"Ошибка при попытке сохранить/перезаписать файл {filePath}", ex)
            End Try
        Next
        ' The three noun forms are passed so StringUtils.GetNumEnding can pick the wording that
        ' matches savedCount.
        Alert.Info(_owner, $"Запрос на получение закрывающих документов выполнен успешно. Получено {savedCount} zip {StringUtils.GetNumEnding(savedCount, {"архив", "архива", "архивов"})}")
        ' The folder path is returned even when every write failed and savedCount is 0.
        Return GetManagerFolderPathToResultDocs()
    End Function

    ''' <summary>
    ''' Succeeds only if the folder exists and holds at least one file of any kind; this method
    ''' never creates the folder.
    ''' </summary>
    Public Function GetFolderPathToResultDocs() As String Implements IRPAuthBridge.GetFolderPathToResultDocs
        Dim folderPath As String = GetManagerFolderPathToResultDocs()
        If Directory.Exists(folderPath) AndAlso Directory.GetFiles(folderPath).Length > 0 Then Return folderPath
        Return Nothing
    End Function

    ''' <summary>
    ''' The licence is re-read on every call, and only date parts are compared. A MaxSupportDate
    ''' falling on today, at any time of day, still counts as active.
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean Implements IRPAuthBridge.GetSupportIsActive
        WorkspaceState.InitializeLicense()
        Return WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
    End Function


#Region "IRPAuthBridge"

    Public Function GetInfoEmail() As String Implements IRPAuthBridge.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function

    ''' <summary>
    ''' The licence is re-initialized after the purchase page is opened so WorkspaceState reflects
    ''' any change.
    ''' </summary>
    Public Sub ShowActivateSupportForm() Implements IRPAuthBridge.ShowActivateSupportForm
        LicenseManager3.OpenDordadorBuyPage()
        WorkspaceState.InitializeLicense()
    End Sub

#End Region

#End Region

#Region "private methods"

    ''' <summary>
    ''' If shell execution of the URL throws, the error is logged and the URL is handed to a fixed
    ''' browser executable. An exception from that fallback is not caught here.
    ''' </summary>
    Public Sub OpenSite(url As String) Implements IRPAuthBridge.OpenSite
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            Process.Start("iexplore.exe", url)
        End Try
    End Sub

    ''' <summary>
    ''' The lookup in FileStorageBO runs only while the cache is null or empty; later calls return
    ''' the stored path.
    ''' </summary>
    Private Function GetManagerFolderPathToResultDocs() As String
        If String.IsNullOrEmpty(_resultDocsDirName) Then
            Dim managerFolderPath As String = FileStorageBO.GetManagerFolderPath(_managerId, Nothing)
            _resultDocsDirName = Path.Combine(managerFolderPath, DIR_NAME)
        End If
        Return _resultDocsDirName
    End Function

    Private Function GetPathToResultDocsFileByDate(fileDate As Date) As String
        Dim managerFolderPath As String = GetManagerFolderPathToResultDocs()
        ' CreateDirectory does nothing if the folder already exists, so calling this per file is
        ' harmless and guarantees the write target exists.
        Directory.CreateDirectory(managerFolderPath)
        ' The date becomes four-digit year, month and day joined by underscores with the time
        ' dropped, so two keys on the same calendar day map to the same file.
        Return Path.Combine(managerFolderPath, String.Format(FILE_NAME, fileDate.ToString("yyyy_MM_dd")))
    End Function

#End Region

#Region "constants"

    ''' <summary>
    ''' The {0} placeholder receives the formatted date from GetPathToResultDocsFileByDate.
    ''' </summary>
    Private Const FILE_NAME As String = "Закрывающие_документы_{0}.zip"
    Private Const DIR_NAME As String = "Закрывающие документы"

#End Region

End Class
End Namespace
