' Lets an HTML page, hosted in the form's browser control, pick a procedure to register. The form
' is exposed to page script through COM and implements IExternalSelectNewProcedure. The
' constructor builds three loaders and the manager table, then reads procedures already in the
' database. The page starts the datamart and Elrolor loads on background threads; these fill
' per-source lists, drop entries already stored, and answer through window.externalObj.success or
' fail with the callback id they returned. Filter requests run on one reused BackgroundWorker,
' which merges and sorts the lists. Selecting a procedure fills PreparedProcedure, sets Result and
' closes the form; closing aborts any running load.
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Browsers
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports OBVEVO.DataExchange.Procedures
Imports OBVEVO.WebForms
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
<ComVisible(True)>
Partial Public Class ProcedureSelectForm
    Inherits WebBrowserFormBase
    Implements IExternalSelectNewProcedure

#Region "Fields"

    ''' <summary>
    ''' Logger
    ''' </summary>
    Private Shared TraceLogger As ILog = log4net.LogManager.GetLogger(GetType(ProcedureSelectForm))

    ''' <summary>
    ''' Manager id given to the second constructor, or Guid.Empty from the parameterless one;
    ''' outside ProPlus mode it selects the only manager row that every per-manager loop walks.
    ''' </summary>
    Private f_syndicID As Guid

#End Region

#Region "Fields Property"

    ''' <summary>
    ''' Set only by the close methods below; together with DialogResult it tells the caller which
    ''' way the form was left.
    ''' </summary>
    Public Result As ProcedureChoice
    ''' <summary>
    ''' Assigned by SelectProcedureWork only when preparation reaches its end; on every early exit
    ''' or exception it keeps its previous value.
    ''' </summary>
    Public PreparedProcedure As OBVEVO.Domain.Procedures.CourtProcedureInfo

    ''' <summary>
    ''' Выбрана новая процедура
    ''' </summary>
    Private f_is_selected As Boolean = True

    ''' <summary>
    ''' Кол-во процедур, которые можно загрузить единовременно.
    ''' </summary>
    Const MAX_PROCEDURES_COUNT As Integer = 1

    ''' <summary>
    ''' Список процедур загруженных с витрины
    ''' </summary>
    Private f_datamart_procedure_list As List(Of Procedure)

    ''' <summary>
    ''' Список процедур загруженных с ЕФРСБ
    ''' </summary>
    Private f_efrsb_procedure_list As List(Of Procedure)

    ''' <summary>
    ''' Список процедур загруженных из базы
    ''' </summary>
    Private listProcedureFromStore As List(Of Procedure)

    ''' <summary>
    ''' Загрузчик процедур с витрины данных
    ''' </summary>
    Private f_datamart_procedure_loader As DatamartProcedureLoader = Nothing

    ''' <summary>
    ''' Загрузчик процедур с ЕФРСБ
    ''' </summary>
    Private f_elrolor_procedure_loader As ElrolorProcedureLoader = Nothing

    ''' <summary>
    ''' Процедуры из базы
    ''' </summary>
    Private f_database_procedure_loader As DatabaseProceduresLoader = Nothing

    ''' <summary>
    ''' Все арбитражные управляющие системы
    ''' </summary>
    Private f_archManagers As ManagerDS = Nothing

    ''' <summary>
    ''' Read from the current license in CheckWindowSize; the ?. operator leaves it Nothing when
    ''' there is no current license, and it is passed on to both remote loaders.
    ''' </summary>
    Private f_licenseIdforDatamartLoad As String

    ''' <summary>
    ''' Default contract number, handed only to the datamart loader.
    ''' </summary>
    Private f_contractNumberForDatamartLoad As String

    ''' <summary>
    ''' Поток, обслуживающий загрузку процедур с витрины данных
    ''' </summary>
    Private f_datamart_load_thread As Thread = Nothing

    ''' <summary>
    ''' Поток, обслуживающий загрузку процедур с ЕФРСБ
    ''' </summary>
    Private f_elrolor_load_thread As Thread = Nothing

    ''' <summary>
    ''' Пул вызовов для получения списка процедур
    ''' </summary>
    Private f_callstack As New Stack(Of BwArgs)

    ''' <summary>
    ''' Guards f_callstack together with the IsBusy check, so that starting the worker or queueing a
    ''' request happens atomically with the completion handler's pop-and-restart.
    ''' </summary>
    Private ReadOnly f_callstack_lock_object As New Object()
    ''' <summary>
    ''' Поток, обслуживающий вызов функции получения списка процедур
    ''' </summary>
    Private f_bw_load_procedures As BackgroundWorker

    ''' <summary>
    ''' Поток, подготавливающий данные выбранной процедуры
    ''' </summary>
    Private f_bw_getNewProcedure As BackgroundWorker = Nothing

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Most setup, including the loaders and the database read, happens inside CheckWindowSize, so
    ''' both constructors end in the same state apart from the manager id.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Вызов требуется конструктору форм Windows Forms.
        Me.ConfigureFormLayout()

        ' f_syndicID is still its default Guid.Empty here, which is the value this constructor
        ' intends anyway.
        CheckWindowSize()

        Me.f_syndicID = Guid.Empty
        ' Cancel is the default, so closing the window by any path other than the close methods
        ' reports cancellation.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub New(ByVal managerId As Guid)
        MyBase.New()

        'Вызов требуется конструктору форм Windows Forms.
        Me.ConfigureFormLayout()

        ' Must be assigned before CheckWindowSize, because outside ProPlus mode that method loads
        ' the manager row by this id.
        Me.f_syndicID = managerId

        Me.CheckWindowSize()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

#Region "Instance Methods"

    ''' <summary>
    ''' Besides sizing, this builds the loaders, loads the manager table, reads stored procedures
    ''' synchronously and wires the key handler and the filter worker. Example: a working area 680
    ''' px high sets Height to 680 and adds 20 to Width; at 720 px or more the size is untouched.
    ''' </summary>
    Private Sub CheckWindowSize()
        If Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Me.Height = Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
            Me.Width = Me.Width + 20
        End If

        ' The size at this point becomes the lower bound, so the user can enlarge the window but
        ' never shrink it below the fitted size.
        Me.MinimumSize = New System.Drawing.Size(Me.Width, Me.Height)

        f_licenseIdforDatamartLoad = LicenseManager2.CurrentLicense?.license_id
        f_contractNumberForDatamartLoad = LicenseManager2.DefaultContractNumber

        f_datamart_procedure_loader = New DatamartProcedureLoader(f_licenseIdforDatamartLoad, f_contractNumberForDatamartLoad, g_IsProPlus)
        f_elrolor_procedure_loader = New ElrolorProcedureLoader(f_licenseIdforDatamartLoad)
        f_database_procedure_loader = New DatabaseProceduresLoader()

        ' ProPlus mode works with every manager in the system, other modes only with the one
        ' passed in; the load loops and the manager lookup during selection both depend on this
        ' table.
        If g_IsProPlus Then
            f_archManagers = ManagerBO.GetAll(Nothing)
        Else
            f_archManagers = ManagerBO.GetById(f_syndicID)
        End If

        ' Runs before the page exists, so listProcedureFromStore is ready by the time the remote
        ' loads and filter requests deduplicate against it.
        LoadProceduresFromStore()

        ' Navigation is deferred to Load so the browser control has been created before the page
        ' is requested.
        AddHandler Me.Load, AddressOf OnFormLoaded
        Me.KeyPreview = True
        ' KeyPreview lets the form see keys first; the browser handler below decides what happens
        ' to F5.
        AddHandler WebBrowser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown

        InitLoadProceduresThread()
    End Sub

    Public Sub OnFormLoaded(sender As Object, e As EventArgs)
        WebBrowser.Navigate(PathHelper.FastCreateProcedureHtmlPath)
        MyBase.SetContextMenuItemForInputElement()
        MyBase.SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    Private Sub WebBrowser_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.F5 Then
            ' Marking F5 as an input key delivers it to the browser control as ordinary input
            ' instead of letting it be preprocessed.
            e.IsInputKey = True
        End If
    End Sub

#End Region

#Region "Private Parts"
    ''' <summary>
    ''' Returns False on every call; the page reads this through the interface.
    ''' </summary>
    Public Function IsEnterprise() As Boolean Implements IExternalSelectNewProcedure.IsEnterprise
        Return False
    End Function

    Private Sub SelectNewProcedureWebForm_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        ' Escape leaves the form the same way as CancelCloseForm: Cancel with Result None.
        If e.KeyValue = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Result = ProcedureChoice.None
            Me.Close()
        End If
    End Sub

#End Region

#Region "Implementation of IExternalSelectNewProcedure "

    Public Sub OkCloseForm() Implements IExternalSelectNewProcedure.OkCloseForm
        ' Also called from OnSelectCompleted right after a successful preparation, so a selected
        ' procedure closes the form with PreparedProcedure filled.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Result = ProcedureChoice.ProcedureSelected
        Me.Close()
    End Sub


    Public Sub SkipCloseForm() Implements IExternalSelectNewProcedure.SkipCloseForm
        ' Skip also reports OK; the caller has to look at Result, not DialogResult, to tell it
        ' apart from a real selection.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Result = ProcedureChoice.RegisterWithStandartForm
        Me.Close()
    End Sub

    Public Sub CancelCloseForm() Implements IExternalSelectNewProcedure.CancelCloseForm
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Result = ProcedureChoice.None
        Me.Close()
    End Sub

    Public Sub GoStandartProcedureForm() Implements IExternalSelectNewProcedure.GoStandartProcedureForm
        ' Sets the same values as SkipCloseForm but does not call Close itself.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Result = ProcedureChoice.RegisterWithStandartForm
    End Sub

    ''' <summary>
    ''' Возвращаем настройки формы
    ''' </summary>
    Public Function GetFormSettings() As String Implements IExternalSelectNewProcedure.GetFormSettings
        ' Sends the two stored source switches and the trial flag to the page as JSON;
        ' RegisterFromGaltenor keeps its default.
        Return JsonConvert.SerializeObject(New FormSettings2() With {
            .RegisterFromDatamart = Settings.Instance.ARegisterFromDatamart,
            .RegisterFromElrolor = Settings.Instance.ARegisterFromElrolor,
            .IsTrial = Launcher.Host.IsTrial
        })
    End Function

    ''' <summary>
    ''' Сохраняем настройки загрузки процедур
    ''' </summary>
    Public Sub SaveProcedureLoadSettings(settingsJson As String) Implements IExternalSelectNewProcedure.SaveProcedureLoadSettings
        ' Null or empty input is ignored. Any deserialisation error is logged and leaves both
        ' settings unchanged; the text "null" also ends here, because deserialising it gives
        ' Nothing and reading a property throws.
        If Not String.IsNullOrEmpty(settingsJson) Then
            Try
                ' Properties missing from the JSON deserialise to False, so
                ' {"RegisterFromDatamart":true} also switches Elrolor loading off.
                Dim formSettings As FormSettings2 = JsonConvert.DeserializeObject(Of FormSettings2)(settingsJson)
                Settings.Instance.ARegisterFromDatamart = formSettings.RegisterFromDatamart
                Settings.Instance.ARegisterFromElrolor = formSettings.RegisterFromElrolor
            Catch ex As Exception
                TraceLogger.Error("Произошла ошибка при сохранении настроек формы выбора процедуры для регистрации", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exchanged with the page as JSON. RegisterFromGaltenor is neither filled nor saved, so the
    ''' page always reads False.
    ''' </summary>
    Private Class FormSettings2
        Public Property RegisterFromDatamart As Boolean
        Public Property RegisterFromGaltenor As Boolean
        Public Property RegisterFromElrolor As Boolean
        Public Property IsTrial As Boolean
    End Class

    ''' <summary>
    ''' Filter sent by the page to GetProceduresAsync and deserialised in DoLoadProcedureWork; the
    ''' source flags pick which cached lists are merged.
    ''' </summary>
    Private Class LoadRequest
        ''' <summary>
        ''' Загружать процедуры из базы
        ''' </summary>
        Public Property InAma As Boolean
        ''' <summary>
        ''' Загружать только активные процедуры
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' Загружать с витрины данных
        ''' </summary>
        Public Property LoadFromDatamart As Boolean
        ''' <summary>
        ''' Загружать с ЕФИР
        ''' </summary>
        Public Property LoadFromElrolor As Boolean
        ''' <summary>
        ''' Воспользоваться фильтром по ИНН или номеру дела
        ''' </summary>
        Public Property UseDebtorInnOrCaseNumberFilter As Boolean

        ''' <summary>
        ''' ИНН должника - контрагента
        ''' </summary>
        Public Property Inn As String
        ''' <summary>
        ''' Номер дела
        ''' </summary>
        Public Property CaseNumber As String
    End Class

    ''' <summary>
    ''' Serialised as the second argument of the externalObj callbacks for the datamart and Elrolor
    ''' loads; each outcome fills one field: success, cancellation or error text.
    ''' </summary>
    Private Class ScriptResult
        ''' <summary>
        ''' Успешно ли выполнена загрузка
        ''' </summary>
        Public Property IsSuccess As Boolean
        ''' <summary>
        ''' Была ли попытка отмены
        ''' </summary>
        Public Property IsCancelled As Boolean
        ''' <summary>
        ''' Текст ошибки
        ''' </summary>
        Public Property ErrorText As String
    End Class

    ''' <summary>
    ''' Ищем должника в АУ
    ''' </summary>
    ''' <param name="managerId"></param>
    ''' <param name="name"></param>
    ''' <param name="inn"></param>
    ''' <returns></returns>
    Private Function GetExistingDeptor(managerId As Guid, name As String, inn As String) As DeptorDS.DeptorRow
        ' Takes the first debtor row matching manager, name and INN, or returns Nothing when the
        ' lookup finds none.
        Dim deptorDs As DeptorDS = DeptorBO.GetByNameByInnByManager(managerId, name, inn, Guid.Empty)
        If deptorDs.Deptor.Count > 0 Then
            Return deptorDs.Deptor(0)
        End If

        Return Nothing
    End Function

    Private Function IsCanAdd(managerId As Guid) As Boolean
        ' A limit applies only when a host exists and MaxDebtors is positive; 0 means no limit.
        ' Example: MaxDebtors 5 and a manager already holding 5 debtors gives False; with 4
        ' debtors it gives True.
        If Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0 Then 'проверяем наличие лимита
            If DeptorBO.GetByManagerId(managerId, True).Deptor.Count >= Launcher.Host.MaxDebtors Then
                Return False
            End If
        End If
        Return True
    End Function

#Region "Background loading procedures from datamart"

    ''' <summary>
    ''' Загрузить процедуры с витрины проекта
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadFromDatamartToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromDatamartToStoreAsync
        ' Returned to the page at once; the worker later reports under the same id so the page can
        ' match the answer to this call.
        Dim callbackId As Guid = Guid.NewGuid()

        Dim loadThread As New Thread(AddressOf DoDatamartLoadToStoreWork)
        loadThread.IsBackground = True
        ' CompareExchange claims the slot only when no load is registered, so two overlapping
        ' calls cannot both start; the loser gets an exception that propagates to the page script.
        If Interlocked.CompareExchange(f_datamart_load_thread, loadThread, Nothing) Is Nothing Then
            loadThread.Start(New BwArgs(callbackId, String.Empty))
        Else
            Throw New Exception("Загрузка процедур с витрины ещё не завершена")
        End If

        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Загрузить процедуры с витрины проекта
    ''' </summary>
    ''' <param name="state"></param>
    Private Sub DoDatamartLoadToStoreWork(state As Object)
        If state Is Nothing OrElse Not TypeOf state Is BwArgs Then
            Return
        End If

        ' Stores the running thread so CancelDatamartLoad can abort it.
        f_datamart_load_thread = Thread.CurrentThread

        Dim args As BwArgs = DirectCast(state, BwArgs)

        Try
            ' The list object is reused across runs and emptied first, so results from an earlier
            ' run never mix in.
            If f_datamart_procedure_list Is Nothing Then
                f_datamart_procedure_list = New List(Of Procedure)
            Else
                f_datamart_procedure_list.Clear()
            End If

            Dim exceptions As New List(Of Exception)()
            For Each manager In f_archManagers.Manager
                Try
                    Dim procedures As List(Of Procedure) = f_datamart_procedure_loader.GetProcedures(manager)
                    ' Deduplicating against what earlier managers already produced means that,
                    ' when two managers return the same INN, OGRN or SNILS, only the first
                    ' manager's entry is kept.
                    procedures = RemoveDuplicates(f_datamart_procedure_list, procedures)

                    f_datamart_procedure_list.AddRange(procedures)
                Catch ex As Exception
                    ' Outside ProPlus mode one failing manager ends the whole load. In ProPlus
                    ' mode failures are collected and the load still succeeds with what the other
                    ' managers returned.
                    If Not g_IsProPlus Then
                        Throw
                    Else
                        exceptions.Add(ex)
                    End If
                End Try
            Next

            ' Rethrows only when every manager failed: with 3 managers and 2 failures the load
            ' succeeds, with 3 failures the first error is reported. The Count > 0 test keeps an
            ' empty manager table, where 0 = 0, from calling First on an empty list.
            If g_IsProPlus AndAlso exceptions.Count > 0 AndAlso exceptions.Count = f_archManagers.Manager.Count Then
                Throw exceptions.First()
            End If

            'Удаляем процедуры, которые уже есть в базе
            f_datamart_procedure_list = RemoveDuplicates(listProcedureFromStore, f_datamart_procedure_list)

            ' In demonstration mode each entry gets a masked name and a random INN in separate
            ' fields; the real values stay.
            If Settings.Instance.IsUseFakeDataForDemonstrate Then
                FillFakeInnToList(f_datamart_procedure_list)
            End If

            ' The handle check skips the callback once the browser has been disposed during form
            ' closing.
            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                responce.IsSuccess = True
                Me.WebBrowser.InvokeScript("window.externalObj.success", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If

        Catch threadAbortException As ThreadAbortException
            ' Clearing the list makes the filter worker skip this source, because it only merges
            ' lists that are not Nothing.
            f_datamart_procedure_list = Nothing
            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                responce.IsCancelled = True
                ' Cancellation reaches the page through fail, with IsCancelled set so the page can
                ' tell it from an error.
                Me.WebBrowser.InvokeScript("window.externalObj.fail", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If
        Catch ex As Exception
            f_datamart_procedure_list = Nothing
            TraceLogger.Error("Произошла ошибка при загрузке процедур с витрины данных", ex)
            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                ' Only the exception message goes to the page; the full exception goes to the log.
                responce.ErrorText = ex.Message
                Me.WebBrowser.InvokeScript("window.externalObj.fail", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If
        Finally
            ' Freeing the slot in Finally lets the next LoadFromDatamartToStoreAsync start,
            ' whatever the outcome.
            f_datamart_load_thread = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Отменяем загрузку данных с витрины
    ''' </summary>
    Public Sub CancelDatamartLoad() Implements IExternalSelectNewProcedure.CancelDatamartLoad
        Try
            If f_datamart_load_thread IsNot Nothing Then
                ' Abort raises ThreadAbortException inside DoDatamartLoadToStoreWork, which
                ' reports the cancellation; any exception from Abort itself is swallowed.
                f_datamart_load_thread.Abort()
            End If
        Catch
            'Do nothing
        End Try
    End Sub

#End Region

#Region "Background loading procedures from elrolor"

    ''' <summary>
    ''' Загрузить процедуры с ЕФРСБ
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadFromElrolorToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromElrolorToStoreAsync
        Dim callbackId As Guid = Guid.NewGuid()

        ' The busy check relies on f_elrolor_load_thread, which the worker sets when it starts on
        ' a pool thread and clears in its Finally block.
        If f_elrolor_load_thread Is Nothing Then
            ThreadPool.QueueUserWorkItem(AddressOf DoElrolorLoadToStoreWork, New BwArgs(callbackId, Nothing))
        Else
            Throw New Exception("Загрузка процедур с ЕФРСБ ещё не завершена")
        End If

        Return callbackId.ToString()
    End Function

    Private Sub DoElrolorLoadToStoreWork(state As Object)
        If state Is Nothing OrElse Not TypeOf state Is BwArgs Then
            Return
        End If

        ' Stores the pool thread that runs this work item so CancelElrolorLoad can abort it.
        f_elrolor_load_thread = Thread.CurrentThread

        Dim args As BwArgs = DirectCast(state, BwArgs)

        Try
            If f_efrsb_procedure_list Is Nothing Then
                f_efrsb_procedure_list = New List(Of Procedure)
            Else
                f_efrsb_procedure_list.Clear()
            End If

            Dim exceptions As New List(Of Exception)()
            For Each manager In f_archManagers.Manager
                Try
                    Dim procedures As List(Of Procedure) = f_elrolor_procedure_loader.GetProcedures(manager)
                    ' Entries from different managers are appended as they come; only procedures
                    ' already in the database are removed below, and entries duplicating datamart
                    ' ones are removed later when a filter request merges the lists.
                    f_efrsb_procedure_list.AddRange(procedures)
                Catch ex As Exception
                    If Not g_IsProPlus Then
                        Throw
                    Else
                        exceptions.Add(ex)
                    End If
                End Try
            Next

            ' Same rule as the datamart load: in ProPlus mode only a failure of every manager
            ' fails the load, and the Count > 0 test covers an empty manager table.
            If g_IsProPlus AndAlso exceptions.Count > 0 AndAlso exceptions.Count = f_archManagers.Manager.Count Then
                Throw exceptions.First()
            End If

            'Удаляем процедуры, которые уже есть в базе
            f_efrsb_procedure_list = RemoveDuplicates(listProcedureFromStore, f_efrsb_procedure_list)

            If Settings.Instance.IsUseFakeDataForDemonstrate Then
                FillFakeInnToList(f_efrsb_procedure_list)
            End If

            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                responce.IsSuccess = True
                Me.WebBrowser.InvokeScript("window.externalObj.success", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If

        Catch threadAbortException As ThreadAbortException
            ' A Nothing list is skipped by the filter worker, so a cancelled Elrolor load
            ' contributes nothing.
            f_efrsb_procedure_list = Nothing
            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                responce.IsCancelled = True
                Me.WebBrowser.InvokeScript("window.externalObj.fail", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If
        Catch ex As Exception
            f_efrsb_procedure_list = Nothing
            TraceLogger.Error("Произошла ошибка при загрузке процедур с ЕФРСБ", ex)
            If WebBrowser.IsHandleCreated Then
                Dim responce As New ScriptResult
                responce.ErrorText = ex.Message
                Me.WebBrowser.InvokeScript("window.externalObj.fail", args.CallbackId, JsonConvert.SerializeObject(responce))
            End If
        Finally
            f_elrolor_load_thread = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Отменяем загрузку данных с ЕФРСБ
    ''' </summary>
    Public Sub CancelElrolorLoad() Implements IExternalSelectNewProcedure.CancelElrolorLoad
        Try
            If f_elrolor_load_thread IsNot Nothing Then
                ' Aborting lands in the ThreadAbortException handler above, which sends the page a
                ' cancelled result.
                f_elrolor_load_thread.Abort()
            End If
        Catch
            'Do nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Инициализируем поток и обработчики событий для обслуживания стэка вызовов
    ''' </summary>
    Private Sub InitLoadProceduresThread()
        ' One worker serves every filter request; DoLoadProcedureCompleted restarts it for the
        ' newest queued request, so at most one filter runs at a time.
        Me.f_bw_load_procedures = New BackgroundWorker()
        Me.f_bw_load_procedures.WorkerSupportsCancellation = True

        AddHandler f_bw_load_procedures.DoWork, AddressOf DoLoadProcedureWork
        AddHandler f_bw_load_procedures.RunWorkerCompleted, AddressOf DoLoadProcedureCompleted
    End Sub

    ''' <summary>
    ''' Деинициализируем поток и обработчики событий для обслуживания стэка вызовов
    ''' </summary>
    Private Sub DeInitLoadProceduresThread()
        ' Called during form closing; after this f_bw_load_procedures is Nothing.
        RemoveHandler f_bw_load_procedures.DoWork, AddressOf DoLoadProcedureWork
        RemoveHandler f_bw_load_procedures.RunWorkerCompleted, AddressOf DoLoadProcedureCompleted

        f_bw_load_procedures.Dispose()
        f_bw_load_procedures = Nothing
    End Sub

#Region "GetProceedures functions"
    ''' <summary>
    ''' Получаем список процедур для выбранных по критерию поиска
    ''' </summary>
    ''' <param name="filterData"></param>
    ''' <returns></returns>
    Public Function GetProceduresAsync(filterData As String) As String Implements IExternalSelectNewProcedure.GetProceduresAsync
        Dim callbackId As Guid = Guid.NewGuid()

        SyncLock f_callstack_lock_object
            ' The IsBusy check and the start or push run under the same lock as the completion
            ' handler's pop, so a request cannot be queued after the handler has already looked at
            ' the stack.
            If Not f_bw_load_procedures.IsBusy Then
                f_bw_load_procedures.RunWorkerAsync(New BwArgs(callbackId, filterData))
            Else
                f_callstack.Push(New BwArgs(callbackId, filterData))
            End If
        End SyncLock

        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Отфильтровываем список процедур в соответствии с используемыми фильтрами
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DoLoadProcedureWork(sender As Object, e As DoWorkEventArgs)
        Dim request As LoadRequest
        Dim args As BwArgs = DirectCast(e.Argument, BwArgs)
        ' Empty filter data produces an empty result, which the completion handler reports as
        ' fail.
        If String.IsNullOrEmpty(args.Data) Then
            e.Result = New BwArgs(args.CallbackId, String.Empty)
            Return
        End If

        request = JsonConvert.DeserializeObject(Of LoadRequest)(args.Data)

        Dim worker As BackgroundWorker = TryCast(sender, BackgroundWorker)

        Dim newf_datamart_procedure_list As List(Of Procedure) = New List(Of Procedure)()

        Try
            ' Merge order matters: datamart entries first, then Elrolor entries whose INN, OGRN or
            ' SNILS is not already among them, then stored procedures, which need no check because
            ' both remote lists were cleaned against them when they loaded.
            If request.LoadFromDatamart AndAlso f_datamart_procedure_list IsNot Nothing Then
                'Выбираем процедуры с Витрины Данных
                newf_datamart_procedure_list.AddRange(f_datamart_procedure_list)
            End If

            If request.LoadFromElrolor AndAlso f_efrsb_procedure_list IsNot Nothing Then
                'Выбираем процедуры из ЕФРСБ объединенные с п-рами Витрины Данных
                Dim filteredEfrsbList As List(Of Procedure) =
                    RemoveDuplicates(newf_datamart_procedure_list, f_efrsb_procedure_list)
                newf_datamart_procedure_list.AddRange(filteredEfrsbList)
            End If

            If request.InAma Then
                'Выбираем процедуры из бд
                Dim filterecontragentList As List(Of Procedure) =
                    If(request.IsActive,
                        listProcedureFromStore.Where(Function(proc) proc.IsActive).ToList(),
                        listProcedureFromStore)

                newf_datamart_procedure_list.AddRange(filterecontragentList)
            End If

            ' A procedure is kept when either its case number or its INN contains the requested
            ' text, using case-sensitive substring matching; an empty filter field never matches.
            ' Example: Inn "7701" with no case number keeps an entry with Inn "770123456789" and
            ' drops one whose Inn is Nothing.
            If Not String.IsNullOrEmpty(request.Inn) OrElse Not String.IsNullOrEmpty(request.CaseNumber) Then
                newf_datamart_procedure_list = (From proc As Procedure In newf_datamart_procedure_list
                                                Where
                                                    (Not String.IsNullOrEmpty(request.CaseNumber) AndAlso proc.CaseNumber IsNot Nothing AndAlso proc.CaseNumber.Contains(request.CaseNumber)) OrElse
                                                    (Not String.IsNullOrEmpty(request.Inn) AndAlso proc.Inn IsNot Nothing AndAlso proc.Inn.Contains(request.Inn))).ToList()
            End If

            ' Sort keys: manager name, then entries not in the database before stored ones (False
            ' sorts before True), active first, newest registration first, then debtor name. An
            ' empty list serialises to "[]", which is non-empty and therefore reported as success.
            e.Result =
                New BwArgs(args.CallbackId,
                           JsonConvert.SerializeObject(newf_datamart_procedure_list.OrderBy(Function(proc) proc.ManagerName) _
                                .ThenBy(Function(proc) proc.InAma) _
                                .ThenByDescending(Function(proc) proc.IsActive) _
                                .ThenByDescending(Function(proc) proc.RegistrationDate) _
                                .ThenBy(Function(proc) proc.DebtorName).ToList()))
        Catch ex As Exception
            ' An exception yields empty Data, which the completion handler reports as fail.
            TraceLogger.Error("Произошла ошибка при загрузке списка процедур", ex)
            e.Result = New BwArgs(args.CallbackId, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Обрабатываем результат
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DoLoadProcedureCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim args As BwArgs = DirectCast(e.Result, BwArgs)

        ' Non-empty Data carries the sorted JSON list to success; empty Data means an empty filter
        ' or an error and goes to fail.
        If Not String.IsNullOrEmpty(args.Data) Then
            Me.WebBrowser.InvokeScript("window.externalObj.success", args.CallbackId, args.Data)
        Else
            Me.WebBrowser.InvokeScript("window.externalObj.fail", args.CallbackId, args.Data)
        End If

        SyncLock f_callstack_lock_object
            If f_callstack.Count > 0 Then
                ' Only the newest queued request runs; older ones are dropped. Example: requests
                ' B, C and D arrive while A is running; after A, D runs, and B and C get no
                ' callback.
                Dim taskArgs As BwArgs = f_callstack.Pop()
                'Обрабатываем только последний запрос
                f_callstack.Clear()
                f_bw_load_procedures.RunWorkerAsync(taskArgs)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads stored procedures for every manager in the table; the result is the reference list
    ''' that both remote loads and every merge are deduplicated against.
    ''' </summary>
    Private Sub LoadProceduresFromStore()
        If listProcedureFromStore IsNot Nothing Then
            listProcedureFromStore.Clear()
        Else
            listProcedureFromStore = New List(Of Procedure)()
        End If

        For Each manager In f_archManagers.Manager
            listProcedureFromStore.AddRange(f_database_procedure_loader.GetProcedures(manager))
        Next

        If Settings.Instance.IsUseFakeDataForDemonstrate Then
            FillFakeInnToList(listProcedureFromStore)
        End If
    End Sub

    Private Function RemoveDuplicates(existingProcedures As List(Of Procedure),
                                      procedures As List(Of Procedure)) As List(Of Procedure)
        ' Three passes in order: INN, then OGRN, then SNILS. An entry survives only if none of its
        ' non-empty keys matches an existing procedure. Example: an entry with no INN but an OGRN
        ' that a stored procedure also has is dropped in the second pass.
        Dim firstpass As List(Of Procedure) = FilterProceduresByInn(existingProcedures, procedures)
        firstpass = FilterProceduresByOgrn(existingProcedures, firstpass)
        firstpass = FilterProceduresBySnils(existingProcedures, firstpass)

        Return firstpass
    End Function
    Private Function FilterProceduresByInn(existingProcedures As List(Of Procedure),
                                     procedures As List(Of Procedure)) As List(Of Procedure)
        Return RemoveDuplicates(existingProcedures, procedures, Function(arg) arg.Inn)
    End Function


    Private Function FilterProceduresByOgrn(existingProcedures As List(Of Procedure),
                                     procedures As List(Of Procedure)) As List(Of Procedure)
        Return RemoveDuplicates(existingProcedures, procedures, Function(arg) arg.Ogrn)
    End Function


    Private Function FilterProceduresBySnils(existingProcedures As List(Of Procedure),
                                     procedures As List(Of Procedure)) As List(Of Procedure)
        Return RemoveDuplicates(existingProcedures, procedures, Function(arg) arg.Snils)
    End Function


    ''' <summary>
    ''' Удаляем процедуры из списка, которые содержатся в другом списке
    ''' </summary>
    ''' <param name="existingProcedures"></param>
    ''' <param name="procedures"></param>
    ''' <param name="keySelector"></param>
    ''' <returns></returns>
    Private Function RemoveDuplicates(existingProcedures As List(Of Procedure),
                                      procedures As List(Of Procedure),
                                      keySelector As Func(Of Procedure, String)) As List(Of Procedure)
        Dim dbProceduresDictionary As Dictionary(Of String, Procedure) = Nothing

        ' Grouping by key before ToDictionary keeps duplicate keys among existing procedures from
        ' throwing. The active one is picked first, but only the key is later tested, so which row
        ' is picked does not affect the result.
        dbProceduresDictionary = existingProcedures.Where(Function(arg) Not String.IsNullOrEmpty(keySelector(arg))) _
            .GroupBy(Function(arg) keySelector(arg), Function(arg) arg) _
            .Select(Function(grouped) grouped.OrderByDescending(Function(proc) proc.IsActive)) _
            .Select(Function(ordered) ordered.First()) _
            .ToDictionary(Function(proc) keySelector(proc), Function(proc) proc)

        Dim resultList As New List(Of Procedure)

        ' Input order is preserved. An entry whose selected key is empty is always kept, because
        ' nothing can be compared on that key.
        For Each procedure As Procedure In procedures
            Dim key As String = keySelector(procedure)

            If Not String.IsNullOrEmpty(key) = True Then
                If dbProceduresDictionary.ContainsKey(key) = False Then
                    resultList.Add(procedure)
                End If
            Else
                resultList.Add(procedure)
            End If
        Next

        Return resultList
    End Function

#End Region

#End Region

#Region "Function from old cs manager file"

#Region "New Part"

    Public Function SelectAsyncNewProcedure(procedureData As String) As String Implements IExternalSelectNewProcedure.SelectAsyncNewProcedure
        ' A new worker is made for each selection; OnSelectCompleted unhooks and disposes it.
        f_bw_getNewProcedure = New BackgroundWorker()
        f_bw_getNewProcedure.WorkerSupportsCancellation = True

        Dim callbackId As Guid = Guid.NewGuid()

        AddHandler f_bw_getNewProcedure.DoWork, AddressOf SelectProcedureWork
        AddHandler f_bw_getNewProcedure.RunWorkerCompleted, AddressOf OnSelectCompleted
        f_bw_getNewProcedure.RunWorkerAsync(New BwArgs(callbackId, procedureData))

        Return callbackId.ToString()
    End Function

    Public Sub SelectProcedureWork(sender As Object,
                                   e As DoWorkEventArgs)
        Dim args As BwArgs = DirectCast(e.Argument, BwArgs)

        Try
            ' The page sends the chosen procedure as Procedure JSON; bad JSON throws into the
            ' catch below and the user sees the generic warning.
            Dim procedure = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Procedure)(args.Data)
            Dim resultCourt As New OBVEVO.Domain.Procedures.CourtProcedureInfo()

            'Вычисляем арбитражного управляющего по ИНН или по имени
            Dim archManager As ManagerDS.ManagerRow = fp_GetArchManagerDsFromProcedure(procedure)

            ' With no INN or name match, the first manager row is used; an empty manager table
            ' makes this indexer throw, which ends in the catch below.
            If archManager Is Nothing Then
                archManager = f_archManagers.Manager(0)
            End If

            If archManager IsNot Nothing Then
                resultCourt.ManagerId = archManager.manager_id

                ' The debtor is searched by name and INN without a manager id. If any match
                ' already has procedures, the user is warned and preparation stops. The debtor
                ' limit is checked only when no matching debtor exists at all.
                Dim existingDeptor As DeptorDS = DeptorBO.GetByNameAndInn(procedure.DebtorName, procedure.Inn)
                If existingDeptor.Deptor.Any() Then
                    For Each deptor As DeptorDS.DeptorRow In existingDeptor.Deptor
                        Dim deptorProcedures =
                                ManagerProcedureBO.GetByDeptorId(deptor.deptor_id, True)

                        If deptorProcedures.ManagerProcedure.Count > 0 Then
                            ' DoWork runs off the UI thread, so the alert is marshalled through
                            ' Invoke.
                            Invoke(Sub() Alert.Warning(Me, "Такая процедура уже существует!"))

                            ' "False" is the text OnSelectCompleted compares against True.ToString
                            ' to choose the fail callback.
                            e.Result = New BwArgs(args.CallbackId, "False")
                            Exit Sub
                        End If
                    Next
                ElseIf Not IsCanAdd(resultCourt.ManagerId) Then
                    Invoke(Sub() LicenseManager3.ShowDebtorLimitReached(Me))
                    e.Result = New BwArgs(args.CallbackId, "False")
                    Exit Sub
                End If
            End If

            resultCourt.Debtor = New CourtDebtorInfo()
            resultCourt.CourtName = procedure.CourtName
            resultCourt.OrderNumber = procedure.CaseNumber

            ' Without a court name no contact lookup is made and CourtID keeps its default.
            If Not String.IsNullOrEmpty(resultCourt.CourtName) Then
                Dim contactRow = fp_GetContactFromProcedure(resultCourt.CourtName)
                If contactRow IsNot Nothing Then
                    resultCourt.CourtID = contactRow.contact_id
                End If
            End If

            If procedure.ProcedureTypeId.HasValue Then
                resultCourt.ProcedureType = procedure.ProcedureTypeId.Value
            End If

            ' A type sent by the page wins; otherwise INN length decides. A 12-character INN gives
            ' PropertyRealization; any other length, or no INN, gives CompetitiveProceedingsNew.
            If resultCourt.ProcedureType = Guid.Empty Then
                If Not String.IsNullOrEmpty(procedure.Inn) Then
                    If procedure.Inn.Length = 12 Then
                        resultCourt.ProcedureType = GetGuid(ManagerProcedureType.PropertyRealization)
                    Else
                        resultCourt.ProcedureType = GetGuid(ManagerProcedureType.CompetitiveProceedingsNew)
                    End If
                Else
                    resultCourt.ProcedureType = GetGuid(ManagerProcedureType.CompetitiveProceedingsNew)
                End If
            End If

            ' Stored as a short date string in the current culture's format.
            resultCourt.OrderDate = DateTime.Now.ToShortDateString()
            resultCourt.NextSessionDate = Nothing
            resultCourt.NextSessionTimeHours = Nothing
            resultCourt.NextSessionTimeMinutes = Nothing
            resultCourt.FinishDate = Nothing
            resultCourt.FileName = Nothing
            resultCourt.FullFileName = Nothing
            resultCourt.CourtDocumentType = 4
            resultCourt.BeginFoundationType =
                OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition
            resultCourt.ProjectGroupId = 1
            resultCourt.Debtor.Id = Guid.Empty
            resultCourt.Debtor.FullName = procedure.DebtorName
            resultCourt.Debtor.ShortName = procedure.DebtorName
            resultCourt.Debtor.Inn = procedure.Inn
            resultCourt.Debtor.Ogrn = procedure.Ogrn

            ' fp_ParseAddress already returns an empty Address for Nothing; this check keeps
            ' Address non-null whatever the parser returns.
            resultCourt.Debtor.Address = fp_ParseAddress(procedure.DebtorAddress)
            If resultCourt.Debtor.Address Is Nothing Then
                resultCourt.Debtor.Address = New Address()
            End If

            resultCourt.Debtor.LeaderLastName = Nothing
            resultCourt.Debtor.LeaderFirstName = Nothing
            resultCourt.Debtor.LeaderMiddleName = Nothing
            resultCourt.Debtor.LeaderFullName = Nothing
            resultCourt.Debtor.LeaderType = Nothing
            resultCourt.Debtor.LastName = Nothing
            resultCourt.Debtor.FirstName = Nothing
            resultCourt.Debtor.MiddleName = Nothing
            resultCourt.Debtor.Snils = Nothing

            ' IsPhysical follows only from the final type. Example: a 12-character INN with no
            ' type sent becomes PropertyRealization, so IsPhysical is True and the cost below is
            ' "25000".
            Dim physicalProcedures As Guid() = {
                GetGuid(ManagerProcedureType.DebtRestructuring),
                GetGuid(ManagerProcedureType.PropertyRealization),
                GetGuid(ManagerProcedureType.DeceasedDebtor)
            }

            resultCourt.Debtor.IsPhysical =
                physicalProcedures.Contains(resultCourt.ProcedureType)

            resultCourt.DateResolution = Nothing
            resultCourt.Cost = fp_GetProcedureCost(resultCourt.ProcedureType)

            ' Assigned on the worker thread before the "True" result; the caller reads it after
            ' the form has closed.
            PreparedProcedure = resultCourt

            e.Result = New BwArgs(args.CallbackId, "True")
        Catch ex As Exception
            TraceLogger.Error("Произошла ошибка при подготовке данных выбранной процедуры", ex)
            ' The message tells the user to retry later or register by hand through the old form.
            Dim resultText As New System.Text.StringBuilder()
            resultText.AppendLine("Произошла ошибка при подготовке данных выбранной процедуры")
            resultText.AppendLine()
            resultText.Append(
                    "Попробуйте зарегистрировать эту процедуру позже, либо зарегистрируйте ее вручную, нажав кнопку ""Перейти к старой форме""")

            Invoke(Sub() Alert.Warning(Me, resultText.ToString()))
            e.Result = New BwArgs(args.CallbackId, "False")
        End Try
    End Sub

    ''' <summary>
    ''' Собираем ФИО в строку, что бы нам было проще однотипной обрабатывать их 
    ''' </summary>
    ''' <param name="debtor"></param>
    ''' <returns></returns>
    Private Function GetFullName(debtor As CourtDebtorInfo) As String
        ' When all three name parts are empty, the short name is used, or the full name if the
        ' short name is empty; otherwise StringUtils.FullName joins the given parts.
        If String.IsNullOrEmpty(debtor.LastName) AndAlso
           String.IsNullOrEmpty(debtor.FirstName) AndAlso
           String.IsNullOrEmpty(debtor.MiddleName) Then
            Return If(Not String.IsNullOrEmpty(debtor.ShortName), debtor.ShortName, debtor.FullName)
        Else
            Return StringUtils.FullName(debtor.FirstName, debtor.MiddleName, debtor.LastName)
        End If
    End Function

    ''' <summary>
    ''' Обрабатываем результат подготовки выбранной процедуры
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub OnSelectCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim worker As BackgroundWorker = TryCast(sender, BackgroundWorker)
        ' The worker is unhooked and disposed after every selection, because
        ' SelectAsyncNewProcedure creates a new one each time.
        If worker IsNot Nothing Then
            RemoveHandler worker.DoWork, AddressOf SelectProcedureWork
            RemoveHandler worker.RunWorkerCompleted, AddressOf OnSelectCompleted
            worker.Dispose()
            worker = Nothing
        End If

        If Not e.Cancelled Then
            Dim resultParamsList As BwArgs = DirectCast(e.Result, BwArgs)

            If Me.WebBrowser.IsHandleCreated Then
                ' Data is the text "True" or "False"; success also closes the form with
                ' ProcedureSelected through OkCloseForm.
                If resultParamsList.Data = True.ToString Then
                    Me.WebBrowser.InvokeScript("window.externalObj.success", resultParamsList.CallbackId,
                                               resultParamsList.Data)
                    'Сразу переходим к форме процедуры
                    OkCloseForm()
                Else
                    Me.WebBrowser.InvokeScript("window.externalObj.fail", resultParamsList.CallbackId,
                                               resultParamsList.Data)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Вычисляем управляющего
    ''' </summary>
    ''' <param name="courtProc"></param>
    ''' <returns></returns>
    Private Function fp_GetArchManagerDsFromProcedure(courtProc As Procedure) As ManagerDS.ManagerRow
        ' First pass matches the manager INN exactly, skipping rows with a null inn because a
        ' typed row throws when a null column is read.
        Dim itemRow As ManagerDS.ManagerRow = f_archManagers.Manager.Where(Function(currRow) Not currRow.IsinnNull()) _
            .FirstOrDefault(Function(currRow) currRow.inn = courtProc.ManagerInn)

        If itemRow IsNot Nothing Then
            Return itemRow
        Else
            ' Second pass compares StringUtils.ShortName of each row's first, middle and last
            ' name, with null parts treated as empty, against the procedure's ManagerName, and
            ' returns the first row that matches or Nothing.
            For Each currRow As ManagerDS.ManagerRow In f_archManagers.Manager
                Dim lName As String = String.Empty
                Dim fName As String = String.Empty
                Dim mName As String = String.Empty

                If Not currRow.IslastnameNull() Then
                    lName = currRow.lastname
                End If
                If Not currRow.IsfirstnameNull() Then
                    fName = currRow.firstname
                End If
                If Not currRow.IsmiddlenameNull() Then
                    mName = currRow.middlename
                End If

                If StringUtils.ShortName(fName, mName, lName) = courtProc.ManagerName Then
                    Return currRow
                End If
            Next

            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Вычисляем стоимость процедуры
    ''' </summary>
    Private Function fp_GetProcedureCost(procedureTypeId As Guid) As String
        ' Returned as text: ObservationNew "45000", PropertyRealization or DebtRestructuring
        ' "25000", every other type "30000".
        If procedureTypeId = GetGuid(ManagerProcedureType.ObservationNew) Then
            Return "45000"
        ElseIf procedureTypeId = GetGuid(ManagerProcedureType.PropertyRealization) OrElse
               procedureTypeId = GetGuid(ManagerProcedureType.DebtRestructuring) Then
            Return "25000"
        Else
            Return "30000"
        End If
    End Function

    ''' <summary>
    ''' Пробуем разобрать адрес, пришедший в строке
    ''' </summary>
    ''' <param name="addrInString"></param>
    ''' <returns></returns>
    Private Function fp_ParseAddress(addrInString As String) As Address
        ' Each part taken from the string by the parser is trimmed, and a missing part becomes an
        ' empty string.
        If addrInString Is Nothing Then
            Return New Address()
        End If

        Dim postIndex As String = Parser.GetPostIndex(addrInString)
        Dim region As String = Parser.GetRegion(addrInString)
        Dim city As String = Parser.GetCity(addrInString)
        Dim street As String = Parser.GetAddress(addrInString)

        Dim resultAddress As Address = New Address()

        resultAddress.PostIndex = If(Not String.IsNullOrEmpty(postIndex), postIndex.Trim(), String.Empty)
        resultAddress.Subject = If(Not String.IsNullOrEmpty(region), region.Trim(), String.Empty)
        resultAddress.City = If(Not String.IsNullOrEmpty(city), city.Trim(), String.Empty)
        resultAddress.Street = If(Not String.IsNullOrEmpty(street), street.Trim(), String.Empty)

        ' RegionCode comes from the parsed region name and is forced to empty when no code is
        ' found.
        resultAddress.RegionCode = RegionAddressHelper.CodeByRegion(resultAddress.Subject, False)

        If resultAddress.RegionCode Is Nothing Then
            resultAddress.RegionCode = String.Empty
        End If

        ' The readable string is rebuilt only when index, region, city and street were all found;
        ' otherwise the original text is kept, so an address without a postal index keeps its
        ' source wording.
        If Not String.IsNullOrEmpty(resultAddress.PostIndex) AndAlso
           Not String.IsNullOrEmpty(resultAddress.Subject) AndAlso
           Not String.IsNullOrEmpty(resultAddress.City) AndAlso
           Not String.IsNullOrEmpty(resultAddress.Street) Then
            resultAddress.AddressString = resultAddress.ToReadblestring()
        Else
            resultAddress.AddressString = addrInString
        End If

        Return resultAddress
    End Function

    ''' <summary>
    ''' Вычисляем суд
    ''' </summary>
    ''' <param name="courtName"></param>
    ''' <returns></returns>
    Private Function fp_GetContactFromProcedure(courtName As String) As ContactDS.ContactRow
        ' Tries the exact name first, then the expanded form; the first matching contact is
        ' returned, or Nothing when both lookups are empty.
        Dim contactList As ContactDS = ContactBO.GetContactByNameByType(courtName,
                                                                        ContactType.Court)
        If contactList IsNot Nothing AndAlso contactList.Contact.Count > 0 Then
            Return contactList.Contact(0)
        End If

        'Если суд сокращенно 'АС ...' приводим его в форму 'Арбитражный суд ...' попробуем найти и его
        If courtName.Contains("АС") Then
            contactList = ContactBO.GetContactByNameByType(courtName.Replace("АС", "Арбитражный суд"),
                                                           ContactType.Court)
            If contactList IsNot Nothing AndAlso contactList.Contact.Count > 0 Then
                Return contactList.Contact(0)
            End If
        End If

        Return Nothing
    End Function

    Private Sub FillFakeInnToList(ByVal procedures As List(Of Procedure))
        ' One Random per call, so the values differ within one list.
        Dim r As New Random
        For Each proc In procedures
            ' Only the Fake fields are written; the real INN and name, which deduplication and
            ' filtering use, are left as they were.
            proc.FakeInn = GetFakeInn(r) 'Заполняем поле Fake ИНН. Потом установим его контрагенту
            proc.FakeDebtorName = GetFakeContragentName(proc.DebtorName) 'Меняем Наименование Контрагента.
        Next
    End Sub

    Private Function GetFakeContragentName(loadedName As String) As String
        ' Each space-separated word loses its double quotes. Words longer than three characters
        ' become their first two characters followed by five stars; shorter ones stay. Example:
        ' Alpha Beta OOO becomes Al***** Be***** OOO.
        Dim words As String() = loadedName.Split(" "c)
        Const STAR As Char = "*"c
        Dim sb As New StringBuilder()
        For i As Integer = 0 To words.Length - 1
            Dim word As String = words(i).Replace("""", "")

            If word.Length > 3 Then
                sb.Append(word.Substring(0, 2))
                sb.Append(STAR, 5)
            Else
                sb.Append(word)
            End If

            If i < words.Length - 1 Then
                sb.Append(" ")
            End If
        Next

        Return sb.ToString()
    End Function

    Private Function GetFakeInn(r As Random) As String
        ' Twelve independent digits from 0 to 9; the result may start with 0.
        Const fakeInnLength As Integer = 12
        Dim sb As New StringBuilder()
        For i As Integer = 0 To fakeInnLength - 1
            sb.Append(r.Next(0, 10))
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Обрабатываем событие нажатия кнопки перехода к форме согласий Витрины Данных
    ''' </summary>
    Public Sub OpenDatamartConsentsUrl() Implements IExternalSelectNewProcedure.OpenDatamartConsentsUrl
        ' Hands the command name to the shared controller; this form does nothing else for it.
        AMABaseController.Instance.DoCommand("OpenDatamartConsents")
    End Sub

#End Region

#End Region


    Private Sub SelectNewProcedureWebForm_FormClosing(sender As Object, e As EventArgs) Handles Me.FormClosing
        ' The browser is disposed first, so loads that are still running see IsHandleCreated as
        ' False and skip their script callbacks.
        If WebBrowser IsNot Nothing Then
            RemoveHandler WebBrowser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown

            WebBrowser.Dispose()
        End If

        If f_bw_getNewProcedure IsNot Nothing Then
            If f_bw_getNewProcedure.IsBusy Then
                ' Only requests cancellation; if the selection worker still finishes,
                ' OnSelectCompleted skips the callbacks once the browser handle is gone.
                f_bw_getNewProcedure.CancelAsync()
            End If
        End If

        DeInitLoadProceduresThread()

        ' Aborts each remote load and drops the cached lists, so nothing from this form's loads is
        ' kept once it closes.
        Me.CancelDatamartLoad()
        f_datamart_procedure_list = Nothing

        Me.CancelElrolorLoad()
        f_efrsb_procedure_list = Nothing

        listProcedureFromStore = Nothing
    End Sub
End Class
End Namespace
