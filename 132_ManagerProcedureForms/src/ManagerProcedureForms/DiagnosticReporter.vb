' Sends a diagnostic report as a background task, built from a captured exception and the current
' manager's name, to the upload address held in settings. Either constructor stores the
' exception's class name, message and stack trace, then calls DisableRepeat; DoWork starts the
' worker, whose DoWork event runs SendDiagnostic. When file collection is on, which only the
' EventArgs constructor leaves set, SendDiagnostic first runs UserInfo.exe and attaches the
' archive it leaves in the temp folder. GetManagerFullName is Shared and works without an
' instance.
Imports System.ComponentModel

Namespace ManagerProcedureForms
    Public Class DiagnosticReporter
        Inherits ScheduledTask

        Private _exceptionClassName As String = Nothing
        Private _exceptionMessage As String = Nothing
        Private _exceptionStackTrace As String = Nothing
        Private _moduleName As String = Nothing
        Private _collectDiagnosticFiles As Boolean = True
        Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DiagnosticReporter))

        Public Sub New(args As EventArgs)
            ' Arguments of any other type, or a null exception object, leave the exception fields
            ' Nothing, and the report is still sent.
            Dim tException As UnhandledExceptionEventArgs = TryCast(args, UnhandledExceptionEventArgs)
            If Not tException Is Nothing AndAlso Not tException.ExceptionObject Is Nothing Then
                Dim managerException As System.Exception = CType(tException.ExceptionObject, System.Exception)
                _exceptionClassName = managerException.GetType().FullName
                _exceptionMessage = managerException.Message
                _exceptionStackTrace = managerException.StackTrace.ToString
            End If

            DisableRepeat()

        End Sub

        Public Sub New(exceptionClassName As String, exceptionMessage As String, exceptionStackTrace As String, Optional ByVal moduleName As String = Nothing)
            _exceptionClassName = exceptionClassName
            _exceptionMessage = exceptionMessage
            _exceptionStackTrace = exceptionStackTrace
            _moduleName = moduleName
            ' Reports built from strings skip the external tool and the archive, so only the text
            ' fields are sent.
            _collectDiagnosticFiles = False

            DisableRepeat()

        End Sub

        Protected Overrides Sub DoWork()
            StartWorker()
        End Sub

        Public Shared Function GetManagerFullName() As String
            Try
                Dim managerId As Guid = WorkspaceState.CurrentManagerId
                ' Falls back to the last manager saved in settings when none is selected now. With
                ' neither, and on any exception, the placeholder "Неизвестно" is returned, whereas
                ' a manager id with no row gives an empty string.
                If Guid.Empty = managerId Then managerId = OBVEVO.Common.Settings.Instance.ALastManager
                If Guid.Empty = managerId Then Return "Неизвестно"
                Dim managerData As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(managerId)
                If managerData.Manager.Count = 0 Then Return String.Empty
                Dim managerRow As OBVEVO.Data.ManagerDS.ManagerRow = managerData.Manager(0)
                If managerRow Is Nothing Then Return String.Empty
                Dim firstname As String = String.Empty
                Dim middlename As String = String.Empty
                Dim lastname As String = String.Empty
                If Not managerRow.IsfirstnameNull Then firstname = managerRow.firstname
                If Not managerRow.IsmiddlenameNull Then middlename = managerRow.middlename
                If Not managerRow.IslastnameNull Then lastname = managerRow.lastname
                ' There are always two separating spaces, so a missing middle name leaves a
                ' trailing space.
                Return String.Format("{0} {1} {2}", lastname, firstname, middlename)
            Catch ex As Exception
                Log.Error(ex)
            End Try
            Return "Неизвестно"

        End Function

        Private Sub SendDiagnostic(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
            Try
                Log.Debug("Начало отправки диагностики!")
                ' Without a reachable link the method ends here, and the Finally block still logs
                ' the end.
                If Not OBVEVO.Common.Settings.VerifyingAccessLink("") Then
                    Log.Debug("Отправка диагностики прервана. Нет соединение с интернетом.")
                    Return
                End If

                OBVEVO.Support.DiagnosticAPI.URLToUploadDiagnostic = OBVEVO.Common.Settings.Instance.ALinkToDiagnostic
                ' A missing URL is only logged; the send still goes ahead.
                If String.IsNullOrEmpty(OBVEVO.Support.DiagnosticAPI.URLToUploadDiagnostic) Then Log.Error("Не указан url для передачи диагностики")

                Const AgentName As String = "AMA"
                Dim extraInfo As OBVEVO.Support.DiagnosticExtraInfo = _
                    New OBVEVO.Support.DiagnosticExtraInfo(GetManagerFullName(), AgentName, OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL) With { _
                    .Exception_ClassName = _exceptionClassName,
                    .Exception_Message = _exceptionMessage,
                    .Exception_StackTrace = _exceptionStackTrace,
                    .Module = _moduleName,
                    .ContractNumber = LicenseManager2.DefaultContractNumber _
                    }

                If _collectDiagnosticFiles Then
                    Dim launcherPath As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "UserInfo.exe")
                    ' A missing launcher is logged, but the start is still tried; the exception
                    ' Process.Start then throws lands in the Catch below.
                    If Not System.IO.File.Exists(launcherPath) Then Log.ErrorFormat("Файл {0} (файл запуска диагностики) не найден", launcherPath)

                    Dim diagnosticProcess As New Process()
                    diagnosticProcess.StartInfo.FileName = launcherPath
                    diagnosticProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

                    diagnosticProcess.Start()
                    ' Waiting blocks the worker thread until the tool exits, so the archive is in
                    ' place before it is checked.
                    diagnosticProcess.WaitForExit()

                    Dim archivePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "diagnostic.zip")
                    ' A missing archive cancels the whole send, not just the attachment.
                    If Not System.IO.File.Exists(archivePath) Then
                        Log.Error(String.Format("Файл {0} (архив диагностики) не найден", archivePath))
                        Return
                    End If

                    extraInfo.Files.Add(archivePath)
                End If

                OBVEVO.Support.DiagnosticAPI.[Send](extraInfo)
            Catch ex As Exception
                Log.Error(ex)
            Finally
                Log.Debug("Конец отправки диагностики!")

            End Try
        End Sub

    End Class
End Namespace
