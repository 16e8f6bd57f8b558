' Runs one procedure import on a background thread: it reads and parses the import file, gives the
' parsed model new manproc and debtor ids, deep-copies it, transforms the copy, then saves the
' copy together with the untouched original inside one ReadCommitted transaction on the shared
' connection. Progress goes to ProcArgs, with State set at the start, end or error and Count
' moving from 10 to 40, 70 and finally 100. ImportCancel aborts the worker thread and rolls back.
' _transactionLock is held around the whole save and around every rollback, so a cancel cannot
' roll back while the save is still using the transaction.
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Common
Imports log4net
Imports System.Threading
Imports System.IO
Imports GARTARO.Domain
Imports OBVEVO.Data
Imports OBVEVO.Interop.Controllers
Imports OBVEVO.Domain.Declension

Namespace OBVEVO.Interop
Public Class ImportProcedure
    Inherits ThreadProc
    Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(ImportProcedure))
    ''' <summary>
    ''' Set only by the constructor and copied into the parsed model as its ManagerId.
    ''' </summary>
    Private ReadOnly _managerId As Guid
    ''' <summary>
    ''' This field, _procedureId and _manProcId stay Guid.Empty until StartImport has parsed the
    ''' file, so their getters return Guid.Empty before that point.
    ''' </summary>
    Private _debtorId As Guid
    Private _procedureId As Guid
    Private _manProcId As Guid
    Private ReadOnly _writeLog As New WriteLog()
    Private ReadOnly _fileName As String
    Private ReadOnly _user As User
    ''' <summary>
    ''' The constructor replaces this initial instance with the settings passed in.
    ''' </summary>
    Private ReadOnly _setting As New ImportProcedureSetting()
    ''' <summary>
    ''' The parsed model before UpdateData runs; SaveDataInDB gets it next to the transformed copy.
    ''' </summary>
    Private _originalData As ImportProcedureModel
    Private _importData As ImportProcedureModel

    Private _declensions As Dictionary(Of Guid, DeclensionFIOInfo) _
        = New Dictionary(Of Guid, DeclensionFIOInfo)()


    ''' <summary>Блокировка на время запуска импорта.</summary>
    Private _importEvent As ManualResetEvent = New ManualResetEvent(False)

    ''' <summary>Обернутая транзакция для отката импорта, если что-то пойдет не так.</summary>
    Private _transaction As IDbTransaction

    ''' <summary>
    ''' Reentrant: RollbackTransaction can take it again on the worker thread while the save block
    ''' already holds it.
    ''' </summary>
    Private ReadOnly _transactionLock As New Object()

    Public Function GetUser() As User
        Return Me._user
    End Function

    Public Function GetManagerId() As Guid
        Return Me._managerId
    End Function

    Public Function GetDebtorId() As Guid
        Return Me._debtorId
    End Function

    Public Function GetProcedureId() As Guid
        Return Me._procedureId
    End Function

    Public Function GetManProcId() As Guid
        Return Me._manProcId
    End Function

    Private ReadOnly Property GetImportProcedureSetting() As ImportProcedureSetting
        Get
            Return Me._setting
        End Get
    End Property

    Private ReadOnly Property GetImportProcedureData() As ImportProcedureModel
        Get
            Return Me._importData
        End Get
    End Property

    ''' <summary>
    ''' Метод создания процедуры на основании нового файла импорта (новый файл импорта).
    ''' </summary>
    ''' <param name="managerID">Ид. арбитражного управляющего</param>
    ''' <param name="user">Пользователь</param>
    ''' <param name="fileName">Путь к файлу импорта процедуры</param>
    ''' <param name="setting">Настройки импорта процедуры</param>
    Public Sub New(ByVal managerID As Guid, ByVal user As User, ByVal fileName As String, ByVal setting As ImportProcedureSetting)
        Me._managerId = managerID
        Me._user = user
        Me._setting = setting
        Me._fileName = fileName
    End Sub

    ''' <summary>
    '''   Импорт общих сведений
    ''' </summary>
    Public Sub Import()
        ' StartImport gets the event as its thread argument; the caller returns after a one-second
        ' pause while the import keeps running.
        Me.CurrentThread = New Thread(AddressOf Me.StartImport)
        ' A new event is made for each run. The worker closes it when the run ends.
        _importEvent = New ManualResetEvent(False)
        Me.CurrentThread.Start(_importEvent)

        Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Остановив импорт, включаем блокировку, отменяем транзакцию и убиваем процесс
    ''' </summary>
    Public Sub ImportCancel()
        Me._importEvent.Reset()

        ' CancelProcess is set before the thread is aborted, so the state is already updated when
        ' the abort takes effect.
        Me.ProcArgs.State = State.CancelProcess
        Me.ProcArgs.CanCanceled = True

        ' убиваем процесс
        If Not Me.CurrentThread Is Nothing Then
            Me.CurrentThread.Abort()
        End If

        ' The rollback waits for the worker to leave the transaction, so no open transaction is
        ' left on the shared connection.
        Me.RollbackTransaction()

    End Sub


    ''' <summary>
    '''   Запуск импорта общих сведений
    ''' </summary>
    Public Sub StartImport(ByVal objectToEvent As Object)
        ' The ManualResetEvent passed in by Import; the Finally below closes it on every path.
        Dim prEv As ManualResetEvent = CType(objectToEvent, ManualResetEvent)
        Try
            ' Импортируем процедуру
            _log.Info("Импорт процедуры")
            _log.Info("")
            _writeLog.WriteLogText("Импорт процедуры")
            _writeLog.WriteLogText("")

            ' A missing file ends with EndProcess rather than ErrorProcess, and no transaction is
            ' opened.
            If File.Exists(_fileName) = False Then
                _log.Info("Не найден файл: " & _fileName)
                _log.Info("")
                _log.Info("Импорт закончен.")

                _writeLog.WriteLogText("Не найден файл: " & _fileName)
                _writeLog.WriteLogText("")
                _writeLog.WriteLogText("Импорт закончен.")

                Me.ProcArgs.State = State.EndProcess

                Return
            End If

            Me.ProcArgs.State = State.StartProcess
            ' Progress starts at 10 and gains 30 after each of the three stages: 10, 40, 70, 100.
            Me.ProcArgs.Count = 10


            ' 1 получаем данные
            _log.Info("Импорт процедуры - чтение данных из файла..")
            Me._originalData = ImportProcedureController.GetAndParseDataFromFile(_fileName, GetImportProcedureSetting)

            ' создаем idшники
            Me._originalData.ManProcId = Guid.NewGuid()
            Me._originalData.ManagerId = GetManagerId()
            Me._originalData.DebtorId = Guid.NewGuid()
            Me._originalData.User = GetUser()

            ' делаем глубокую копию
            Me._importData = Me._originalData.GetClone()

            ' заполняем данными поля
            Me._manProcId = Me._importData.ManProcId
            Me._debtorId = Me._importData.DebtorId
            ' Taken from the first ManagerProcedure row; if that table is empty this throws and
            ' the outer Catch sets ErrorProcess.
            Me._procedureId = Me._importData.ManagerProcedureDS.ManagerProcedure(0).procedure_id

            _log.Info("Импорт процедуры - чтение данных из файла - успешно")
            Me.ProcArgs.Count += 30

            ' 2 изменяем данные
            _log.Info("Импорт процедуры - преобразование данных..")
            ' Only the clone is changed; _originalData keeps the file contents as parsed.
            ImportProcedureController.UpdateData(GetImportProcedureData, GetImportProcedureSetting)
            _log.Info("Импорт процедуры - преобразование данных - успешно")
            Me.ProcArgs.Count += 30

            ' 3 сохраняем в БД
            _log.Info("Импорт процедуры - сохранение данных в базу..")

            SyncLock _transactionLock
                Try
                    ' Kept in a field so that ImportCancel can roll it back from another thread.
                    Me._transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    ImportProcedureController.SaveDataInDB(GetImportProcedureData, Me._originalData, GetImportProcedureSetting, Me._transaction)
                    Me._transaction.Commit()

                Catch ex As Exception
                    ' Taking the lock again here does not deadlock, because the worker already
                    ' holds it; the rethrow passes the error to the outer Catch.
                    Me.RollbackTransaction()

                    Throw
                End Try
            End SyncLock


            _log.Info("Импорт процедуры - сохранение данных в базу - успешно")

            Me.ProcArgs.Count += 30

            Me.ProcArgs.State = State.EndProcess
            _log.Info("Импорт закончен.")

            _writeLog.WriteLogText("")
            _writeLog.WriteLogText("Импорт закончен.")
        Catch ex As Exception
            ' Every failure from parsing, transforming or saving ends here with the exception text
            ' in ProcArgs.Message.
            Me.ProcArgs.State = State.ErrorProcess
            Me.ProcArgs.Message = ex.Message

            _log.Error("Произошла ошибка во время импорта процедуры:", ex)
            _writeLog.WriteLogText("Произошла ошибка:")
            _writeLog.WriteLogText(ex.Message)

            Alert.Error(String.Format("Произошла ошибка во время импорта процедуры. Причина - ""{0}"".", ex.Message), ex, Nothing)
        Finally
            ' Closing the event here means it is disposed after every run: success, missing file
            ' or error.
            prEv.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Откатываем транзакцию если такая есть
    ''' </summary>
    Private Sub RollbackTransaction()
        SyncLock _transactionLock
            Try
                ' Does nothing when no transaction exists; if Rollback throws, the error is
                ' swallowed and the field is not cleared.
                Me._transaction?.Rollback()
                Me._transaction = Nothing
            Catch
            End Try
        End SyncLock
    End Sub
End Class
End Namespace
