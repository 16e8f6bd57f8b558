' Exports one procedure to an XML file on a background thread. The constructor only stores the
' ids, target file name, version, settings and builder flag. Export starts a worker on StartExport
' with a fresh ManualResetEvent. The worker creates an XmlWriter, sets the ProcArgs state and
' initial progress, and passes the writer, settings, ids and the LogAction callback to
' ExportProcedureController.SetDataInFile. The Writer field, the ExportEnd event and CurrentThread
' are shared with ExportCancel, which closes the writer and aborts the worker, and with Dispose.
Imports System.Xml
Imports System.Threading
Imports log4net
Imports OBVEVO.Common

Namespace OBVEVO.Interop
''' <summary>
''' Класс реализует экспорт процедуры
''' </summary>
''' <remarks></remarks>
Public Class ProcedureExport
    Inherits Common.CS.Sys.ThreadProc

#Region " Constructor "

    Sub New(ByVal manProc As Guid, ByVal deptorId As Guid, ByVal procedure As Guid, _
            ByVal fileName As String, ByVal version As String, _
            ByVal setting As ExportProcedureSetting, _
            Optional ByVal isBuilderDeptor As Boolean = False)

        _manProcGuid = manProc
        _deptorId = deptorId
        _thisProcedure = procedure
        _filename = fileName
        _version = version
        ' A ReadOnly field may be assigned in the constructor; this replaces the instance created
        ' by the field initializer.
        _exportProcedureSettings = setting
        _isBuilderDeptor = isBuilderDeptor
    End Sub

#End Region

#Region " Private fields "

    ''' <summary>
    ''' Shared log4net logger; WriterLog below receives separate step texts, including blank
    ''' separator lines.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ProcedureExport))

    ' Параметры экспорта процедуры.
    Private ReadOnly _exportProcedureSettings As New ExportProcedureSetting

    Private WriterLog As New OBVEVO.Common.WriteLog

    Private ReadOnly Property GetExportProcedureSetting As ExportProcedureSetting
        Get
            Return _exportProcedureSettings
        End Get
    End Property

    ' Внутренняя переменная.
    Private _filename As String
    ' Обьявляем нужные нам переменный
    Dim Writer As XmlWriter

    Private _version As String

    ' Id процедуры Управляющей компании.
    Private _manProcGuid As Guid
    ' Id процедуры.
    Private _deptorId As Guid
    ''' <summary>
    ''' Procedure id from the constructor's procedure argument; Dispose resets it to Guid.Empty.
    ''' </summary>
    Private _thisProcedure As Guid

    ''' <summary>
    ''' Placeholder until Export replaces it with a fresh event for each run.
    ''' </summary>
    Private ExportEnd As New ManualResetEvent(False)

    ' Признак машиностроителей.
    Private _isBuilderDeptor As Boolean

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Осовобождение ресурсов
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose()
        ' Writer is still Nothing if no export ever created it.
        If Writer IsNot Nothing Then Writer.Close()
        _deptorId = Guid.Empty
        _manProcGuid = Guid.Empty
        _thisProcedure = Guid.Empty
    End Sub

    ''' <summary>
    '''  Запускает поток выполнения
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Export()
        CurrentThread = New Thread(AddressOf StartExport)
        ' The new unsignaled event is both stored in the field and passed to the worker as its
        ' argument, so ExportCancel and StartExport act on the same instance.
        ExportEnd = New ManualResetEvent(False)
        CurrentThread.Start(ExportEnd)
        ' Blocks the caller for a fixed 1.5 seconds; nothing here waits on the worker's actual
        ' progress.
        System.Threading.Thread.Sleep(1500)
    End Sub

    ''' <summary>
    ''' Отменяет экспорт процедуры
    ''' </summary>
    ''' <param name="form">Форма</param>
    ''' <remarks></remarks>
    Public Sub ExportCancel(ByVal form As Form)
        ' The writer is closed and the cancel state published before the worker is aborted.
        ExportEnd.Reset()
        Writer.Close()
        ProcArgs.State = Common.CS.Sys.State.CancelProcess
        ProcArgs.CanCanceled = True
        CurrentThread.Abort()
    End Sub

    ''' <summary>
    ''' Вывод сообщений лога
    ''' </summary>
    ''' <param name="messageText">Сообщение</param>
    ''' <param name="countProgress">Количество прогресса</param>
    ''' <remarks></remarks>
    Public Sub LogAction(Optional messageText As String = Nothing, Optional ByVal countProgress As Integer = 0)
        If Not String.IsNullOrEmpty(messageText) Then
            Log.Info(messageText)
        End If

        If ProcArgs IsNot Nothing Then
            ' Zero or negative amounts are ignored, so this method never lowers progress; e.g.
            ' Count 4 plus LogAction(, 3) gives 7.
            If countProgress > 0 Then
                ProcArgs.Count += countProgress
            End If
        End If
    End Sub

    ''' <summary>
    ''' Запускает процесс экспорта процедуры
    ''' </summary>
    ''' <param name="objectToEvent"></param>
    ''' <remarks></remarks>
    Sub StartExport(ByVal objectToEvent As Object)

        Try
            ' This local shadows the ExportEnd field but holds the instance Export created.
            Dim ExportEnd As ManualResetEvent = CType(objectToEvent, ManualResetEvent)
            ' When the state already reads EndProcess the export is skipped and only the Finally
            ' logging runs; enum values are compared by name.
            If ProcArgs.State.ToString() <> OBVEVO.Common.CS.Sys.State.EndProcess.ToString Then
                WriterLog.WriteLogText("Экспорт процедуры")
                Log.Info("Начат экспорт процедуры")
                WriterLog.WriteLogText("")


                'Создание настроек. Если включить флаг Indent, то можно делать табуляцию, но файл размером больше. Флаг ConformanceLevel, сделан чтоб можно было склеивать несколько файлов
                Dim Xmlwsettings As XmlWriterSettings = New XmlWriterSettings()
                Xmlwsettings.Indent = True
                Xmlwsettings.ConformanceLevel = ConformanceLevel.Fragment
                ' Creates or overwrites the file at _filename; ProcArgs.Count then starts at 4 and
                ' grows as the controller calls LogAction.
                Writer = XmlWriter.Create(_filename, Xmlwsettings)

                'Собираем данные из базы
                ProcArgs.State = OBVEVO.Common.CS.Sys.State.StartProcess
                '  Инициализируем прогресбар
                ProcArgs.Count = 4
                'Запись данных процедуры
                Controllers.ExportProcedureController.SetDataInFile(Writer, GetExportProcedureSetting, _
                                                                    _manProcGuid, _deptorId, _thisProcedure, _isBuilderDeptor, _version, AddressOf LogAction)

                ' Closing flushes the written data before the state reports EndProcess.
                Writer.Close()
                ProcArgs.State = CS.Sys.State.EndProcess
                ExportEnd.Close()
                Log.Info("Экспорт завершён")
            End If

        Catch ex As Exception
            ' Reports the failure through ProcArgs and both logs.
            ProcArgs.State = OBVEVO.Common.CS.Sys.State.ErrorProcess
            Log.Error("Произошла ошибка во время экспорта процедуры:", ex)
            WriterLog.WriteLogText("Произошла ошибка:")
            WriterLog.WriteLogText(ex.Message)
            If Writer IsNot Nothing Then Writer.Close()
            ' CurrentThread is this worker, so Abort raises ThreadAbortException here; the Finally
            ' block still runs.
            CurrentThread.Abort()
        Finally
            ' Runs after success, after a skipped export and after an error.
            Log.Info("Экспорт закончен.")
            WriterLog.WriteLogText("")
            WriterLog.WriteLogText("Экспорт закончен.")
        End Try


    End Sub

#End Region

End Class

End Namespace
