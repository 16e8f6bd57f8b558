' Turns a court procedure, given either as an in-memory info object or as a stored procedure id,
' into a valvinia.mod.Процедура with its debtor and manager, and passes it with a root event to
' valvinia.mod.Modules.Instance. Each public method builds the object through a PrepareProcedure
' overload. If building throws or returns Nothing, the public method logs and drops the
' notification; otherwise it calls NotifyModules. NotifyModules disables the owner form, shows a
' progress window and runs InvokeModules on a background delegate while pumping UI messages on the
' calling thread. Errors raised by modules, or by the call itself, are queued to
' TaskScheduler.Instance.
Imports log4net
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Namespace CreditorClaims
Public Class ModuleNotifier
    Private Shared Logger As ILog = LogManager.GetLogger(GetType(ModuleNotifier))

    ''' <summary>
    ''' Debtor data comes from procedureInfo itself; only the manager is read from the database. A
    ''' preparation failure is logged and ends the call without notifying. owner may be Nothing, in
    ''' which case NotifyModules looks up the main form.
    ''' </summary>
    Public Sub NotifyRegistered(ByVal procedureInfo As CourtProcedureInfo, ByVal owner As Form)
        Dim procedure As valvinia.mod.Процедура = Nothing

        Try
            procedure = PrepareProcedure(procedureInfo)
        Catch ex As Exception
            Logger.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC о регистрации процедуры.", ex)
        End Try

        If procedure IsNot Nothing Then
            NotifyModules(valvinia.mod.Корневое_событие.ПроцедураЗарегистрирована, procedure, owner)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as NotifyRegistered, but every part of the procedure is reloaded from the database
    ''' by manProcId, so the record must already be saved.
    ''' </summary>
    Public Sub NotifyRegisteredById(ByVal manProcId As Guid, ByVal owner As Form)
        Dim procedure As valvinia.mod.Процедура = Nothing

        Try
            procedure = PrepareProcedure(manProcId)
        Catch ex As Exception
            Logger.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC о регистрации процедуры.", ex)
        End Try

        If procedure IsNot Nothing Then
            NotifyModules(valvinia.mod.Корневое_событие.ПроцедураЗарегистрирована, procedure, owner)
        End If
    End Sub

    ''' <summary>
    ''' Uses the id-based loader, so it must run while the procedure, debtor and manager rows still
    ''' exist; if any is missing, nothing is sent.
    ''' </summary>
    Public Sub NotifyDeleted(ByVal manProcId As Guid, ByVal owner As Form)
        Dim procedure As valvinia.mod.Процедура = Nothing

        Try
            procedure = PrepareProcedure(manProcId)
        Catch ex As Exception
            Logger.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC об удалении процедуры.", ex)
        End Try

        If procedure IsNot Nothing Then
            NotifyModules(valvinia.mod.Корневое_событие.ПроцедураУдалена, procedure, owner)
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing when ManagerId matches no manager row; other lookup errors propagate to the
    ''' caller's Catch.
    ''' </summary>
    Private Function PrepareProcedure(ByVal procedureInfo As CourtProcedureInfo) As valvinia.mod.Процедура
        Dim managerInfo = ManagerBO.GetById(procedureInfo.ManagerId)

        If managerInfo.Manager.Count = 0 Then
            Return Nothing
        End If

        Dim managerRow = managerInfo.Manager(0)

        Dim manager = PrepareManager(managerRow)

        Dim debtor As New valvinia.mod.Должник

        debtor.фамилия = procedureInfo.Debtor.LastName
        debtor.имя = procedureInfo.Debtor.FirstName
        debtor.отчество = procedureInfo.Debtor.MiddleName
        debtor.ama_id = procedureInfo.Debtor.Id.ToString()
        debtor.ИНН = procedureInfo.Debtor.Inn
        debtor.ОГРН = procedureInfo.Debtor.Ogrn
        debtor.СНИЛС = procedureInfo.Debtor.Snils
        debtor.наименование = procedureInfo.Debtor.ShortName
        debtor.полное_наименование = procedureInfo.Debtor.FullName

        ' The stored procedure id is first mapped to a system procedure id, then to the
        ' ManagerProcedureType that drives both SetPersonType and SetProcedureType.
        Dim procedureType = DBCommon.GetProcedureType(ProcedureBO.GetSystemProcedureIdById(procedureInfo.ProcedureType), Nothing)

        SetPersonType(debtor, procedureType)

        Dim procedure As New valvinia.mod.Процедура

        procedure.должник = debtor
        procedure.АУ = manager
        procedure.ama_id = procedureInfo.ManProcId.ToString()

        SetProcedureType(procedure, procedureType)

        Return procedure
    End Function

    ''' <summary>
    ''' Loads three rows in order (manager-procedure, debtor, manager) and returns Nothing as soon
    ''' as any lookup yields no rows; only the first row of each result is used.
    ''' </summary>
    Private Function PrepareProcedure(ByVal manProcId As Guid) As valvinia.mod.Процедура
        Dim procData = ManagerProcedureBO.GetByManProcId(manProcId)

        If procData.ManagerProcedure.Count = 0 Then
            Return Nothing
        End If

        Dim procRow = procData.ManagerProcedure(0)

        Dim debtorData = DeptorBO.GetById(procRow.deptor_id)

        If debtorData.Deptor.Count = 0 Then
            Return Nothing
        End If

        Dim debtorRow = debtorData.Deptor(0)

        Dim debtor = PrepareDebtor(debtorRow)

        Dim managerData = ManagerBO.GetById(procRow.manager_id)

        If managerData.Manager.Count = 0 Then
            Return Nothing
        End If

        Dim managerRow = managerData.Manager(0)

        Dim manager = PrepareManager(managerRow)

        Dim procedureType = DBCommon.GetProcedureType(ProcedureBO.GetSystemProcedureIdById(procRow.procedure_id), Nothing)

        SetPersonType(debtor, procedureType)

        Dim procedure As New valvinia.mod.Процедура

        procedure.должник = debtor
        procedure.АУ = manager
        procedure.ama_id = procRow.manproc_id.ToString()

        SetProcedureType(procedure, procedureType)

        Return procedure
    End Function

    Private Function PrepareManager(ByVal row As ManagerDS.ManagerRow) As valvinia.mod.АУ
        Dim manager As New valvinia.mod.АУ

        manager.фамилия = row.lastname
        manager.имя = row.firstname
        manager.отчество = row.middlename
        manager.ИНН = row.inn
        manager.ama_id = row.manager_id.ToString()

        Return manager
    End Function

    Private Function PrepareDebtor(ByVal row As DeptorDS.DeptorRow) As valvinia.mod.Должник
        Dim debtor As New valvinia.mod.Должник

        debtor.фамилия = row.last_name
        debtor.имя = row.first_name
        debtor.отчество = row.middle_name
        debtor.ama_id = row.deptor_id.ToString()
        debtor.ИНН = row.inn
        debtor.ОГРН = row.ogrn
        debtor.СНИЛС = row.snils
        debtor.наименование = row.name
        debtor.полное_наименование = row.fullname

        Return debtor
    End Function

    ''' <summary>
    ''' DebtRestructuring, PropertyRealization and DeceasedDebtor give тип_лица Юр; every other
    ''' type, including values not named here, gives Физ.
    ''' </summary>
    Private Sub SetPersonType(ByVal debtor As valvinia.mod.Должник, ByVal procedureType As DBCommon.ManagerProcedureType)
        If procedureType = DBCommon.ManagerProcedureType.DebtRestructuring OrElse procedureType = DBCommon.ManagerProcedureType.PropertyRealization OrElse procedureType = DBCommon.ManagerProcedureType.DeceasedDebtor Then
            debtor.тип_лица = valvinia.mod.Тип_лица.Юр
        Else
            debtor.тип_лица = valvinia.mod.Тип_лица.Физ
        End If
    End Sub

    ''' <summary>
    ''' Several old and new enum values collapse to one Тип_процедуры; a type not listed in any Case
    ''' leaves тип_процедуры at whatever value a new Процедура holds.
    ''' </summary>
    Private Sub SetProcedureType(ByVal procedure As valvinia.mod.Процедура, ByVal procedureType As DBCommon.ManagerProcedureType)
        Select Case procedureType
            Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                procedure.тип_процедуры = valvinia.mod.Тип_процедуры.Наблюдение
            Case DBCommon.ManagerProcedureType.AbsentDebtor, DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                procedure.тип_процедуры = valvinia.mod.Тип_процедуры.ВнешнееУправления
            Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings
                procedure.тип_процедуры = valvinia.mod.Тип_процедуры.Реализация
            Case DBCommon.ManagerProcedureType.DebtRestructuring
                procedure.тип_процедуры = valvinia.mod.Тип_процедуры.Ликвидируемый
            Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                procedure.тип_процедуры = valvinia.mod.Тип_процедуры.СудП
        End Select
    End Sub

    Private Sub NotifyModules(ByVal rootEvent As valvinia.mod.Корневое_событие, ByVal procedure As valvinia.mod.Процедура, ByVal owner As Form)
        ' An event not covered below keeps the empty message in the progress window.
        Dim message As String = ""

        Select Case rootEvent
            Case valvinia.mod.Корневое_событие.ПроцедураЗарегистрирована
                message = "Оповещение модулей LORDATEC о регистрации процедуры.."
            Case valvinia.mod.Корневое_событие.ПроцедураИзменена
                message = "Оповещение модулей LORDATEC об изменении данных по процедуре.."
            Case valvinia.mod.Корневое_событие.ПроцедураУдалена
                message = "Оповещение модулей LORDATEC об удалении процедуры.."
        End Select

        ' Falls back to the first open form whose runtime type is exactly MainForm2; if none is
        ' open, the form lock is skipped and Progress.Start receives Nothing as owner.
        If owner Is Nothing Then
            owner = FindMainForm()
        End If

        If owner IsNot Nothing Then
            'блокируем форму
            owner.Enabled = False
            owner.UseWaitCursor = True
            owner.Cursor = Cursors.WaitCursor
        End If

        Dim sw As New Stopwatch()
        ' Minimum time, in milliseconds, the progress window stays open even when the modules
        ' finish faster.
        Dim minTimeoutToCloseBuzyWindow As Integer = 1000

        Try
            ' Запустим фоновый процесс оповещения модулей LORDATEC
            ' открываем прогресс
            Progress.Start(owner, "Оповещение модулей LORDATEC о событии связанном с процедурой", message, False, False)

            ' BeginInvoke runs InvokeModules on a thread-pool thread; no callback is given, and
            ' completion is detected only by polling IsCompleted below.
            Dim asyncResult = New Action(Of valvinia.mod.Корневое_событие, valvinia.mod.Процедура)(AddressOf InvokeModules).BeginInvoke(rootEvent, procedure, Nothing, Nothing)

            sw.Start()

            'Пока не закончится фоновое задание или не пройдёт минимальное время
            While Not asyncResult.IsCompleted OrElse sw.ElapsedMilliseconds < minTimeoutToCloseBuzyWindow
                System.Windows.Forms.Application.DoEvents()
            End While

        Finally
            ' Runs even if Progress.Start throws, so the owner form is not left disabled with a
            ' wait cursor.
            If owner IsNot Nothing Then
                'разблокируем форму
                owner.Enabled = True
                owner.UseWaitCursor = False
                owner.Cursor = Cursors.Default
            End If

            Try
                sw.Stop()
            Catch
            End Try
            'закрываем окно выполнения оповещения модулей (фоновое задание)
            Progress.CloseP()
        End Try


    End Sub

    ''' <summary>
    ''' Runs on the background thread. The error handler is attached for the duration of this call
    ''' only and detached in Finally, so repeated notifications do not stack handlers on the shared
    ''' Modules instance.
    ''' </summary>
    Private Sub InvokeModules(ByVal rootEvent As valvinia.mod.Корневое_событие, ByVal procedure As valvinia.mod.Процедура)
        Try
            AddHandler valvinia.mod.Modules.Instance.Ошибка_при_вызове_модуля, AddressOf OnModuleInvokeError

            ' The modules are pointed at this application's connection string before the event is
            ' raised.
            valvinia.mod.Modules.Instance.use_db(DB.g_Connection.ConnectionString)

            valvinia.mod.Modules.Instance.on_Процедура(rootEvent, procedure)
        Catch ex As Exception
            Dim rootEventName = System.Enum.GetName(GetType(valvinia.mod.Корневое_событие), rootEvent)

            Logger.Error($"Произошла ошибка при вызове метода on_Процедура для всех модулей. Тип события: {rootEventName}. Идентификатор процедуры: {procedure.ama_id}.", ex)

            AddLogEntry(GetType(ModuleNotifier).FullName, ex.Message, ex.StackTrace)

        Finally
            RemoveHandler valvinia.mod.Modules.Instance.Ошибка_при_вызове_модуля, AddressOf OnModuleInvokeError
        End Try
    End Sub

    ''' <summary>
    ''' Handler for per-module failures reported by Modules; each is queued with its module name.
    ''' Finished tasks are pruned only when the scheduler is not busy.
    ''' </summary>
    Private Sub OnModuleInvokeError(ByVal [error] As valvinia.mod.ModuleInvokeException)
        Dim logger = TaskScheduler.Instance
        logger.QueueMessage([error].ClassName, [error].Message, [error].StackTrace, [error].ModuleName)
        If Not logger.IsBusy Then
            logger.RemoveFinishedTasks()
        End If
    End Sub

    ''' <summary>
    ''' Same queueing as OnModuleInvokeError, but passes Nothing as the module name because the
    ''' failure is not tied to one module.
    ''' </summary>
    Private Sub AddLogEntry(ByVal className As String, ByVal message As String, ByVal stackTrace As String)
        Dim logger = TaskScheduler.Instance
        logger.QueueMessage(className, message, stackTrace, Nothing)
        If Not logger.IsBusy Then
            logger.RemoveFinishedTasks()
        End If
    End Sub

    ''' <summary>
    ''' Exact type comparison: a form derived from MainForm2 does not match. Returns the first match
    ''' in OpenForms order.
    ''' </summary>
    Private Function FindMainForm() As Form
        Dim formType = GetType(MainForm2)

        For Each openForm As Form In System.Windows.Forms.Application.OpenForms
            If openForm.GetType().Equals(formType) Then
                Return openForm
            End If
        Next

        Return Nothing
    End Function
End Class

End Namespace
