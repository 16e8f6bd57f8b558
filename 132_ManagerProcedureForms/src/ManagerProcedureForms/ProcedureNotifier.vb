' Builds a Процедура object describing a manager's procedure and passes it to the on_Процедура
' method of the Modules singleton together with an add or delete event. The data comes either from
' a CourtProcedureInfo or from a procedure identifier looked up in the database. Each public
' method first prepares the object; preparation errors are logged and swallowed, and a missing
' record yields Nothing, in which case no notification is sent. The notification runs on a
' thread-pool thread while the UI thread pumps messages behind a disabled form and a progress
' window. Module errors and failures of the call itself are queued to the
' CreditorClaims.TaskScheduler singleton.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports valvinia.[mod]

Namespace ManagerProcedureForms
Public Class ProcedureNotifier
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureNotifier))

    ''' <summary>
    ''' Вызывает методы <b>on_Процедура</b> всех подключенных модулей. 
    ''' </summary>
    ''' <param name="procedureInfo">Информация о процедуре</param>
    ''' <param name="кабинет">Форма, входящая в иерархию котрой, будет отображаться <i>WaitForm</i> в то время, когда будет выполняться код</param>
    ''' <remarks></remarks>
    Public Sub NotifyRegisteredByInfo(ByVal procedureInfo As CourtProcedureInfo, ByVal кабинет As Windows.Forms.Form)
        ' Stays Nothing if PrepareProcedure throws or finds no record, and the check below uses
        ' that to skip notification.
        Dim procedure As Процедура = Nothing
        Try
            'func: 1. по Информации  процедуры получить DataSet
            procedure = PrepareProcedure(procedureInfo)

        Catch ex As Exception
            log.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC о регистрации процедуры.", ex)
        End Try

        If Not (procedure Is Nothing) Then
            FireModuleOnпроцедура(Корневое_событие.Добавление, procedure, кабинет)
        End If
    End Sub

    ''' <summary>
    ''' Вызывает методы <b>on_Процедура</b> всех подключенных модулей. 
    ''' </summary>
    ''' <param name="ИдентификаторПроцедуры">Идентификатор процедуры</param>
    ''' <param name="кабинет">Форма, входящая в иерархию котрой, будет отображаться <i>WaitForm</i> в то время, когда будет выполняться код</param>
    ''' <remarks></remarks>
    Public Sub NotifyRegisteredById(ByVal ИдентификаторПроцедуры As Guid, ByVal кабинет As Windows.Forms.Form)
        ' Same flow as NotifyRegisteredByInfo, but the data is loaded from the database by the
        ' procedure identifier.
        Dim procedure As Процедура = Nothing
        Try
            'func: 1. по Информации  процедуры получить DataSet
            procedure = PrepareProcedure(ИдентификаторПроцедуры)

        Catch ex As Exception
            log.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC о регистрации процедуры.", ex)
        End Try

        If Not (procedure Is Nothing) Then
            FireModuleOnпроцедура(Корневое_событие.Добавление, procedure, кабинет)
        End If
    End Sub

    ''' <summary>
    ''' Вызывает методы <b>on_Процедура</b> всех подключенных модулей. 
    ''' </summary>
    ''' <param name="ИдентификаторПроцедуры">Идентификатор процедуры</param>
    ''' <param name="кабинет">Форма, входящая в иерархию котрой, будет отображаться <i>WaitForm</i> в то время, когда будет выполняться код</param>
    ''' <remarks></remarks>
    Public Sub NotifyDeleted(ByVal ИдентификаторПроцедуры As Guid, ByVal кабинет As Windows.Forms.Form)
        ' Uses the same database lookup as NotifyRegisteredById and differs only in sending the
        ' delete event.
        Dim procedure As Процедура = Nothing
        Try
            'func: 1. по Информации  процедуры получить DataSet
            procedure = PrepareProcedure(ИдентификаторПроцедуры)

        Catch ex As Exception
            log.Error("Произошла ошибка при подготовке объекта процедуры, для оповещения модулей LORDATEC об удалении процедуры.", ex)
        End Try

        If Not (procedure Is Nothing) Then
            FireModuleOnпроцедура(Корневое_событие.Удаление, procedure, кабинет)
        End If
    End Sub

#Region "Private"
    Private Function PrepareProcedure(ByVal procedureInfo As CourtProcedureInfo) As Процедура
        ' Only the manager is read from the database; the debtor fields come straight from
        ' procedureInfo, and an unknown ManagerId returns Nothing.
        Dim ds = BO.ManagerBO.GetById(procedureInfo.ManagerId)

        If ds.Manager.Count = 0 Then
            Return Nothing
        End If

        Dim row = ds.Manager(0)
        Dim АУ As АУ = PrepareAU(row)
        Dim Должник As New Должник()
        Должник.фамилия = procedureInfo.Debtor.LastName
        Должник.имя = procedureInfo.Debtor.FirstName
        Должник.отчество = procedureInfo.Debtor.MiddleName
        Должник.ama_id = procedureInfo.Debtor.Id.ToString()

        Должник.ИНН = procedureInfo.Debtor.Inn
        Должник.ОГРН = procedureInfo.Debtor.Ogrn
        Должник.СНИЛС = procedureInfo.Debtor.Snils
        Должник.наименование = procedureInfo.Debtor.ShortName
        Должник.полное_наименование = procedureInfo.Debtor.FullName

        ' The stored procedure id is first mapped to a system procedure id and then to a
        ' ManagerProcedureType, which drives both the debtor's тип_лица and the procedure's
        ' тип_процедуры.
        Dim ПроцедураТип = DBCommon.GetProcedureType(ProcedureBO.GetSystemProcedureIdById(procedureInfo.ProcedureType), Nothing)

        ЗаполнитьДолжникТип(Должник, ПроцедураТип)

        Dim Процедура As New Процедура()
        Процедура.должник = Должник
        Процедура.АУ = АУ
        Процедура.ama_id = procedureInfo.ManProcId.ToString()
        ЗаполнитьПараметрыПроцедуры(Процедура, ПроцедураТип)

        Return Процедура
    End Function

    ''' <summary>
    ''' Performs three lookups in order: manager procedure, debtor, then manager. If any of them
    ''' returns no rows the method returns Nothing, so a procedure is built only when all three
    ''' records exist.
    ''' </summary>
    Private Function PrepareProcedure(ByVal ИдентификаторПроцедуры As Guid) As Процедура
        Dim ds = BO.ManagerProcedureBO.GetByManProcId(ИдентификаторПроцедуры)

        If ds.ManagerProcedure.Count = 0 Then
            Return Nothing
        End If

        Dim manProcRow = ds.ManagerProcedure(0)

        'Должник
        Dim deptorDS = BO.DeptorBO.GetById(manProcRow.deptor_id)

        If deptorDS.Deptor.Count = 0 Then
            Return Nothing
        End If

        Dim deptor = deptorDS.Deptor(0)
        Dim Должник As Должник = PrepareDebtor(deptor)

        'АУ
        Dim managerDs = BO.ManagerBO.GetById(manProcRow.manager_id)

        If managerDs.Manager.Count = 0 Then
            Return Nothing
        End If

        Dim managerRow = managerDs.Manager(0)
        Dim АУ As АУ = PrepareAU(managerRow)

        Dim ПроцедураТип = DBCommon.GetProcedureType(ProcedureBO.GetSystemProcedureIdById(manProcRow.procedure_id), Nothing)

        ЗаполнитьДолжникТип(Должник, ПроцедураТип)

        Dim Процедура As New Процедура()
        Процедура.должник = Должник
        Процедура.АУ = АУ
        Процедура.ama_id = manProcRow.manproc_id.ToString()
        ЗаполнитьПараметрыПроцедуры(Процедура, ПроцедураТип)

        Return Процедура
    End Function

    Private Function PrepareAU(ByVal managerRow As ManagerDS.ManagerRow) As АУ
        ' Only the names, ИНН and identifier are copied, and ama_id carries manager_id as a
        ' string.
        Return New АУ() With {.фамилия = managerRow.lastname,
                                .имя = managerRow.firstname,
                                .отчество = managerRow.middlename,
                                .ИНН = managerRow.inn,
                                .ama_id = managerRow.manager_id.ToString()
                                }
    End Function

    Private Function PrepareDebtor(ByVal debtorRow As DeptorDS.DeptorRow) As Должник
        Return New Должник() With {.фамилия = debtorRow.last_name,
                                    .имя = debtorRow.first_name,
                                    .отчество = debtorRow.middle_name,
                                    .ama_id = debtorRow.deptor_id.ToString(),
                                    .ИНН = debtorRow.inn,
                                    .ОГРН = debtorRow.ogrn,
                                    .СНИЛС = debtorRow.snils,
                                    .наименование = debtorRow.name,
                                    .полное_наименование = debtorRow.fullname}
    End Function

    Private Sub ЗаполнитьДолжникТип(ByVal Должник As Должник, ByVal ПроцедураТип As DBCommon.ManagerProcedureType)
        ' DebtRestructuring, PropertyRealization and DeceasedDebtor give Юр_Лицо; every other
        ' type, including ones not named here, gives Физ_Лицо.
        If ПроцедураТип = DBCommon.ManagerProcedureType.DebtRestructuring OrElse ПроцедураТип = DBCommon.ManagerProcedureType.PropertyRealization OrElse ПроцедураТип = DBCommon.ManagerProcedureType.DeceasedDebtor Then
            Должник.тип_лица = Тип_лица.Юр_Лицо
        Else
            Должник.тип_лица = Тип_лица.Физ_Лицо
        End If
    End Sub

    Private Sub ЗаполнитьПараметрыПроцедуры(ByVal Процедура As Процедура, ByVal ПроцедураТип As DBCommon.ManagerProcedureType)
        ' Several system types collapse into one Тип_процедуры, and a type not listed in any Case
        ' leaves тип_процедуры at its default value.
        Select Case ПроцедураТип
            Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                Процедура.тип_процедуры = Тип_процедуры.Конкурсное_производство
            Case DBCommon.ManagerProcedureType.AbsentDebtor, DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                Процедура.тип_процедуры = Тип_процедуры.Финансовое_оздоровление
            Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings
                Процедура.тип_процедуры = Тип_процедуры.Процедура_Реструтуризации_ипотечного_покрытия
            Case DBCommon.ManagerProcedureType.DebtRestructuring
                Процедура.тип_процедуры = Тип_процедуры.Внесудебное_банкротство_физлиц
            Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                Процедура.тип_процедуры = Тип_процедуры.Досудебная_санация
        End Select
    End Sub

    Private Sub FireModuleOnпроцедура(ByVal Событие As Корневое_событие, ByVal Процедура As Процедура, ByVal кабинет As Windows.Forms.Form)
        ' The progress text depends on the event, and an event outside these three leaves it
        ' empty.
        Dim msg As String = ""
        Select Case Событие
            Case Корневое_событие.Добавление
                msg = "Оповещение модулей LORDATEC о регистрации процедуры.."
            Case Корневое_событие.Изменение
                msg = "Оповещение модулей LORDATEC об изменении данных по процедуре.."
            Case Корневое_событие.Удаление
                msg = "Оповещение модулей LORDATEC об удалении процедуры.."
        End Select

        ' Without a caller-supplied form, the first open MainForm2 is used; if none is open, the
        ' disable and cursor steps are skipped but the notification still runs.
        If кабинет Is Nothing Then кабинет = GetForm()

        If кабинет IsNot Nothing Then
            кабинет.Enabled = False
            кабинет.UseWaitCursor = True
            кабинет.Cursor = Windows.Forms.Cursors.WaitCursor
        End If

        Dim sw = New Stopwatch()

        ' Minimum time, in milliseconds, that the progress window stays up.
        Dim minWaitMs As Integer = 1000

        Try
            OBVEVO.Common.CS.Progress.Start(кабинет, "Оповещение модулей LORDATEC о событии связанном с процедурой", msg, False, False)

            ' Runs the two-argument overload on a thread-pool thread through the delegate's
            ' BeginInvoke, so the module calls do not block the UI thread.
            Dim asyncAction = New Action(Of Корневое_событие, Процедура)(AddressOf FireModuleOnпроцедура).BeginInvoke(Событие, Процедура, Nothing, Nothing)

            sw.Start()
            ' Pumps UI messages until the background call has finished and at least minWaitMs has
            ' passed. A call that finishes in 200 ms still shows the progress for about 1000 ms,
            ' while one taking 3000 ms keeps the loop going until it completes. The form stays
            ' disabled throughout, so it repaints but takes no user input.
            While asyncAction.IsCompleted = False OrElse sw.ElapsedMilliseconds < minWaitMs
                Windows.Forms.Application.DoEvents()
            End While

        Finally
            ' Runs even if Progress.Start throws, so the form is re-enabled and its cursor
            ' restored whenever it was disabled above.
            If кабинет IsNot Nothing Then
                кабинет.Enabled = True
                кабинет.UseWaitCursor = False
                кабинет.Cursor = Windows.Forms.Cursors.Default
            End If
            Try
                sw.Stop()
            Catch
            End Try
            OBVEVO.Common.CS.Progress.CloseP()
        End Try

    End Sub

    Private Sub FireModuleOnпроцедура(ByVal ВидСобытия As Корневое_событие, ByVal Процедура As Процедура)
        ' Exceptions from the module call are caught here on the background thread and reported,
        ' since the UI thread only polls IsCompleted.
        Try
            ' The handler is added per call and removed in Finally, so repeated notifications do
            ' not stack subscriptions on the shared singleton, and module errors reach
            ' OnModuleInvokeError only during this call.
            AddHandler Modules.Instance.Ошибка_при_вызове_модуля, AddressOf OnModuleInvokeError

            ' The modules receive the application's current connection string before each event.
            Modules.Instance.use_db(DB.g_Connection.ConnectionString)

            Modules.Instance.on_Процедура(ВидСобытия, Процедура)
        Catch ex As Exception
            Dim eventName As String = System.Enum.GetName(GetType(Корневое_событие), ВидСобытия)
            log.Error(String.Format("Произошла ошибка при вызове метода {0} для всех модулей. Тип события: {1}. ",
                    "on_Процедура", eventName) +
                            String.Format("Идентификатор процедуры: {0}.", Процедура.ama_id), ex)

            ' The failure is both logged and queued for the error service, with this class's full
            ' name as the source.
            FireErrorWebService(GetType(ProcedureNotifier).FullName, ex.Message, ex.StackTrace)
        Finally
            RemoveHandler Modules.Instance.Ошибка_при_вызове_модуля, AddressOf OnModuleInvokeError
        End Try
    End Sub

    Private Sub OnModuleInvokeError(ByVal e As ModuleInvokeException)
        ' Queues the module's error together with its module name; finished tasks are cleared only
        ' when the scheduler does not report itself busy.
        Dim logWs = CreditorClaims.TaskScheduler.Instance
        logWs.QueueMessage(e.ClassName, e.Message, e.StackTrace, e.ModuleName)

        If Not logWs.IsBusy Then
            logWs.RemoveFinishedTasks()
        End If
    End Sub

    ''' <summary>
    ''' Same queueing as OnModuleInvokeError but with no module name, for failures of the
    ''' on_Процедура call as a whole.
    ''' </summary>
    Private Sub FireErrorWebService(ByVal className As String, ByVal message As String, ByVal stackTrace As String)
        Dim ws = CreditorClaims.TaskScheduler.Instance
        ws.QueueMessage(className, message, stackTrace, Nothing)

        If Not ws.IsBusy Then
            ws.RemoveFinishedTasks()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first open form whose exact type is MainForm2 (a subclass does not match), or
    ''' Nothing when none is open.
    ''' </summary>
    Private Function GetForm() As Windows.Forms.Form
        Dim mainFormType As Type = GetType(MainForm2)
        For Each openForm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
            If openForm.GetType().Equals(mainFormType) Then
                Return openForm
            End If
        Next
        Return Nothing
    End Function
#End Region

End Class
End Namespace
