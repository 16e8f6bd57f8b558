' Lets the user pick a procedure to register by hosting an HTML page in WebBrowser and exposing
' COM-visible methods that the page calls. Each long-running call returns a callback id at once,
' then reports back later through window.externalObj.success or window.externalObj.fail with that
' id. At construction the form loads the manager rows (all of them in enterprise mode, otherwise
' the one whose id was given) and their database procedures. The datamart, Galtenor and Elrolor
' loaders each fill their own cached list on a separate thread, dropping entries whose INN, OGRN
' or SNILS already appears among the database procedures. GetProceduresAsync merges whatever the
' caches hold at that moment on a BackgroundWorker, and SelectAsyncNewProcedure turns the chosen
' JSON record into SelectedProcedureInfo and closes the form with OK.
Imports System.ComponentModel
Imports System.Text
Imports System.Threading
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.CaseBook.Procedures
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model

Namespace CreditorClaims

    <System.Runtime.InteropServices.ComVisible(True)> _
    Partial Public Class ProcedureSelectionForm
        Implements IExternalSelectNewProcedure

        ''' <summary>
        ''' Manager id read by InitForm when not in enterprise mode; the parameterless constructor
        ''' leaves it as Guid.Empty.
        ''' </summary>
        Private _ParamData As System.Guid
        ''' <summary>
        ''' Set by each close method together with DialogResult. SkipCloseForm and OkCloseForm both
        ''' give DialogResult.OK, so callers must read this to tell them apart.
        ''' </summary>
        Public Result As RegistrationChoice
        ''' <summary>
        ''' Filled by PrepareNewProcedure only when preparation reaches its end without a warning or
        ''' error; otherwise it keeps its previous value.
        ''' </summary>
        Public SelectedProcedureInfo As CourtProcedureInfo
        'Флаг установки начальный значений
        Private _ProcedureSelected As Boolean = True
        Private Const DefaultProjectGroupId As Integer = 1
        ''' <summary>
        ''' Procedures already stored in the database for the loaded managers. Every external list
        ''' is filtered against it, and it is the source for the InAma option of the merge.
        ''' </summary>
        Private _managerProcedures As List(Of Procedure)
        ''' <summary>
        ''' Cached Galtenor result. Nothing after a failed or cancelled load or after closing; the
        ''' merge skips a Nothing cache.
        ''' </summary>
        Private _galtenorProceduresNew As List(Of Procedure)
        ''' <summary>
        ''' Cached datamart result, replaced as a whole only when a load finishes, so the merge sees
        ''' either the previous list or the complete new one.
        ''' </summary>
        Private _datamartProceduresNew As List(Of Procedure)
        ''' <summary>
        ''' Cached Elrolor result, cleared in place at the start of each load and refilled per
        ''' manager.
        ''' </summary>
        Private _elrolorProcedureNew As List(Of Procedure)
        Private _datamartProcedureLoader As DatamartProcedureLoader = Nothing
        Private _galtenorProcedureLoader As GaltenorProcedureLoader = Nothing
        Private _elrolorProcedureLoader As ElrolorProcedureLoader = Nothing
        Private _databaseProceduresLoader As DatabaseProceduresLoader = Nothing
        ''' <summary>
        ''' Manager rows; every per-manager loop in the loaders and in ResetInnerProceduresData
        ''' iterates its Manager table, so an empty table yields empty lists.
        ''' </summary>
        Private _manager As ManagerDS = Nothing
        ''' <summary>
        ''' Licence id, or Nothing when there is no current licence; passed to both the datamart and
        ''' Elrolor loaders.
        ''' </summary>
        Private _datamartPassportId As String
        Private _datamartProcedureLid As String
        ''' <summary>
        ''' Thread currently running a datamart load, or Nothing. The Load*Async methods refuse to
        ''' start while their slot is set, and the Cancel* methods abort the thread held in it.
        ''' </summary>
        Private _datamartLoadingThread As Thread = Nothing
        Private _galtenorLoadingThread As Thread = Nothing
        Private _elrolorLoadingThread As Thread = Nothing
        ''' <summary>
        ''' Runs the merge for GetProceduresAsync; created in InitForm and disposed on closing.
        ''' </summary>
        Private _getProceduresBackgrounWorker As BackgroundWorker
        ''' <summary>
        ''' Merge requests that arrive while the worker is busy. On completion only the most
        ''' recently pushed request is run and the rest are discarded.
        ''' </summary>
        Private _grounWorkerArgsStack As New Stack(Of BwArgs)
        ''' <summary>
        ''' Guards the IsBusy check and the stack, which GetProceduresAsync and the completion
        ''' handler both touch.
        ''' </summary>
        Private ReadOnly _lockObject As New Object
        ''' <summary>
        ''' A new worker is created for each selection; its handlers are removed and it is disposed
        ''' in OnNewProcedureCompleted.
        ''' </summary>
        Private _processingSelectedProcedureWorker As BackgroundWorker = Nothing
        Private Shared Loger As ILog = LogManager.GetLogger(GetType(ProcedureSelectionForm))

        ''' <summary>
        ''' Runs InitForm before _ParamData is assigned; since a Guid field starts as Guid.Empty,
        ''' the non-enterprise manager lookup receives Guid.Empty either way.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Call InitializeFormLayout()
            Call Me.InitForm()
            _ParamData = Guid.Empty
            ' Defaults to Cancel, so closing the window by any path that does not set a result is
            ' reported as Cancel.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

        ''' <summary>
        ''' Here the id is stored before InitForm because InitForm passes it to ManagerBO.GetById in
        ''' non-enterprise mode.
        ''' </summary>
        Public Sub New(ByVal managerId As Guid)
            MyBase.New()
            Call InitializeFormLayout()
            _ParamData = managerId
            Call Me.InitForm()
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

#Region "Ma"

        ''' <summary>
        ''' Sizes the form, builds the four loaders, loads the managers and their database
        ''' procedures, wires key and load handlers and creates the merge worker. It touches
        ''' WebBrowser and the form size, so it must run after the layout is initialised.
        ''' </summary>
        Private Sub InitForm()
            ' On a short screen the form shrinks to the working area and widens by 20; for
            ' example, a 700-pixel-high working area makes the form 700 high.
            If Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Me.Height = Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
                Me.Width = Me.Width + 20
            End If
            ' The current size becomes the minimum, so the user cannot shrink the form below what
            ' was just set.
            Me.MinimumSize = New Size(Me.Width, Me.Height)
            _datamartPassportId = LicenseManager2.CurrentLicense?.license_id
            _datamartProcedureLid = LicenseManager2.DefaultContractNumber
            _datamartProcedureLoader = New DatamartProcedureLoader(_datamartPassportId, _datamartProcedureLid, OBVEVO.Common.Common.g_IsEnterprise)
            _galtenorProcedureLoader = New GaltenorProcedureLoader()
            _elrolorProcedureLoader = New ElrolorProcedureLoader(_datamartPassportId)
            _databaseProceduresLoader = New DatabaseProceduresLoader()
            ' Enterprise mode loads every manager row via GetAll(Nothing); otherwise only the row
            ' for _ParamData, so all per-manager loops then run once.
            If OBVEVO.Common.Common.g_IsEnterprise Then
                _manager = BO.ManagerBO.GetAll(Nothing)
            Else
                _manager = BO.ManagerBO.GetById(_ParamData)
            End If
            ' Needs both _manager and _databaseProceduresLoader, so it has to follow their
            ' assignment.
            Call Me.ResetInnerProceduresData()
            ' Navigation is deferred to the Load event, after the constructor has finished.
            AddHandler Me.Load, AddressOf Me.OnFormLoaded
            ' Lets the form see key presses before the focused control does.
            Me.KeyPreview = True
            AddHandler Me.WebBrowser.PreviewKeyDown, AddressOf Me.WebBrowser_PreviewKeyDown
            ' The worker must exist before the page can call GetProceduresAsync.
            Call InitBackgroundGetProceduresWorker()
        End Sub

        ''' <summary>
        ''' Starts the page that drives the whole selection and attaches the input context menu once
        ''' the form is shown.
        ''' </summary>
        Public Sub OnFormLoaded(sender As Object, e As EventArgs)
            Me.WebBrowser.Navigate(PathHelper.FastCreateProcedureHtmlPath)
            Call Me.SetContextMenuItemForInputElement()
            Call SendScreenToGoogleAnalitycs(Me.Text)

        End Sub

        ''' <summary>
        ''' Marks F5 as an input key for the browser control, so it reaches the control instead of
        ''' being treated as a dialog key.
        ''' </summary>
        Private Sub WebBrowser_PreviewKeyDown(ByVal sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)
            If e.KeyCode = Windows.Forms.Keys.F5 Then
                e.IsInputKey = True
            End If
        End Sub

#End Region
        Public Function IsEnterprise() As Boolean Implements IExternalSelectNewProcedure.IsEnterprise
            Return False
        End Function
        ''' <summary>
        ''' Обработчик предпросмотра нажатий клавиш
        ''' </summary>
        Private Sub Form_PreviewKeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

            ' Escape gives the same outcome as CancelCloseForm: DialogResult Cancel and
            ' RegistrationChoice.None.
            Select Case e.KeyValue
                Case System.Windows.Forms.Keys.Escape
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Result = RegistrationChoice.None
                    Me.Close()
            End Select

        End Sub
        ''' <summary>
        ''' Called by the page and by OnNewProcedureCompleted after successful preparation; the
        ''' caller then reads SelectedProcedureInfo.
        ''' </summary>
        Public Sub OkCloseForm() Implements IExternalSelectNewProcedure.OkCloseForm
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Result = RegistrationChoice.ProcedureSelected
            Me.Close()
        End Sub

        ''' <summary>
        ''' Returns OK with RegisterWithStandartForm, so the caller opens the standard registration
        ''' form instead of using SelectedProcedureInfo.
        ''' </summary>
        Public Sub SkipCloseForm() Implements IExternalSelectNewProcedure.SkipCloseForm
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Result = RegistrationChoice.RegisterWithStandartForm
            Me.Close()
        End Sub

        Public Sub CancelCloseForm() Implements IExternalSelectNewProcedure.CancelCloseForm
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Result = RegistrationChoice.None
            Me.Close()
        End Sub

        ''' <summary>
        ''' Sets the same result as SkipCloseForm but does not call Close, so the form stays open
        ''' until something else closes it.
        ''' </summary>
        Public Sub GoStandartProcedureForm() Implements IExternalSelectNewProcedure.GoStandartProcedureForm
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Result = RegistrationChoice.RegisterWithStandartForm
        End Sub

        ''' <summary> Получение настроек формы </summary>
        Public Function GetFormSettings() As String Implements IExternalSelectNewProcedure.GetFormSettings

            ' Galtenor registration is reported as off in trial mode whatever the stored setting
            ' is, and IsTrial is sent alongside so the page can tell why.
            Dim settings = New FormSettings2() With {
              .RegisterFromGaltenor = OBVEVO.Common.Settings.Instance.ARegisterFromGaltenor AndAlso Not Launcher.Host.IsTrial,
              .RegisterFromDatamart = OBVEVO.Common.Settings.Instance.ARegisterFromDatamart,
              .RegisterFromElrolor = OBVEVO.Common.Settings.Instance.ARegisterFromElrolor,
              .IsTrial = Launcher.Host.IsTrial
            }

            ' The JSON property names are those of FormSettings2, which SaveProcedureLoadSettings
            ' expects back.
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary> Сохранение настроек </summary>
        Public Sub SaveProcedureLoadSettings(setting As String) Implements IExternalSelectNewProcedure.SaveProcedureLoadSettings
            ' A null or empty string is ignored and malformed JSON is only logged. IsTrial from
            ' the page is never stored. In trial mode, if the page sends back the settings it
            ' received, the stored Galtenor flag becomes False.
            If Not String.IsNullOrEmpty(setting) Then
                Try
                    Dim loadedSettings = JsonConvert.DeserializeObject(Of FormSettings2)(setting)
                    OBVEVO.Common.Settings.Instance.ARegisterFromDatamart = loadedSettings.RegisterFromDatamart
                    OBVEVO.Common.Settings.Instance.ARegisterFromGaltenor = loadedSettings.RegisterFromGaltenor
                    OBVEVO.Common.Settings.Instance.ARegisterFromElrolor = loadedSettings.RegisterFromElrolor
                Catch ex As Exception
                    Loger.Error("Произошла ошибка при сохранении настроек формы выбора процедуры для регистрации", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns the first matching debtor row for the manager, name and INN, or Nothing when the
        ''' lookup finds none.
        ''' </summary>
        Private Function GetDeptor(managerId As Guid, debtorName As String, debtorInn As String) As DeptorDS.DeptorRow
            Dim deptor = BO.DeptorBO.GetByNameByInnByManager(managerId, debtorName, debtorInn, Guid.Empty)
            If deptor.Deptor.Count > 0 Then
                Return deptor.Deptor.Item(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The limit applies only when a host exists and its MaxDebtors is above zero. For example,
        ''' MaxDebtors 5 with 5 debtors already stored gives False; MaxDebtors 0 always gives True.
        ''' </summary>
        Private Function CanAddStore(managerId As Guid) As Boolean
            'Проверка на максимальнное число предприятий для триального приложения для нового предприятия
            If (Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0) Then
                Dim dsDeptor = BO.DeptorBO.GetByManagerId(managerId, True)
                If (dsDeptor.Deptor.Count >= Launcher.Host.MaxDebtors) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End Function
#Region "DatamartProcedures"
        ''' <summary> Старую процедуру загрузки процедур с витрины можно использовать в новой форме </summary>
        Public Function LoadFromDatamartToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromDatamartToStoreAsync
            ' The id is returned at once; the page matches it against the later success or fail
            ' call.
            Dim callbackId = Guid.NewGuid()
            Dim loadingThread As New Thread(AddressOf DoLoadDatamartCallback)
            loadingThread.IsBackground = True
            ' CompareExchange stores the new thread only when the slot is empty, as one atomic
            ' step, so two concurrent calls cannot both start a load. The second throws to the
            ' page instead.
            If Interlocked.CompareExchange(_datamartLoadingThread, loadingThread, Nothing) Is Nothing Then
                ' Only CallbackId of the arguments is used by the callback.
                loadingThread.Start(New BwArgs(callbackId, String.Empty))
            Else
                Throw New Exception("Загрузка процедур с витрины ещё не завершена")
            End If
            Return callbackId.ToString()
        End Function

        ''' <summary> Колбэк Обёртка для загрузки процедур с витрины данных </summary>
        Private Sub DoLoadDatamartCallback(args As Object)
            ' Runs on the dedicated background thread started above; anything that is not a BwArgs
            ' is ignored without any callback to the page.
            Dim workerArgs As BwArgs
            If args IsNot Nothing AndAlso TypeOf args Is BwArgs Then

                _datamartLoadingThread = Thread.CurrentThread
                workerArgs = CType(args, BwArgs)
                Try
                    ' Results accumulate across managers. Each manager's batch is filtered against
                    ' the earlier ones, so a debtor found under two managers keeps only the first
                    ' manager's record.
                    Dim loadedProcedures As New List(Of Procedure)
                    Dim datamartResult As New List(Of Exception)
                    For Each managerItem As ManagerDS.ManagerRow In _manager.Manager
                        Try
                            Dim datamartProcedures = _datamartProcedureLoader.GetProcedures(managerItem)
                            datamartProcedures = FilterWithAma(loadedProcedures, datamartProcedures)
                            loadedProcedures.AddRange(datamartProcedures)
                        Catch ex As Exception
                            If Not OBVEVO.Common.Common.g_IsEnterprise Then
                                Throw
                            Else
                                datamartResult.Add(ex)
                            End If
                        End Try
                    Next

                    ' Fails only when every manager failed. For example, with 3 managers and 2
                    ' failures the load succeeds with the third manager's procedures; with 3
                    ' failures the first exception is rethrown. With no managers it succeeds with
                    ' an empty list.
                    If OBVEVO.Common.Common.g_IsEnterprise AndAlso datamartResult.Count > 0 AndAlso datamartResult.Count = _manager.Manager.Count Then
                        Throw datamartResult.First()
                    End If
                    ' Drops procedures whose INN, OGRN or SNILS is already among the database
                    ' procedures.
                    loadedProcedures = FilterWithAma(_managerProcedures, loadedProcedures)
                    If (OBVEVO.Common.Settings.Instance.IsUseFakeDataForDemonstrate = True) Then
                        ' Sets only the Fake fields of each procedure, leaving the real values in
                        ' place.
                        AnonimizeProcedureData(loadedProcedures)
                    End If
                    ' The cache is assigned only after all filtering, so a concurrent merge never
                    ' sees a half-built datamart list.
                    _datamartProceduresNew = loadedProcedures
                    ' After the browser is disposed on closing its handle is gone, so late results
                    ' are dropped instead of being scripted.
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsSuccess = True
                        WebBrowser.InvokeScript("window.externalObj.success", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch abortException As ThreadAbortException
                    _datamartProceduresNew = Nothing
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsCancelled = True
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch ex As Exception
                    _datamartProceduresNew = Nothing
                    Loger.Error("Произошла ошибка при загрузке процедур с витрины данных", ex)
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.ErrorText = ex.Message
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Finally
                    ' Frees the slot so a later LoadFromDatamartToStoreAsync can start a new load.
                    _datamartLoadingThread = Nothing
                End Try
            End If
        End Sub

        ''' <summary> Отмена процесса загрузки процедур с витрины </summary>
        Public Sub CancelDatamartLoad() Implements IExternalSelectNewProcedure.CancelDatamartLoad
            ' Abort failures are ignored; with no thread recorded this does nothing.
            Try
                If _datamartLoadingThread IsNot Nothing Then
                    _datamartLoadingThread.Abort()
                End If
            Catch
            End Try
        End Sub
#End Region
#Region "Galtenor"
        ''' <summary> Старую процедуру загрузки процедур с сайта суда можно использовать в новой форме </summary>
        Public Function LoadFromGaltenorToStoreAsync() As String
            ' The work runs on a thread-pool thread, and the slot checked here is set by the
            ' callback itself once it starts.
            Dim callbackId = Guid.NewGuid()
            If _galtenorLoadingThread Is Nothing Then
                ThreadPool.QueueUserWorkItem(AddressOf DoLoadGaltenorCallback, New BwArgs(callbackId, Nothing))
            Else
                Throw New Exception("Загрузка процедур с сайта суда ещё не завершена")
            End If
            Return callbackId.ToString()
        End Function

        ''' <summary> Обёртка для загрузки процедур с сайта суда </summary>
        Private Sub DoLoadGaltenorCallback(args As Object)
            Dim workerArgs As BwArgs
            If args IsNot Nothing AndAlso TypeOf args Is BwArgs Then

                ' Records the pool thread so CancelGaltenorLoad can abort it.
                _galtenorLoadingThread = Thread.CurrentThread
                workerArgs = CType(args, BwArgs)
                Try
                    ' The existing list object is emptied in place, so a merge running during the
                    ' load can see it partly filled.
                    If _galtenorProceduresNew Is Nothing Then
                        _galtenorProceduresNew = New List(Of Procedure)
                    Else
                        _galtenorProceduresNew.Clear()
                    End If
                    ' In trial mode the court site is not queried and the page gets success with
                    ' an empty list. This matches RegisterFromGaltenor being forced off for
                    ' trial in the settings.
                    If Not Launcher.Host.IsTrial Then
                        Dim galtenorResult As New List(Of Exception)
                        For Each managerItem As ManagerDS.ManagerRow In _manager.Manager
                            Try
                                ' Unlike the datamart load, batches from different managers are
                                ' not filtered against each other here.
                                Dim galtenorProcedures = _galtenorProcedureLoader.GetProcedures(managerItem)
                                _galtenorProceduresNew.AddRange(galtenorProcedures)
                            Catch ex As Exception
                                If Not OBVEVO.Common.Common.g_IsEnterprise Then
                                    Throw
                                Else
                                    galtenorResult.Add(ex)
                                End If
                            End Try
                        Next

                        ' Same rule as the datamart load: in enterprise mode the load fails only
                        ' when every manager failed.
                        If OBVEVO.Common.Common.g_IsEnterprise AndAlso galtenorResult.Count > 0 AndAlso galtenorResult.Count = _manager.Manager.Count Then
                            Throw galtenorResult.First()
                        End If
                        ' FilterWithAma returns a new list, so the field now refers to a different
                        ' object than the one filled above.
                        _galtenorProceduresNew = FilterWithAma(_managerProcedures, _galtenorProceduresNew)
                        If (OBVEVO.Common.Settings.Instance.IsUseFakeDataForDemonstrate = True) Then
                            AnonimizeProcedureData(_galtenorProceduresNew)
                        End If
                    End If
                    ' In trial mode this is reached with the list still empty, so the page gets
                    ' success with no Galtenor procedures.
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsSuccess = True
                        WebBrowser.InvokeScript("window.externalObj.success", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch galtenorAbortException As ThreadAbortException
                    ' An abort from CancelGaltenorLoad clears the cache and reports IsCancelled to
                    ' the page.
                    _galtenorProceduresNew = Nothing
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsCancelled = True
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch galtenorException As Exception
                    _galtenorProceduresNew = Nothing
                    Loger.Error("Произошла ошибка при загрузке процедур с GalteNor", galtenorException)
                    _galtenorProceduresNew = Nothing
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.ErrorText = galtenorException.Message
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Finally
                    ' Frees the slot so a new Galtenor load can be queued.
                    _galtenorLoadingThread = Nothing
                End Try
            End If
        End Sub

        ''' <summary> Отмена процесса загрузки процедур с сайта суда </summary>
        Public Sub CancelGaltenorLoad()
            ' Abort failures are ignored; with no thread recorded this does nothing.
            Try
                If _galtenorLoadingThread IsNot Nothing Then
                    _galtenorLoadingThread.Abort()
                End If
            Catch
            End Try
        End Sub
#End Region
#Region "Elrolor"
        ''' <summary> Старую процедуру загрузки процедур с сайта ЕФРСБ можно использовать в новой форме </summary>
        Public Function LoadFromElrolorToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromElrolorToStoreAsync
            ' Same pattern as the Galtenor load: queued to the thread pool and refused while a
            ' recorded load thread exists.
            Dim callbackId = Guid.NewGuid()
            If _elrolorLoadingThread Is Nothing Then
                ThreadPool.QueueUserWorkItem(AddressOf DoLoadElrolorCallback, New BwArgs(callbackId, Nothing))
            Else
                Throw New Exception("Загрузка процедур с ЕФРСБ ещё не завершена")
            End If
            Return callbackId.ToString()
        End Function

        ''' <summary> Обёртка для загрузки процедур с сайта ЕФРСБ </summary>
        Private Sub DoLoadElrolorCallback(args As Object)
            Dim workerArgs As BwArgs
            If args IsNot Nothing AndAlso TypeOf args Is BwArgs Then

                ' Records the pool thread so CancelElrolorLoad can abort it.
                _elrolorLoadingThread = Thread.CurrentThread
                workerArgs = CType(args, BwArgs)
                Try
                    ' The list is emptied in place before loading, so any earlier Elrolor result
                    ' is lost even if this load fails.
                    If _elrolorProcedureNew Is Nothing Then
                        _elrolorProcedureNew = New List(Of Procedure)
                    Else
                        _elrolorProcedureNew.Clear()
                    End If
                    ' There is no trial check here, unlike the Galtenor load, so Elrolor is
                    ' queried in trial mode too.
                    Dim elrolorResult As New List(Of Exception)
                    For Each managerItem As ManagerDS.ManagerRow In _manager.Manager
                        Try
                            Dim elrolorProcedures = _elrolorProcedureLoader.GetProcedures(managerItem)
                            _elrolorProcedureNew.AddRange(elrolorProcedures)
                        Catch ex As Exception
                            If Not OBVEVO.Common.Common.g_IsEnterprise Then
                                Throw
                            Else
                                elrolorResult.Add(ex)
                            End If
                        End Try
                    Next
                    ' In enterprise mode the load fails only when every manager failed; a partial
                    ' failure keeps the other managers' procedures.
                    If OBVEVO.Common.Common.g_IsEnterprise AndAlso elrolorResult.Count > 0 AndAlso elrolorResult.Count = _manager.Manager.Count Then
                        Throw elrolorResult.First()
                    End If
                    ' Removes procedures already present in the database by INN, OGRN or SNILS.
                    _elrolorProcedureNew = FilterWithAma(_managerProcedures, _elrolorProcedureNew)
                    If (OBVEVO.Common.Settings.Instance.IsUseFakeDataForDemonstrate = True) Then
                        AnonimizeProcedureData(_elrolorProcedureNew)
                    End If
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsSuccess = True
                        WebBrowser.InvokeScript("window.externalObj.success", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch elrolorAbortException As ThreadAbortException
                    ' An abort clears the cache and reports IsCancelled to the page.
                    _elrolorProcedureNew = Nothing
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.IsCancelled = True
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Catch elrolorException As Exception
                    _elrolorProcedureNew = Nothing
                    Loger.Error("Произошла ошибка при загрузке процедур с ЕФРСБ", elrolorException)
                    If WebBrowser.IsHandleCreated Then
                        Dim result As New ScriptResult()
                        result.ErrorText = elrolorException.Message
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, JsonConvert.SerializeObject(result))
                    End If
                Finally
                    ' Frees the slot so a new Elrolor load can be queued.
                    _elrolorLoadingThread = Nothing
                End Try
            End If
        End Sub

        ''' <summary> Отмена процесса загрузки процедур с сайта ЕФРСБ </summary>
        Public Sub CancelElrolorLoad() Implements IExternalSelectNewProcedure.CancelElrolorLoad
            ' Abort failures are ignored; with no thread recorded this does nothing.
            Try
                If _elrolorLoadingThread IsNot Nothing Then
                    _elrolorLoadingThread.Abort()
                End If
            Catch
            End Try
        End Sub
#End Region

#Region "Получение процедур из АМА, загрузки с сайтов"

        ''' <summary> Инициализация фоныового процес сосздания списка процедур </summary>
        Private Sub InitBackgroundGetProceduresWorker()
            ' One worker serves every merge request for the lifetime of the form.
            _getProceduresBackgrounWorker = New BackgroundWorker
            _getProceduresBackgrounWorker.WorkerSupportsCancellation = True
            AddHandler _getProceduresBackgrounWorker.DoWork, AddressOf GetProceduresThreadWorker
            AddHandler _getProceduresBackgrounWorker.RunWorkerCompleted, AddressOf GetProceduresThreadWorkerOnCompeate
        End Sub

        ''' <summary> Очистка ресурсов фоныового процес сосздания списка процедур </summary>
        Private Sub DisposeBackgroundGetProceduresWorker()
            ' Detaches both handlers before disposing, then drops the reference; called once, from
            ' FormClosing.
            RemoveHandler _getProceduresBackgrounWorker.DoWork, AddressOf GetProceduresThreadWorker
            RemoveHandler _getProceduresBackgrounWorker.RunWorkerCompleted, AddressOf GetProceduresThreadWorkerOnCompeate
            _getProceduresBackgrounWorker.Dispose()
            _getProceduresBackgrounWorker = Nothing
        End Sub

        ''' <summary> Создать список процедур из разных источников </summary>
        Public Function GetProceduresAsync(Data As String) As String Implements IExternalSelectNewProcedure.GetProceduresAsync
            ' If the worker is idle the request starts now; otherwise it is queued. For example,
            ' with A running and B then C arriving, C runs after A and B is discarded, so B's
            ' callback id gets no answer.
            Dim callbackId = Guid.NewGuid()
            SyncLock _lockObject
                If Not _getProceduresBackgrounWorker.IsBusy Then
                    _getProceduresBackgrounWorker.RunWorkerAsync(New BwArgs(callbackId, Data))
                Else
                    _grounWorkerArgsStack.Push(New BwArgs(callbackId, Data))
                End If
            End SyncLock
            Return callbackId.ToString()
        End Function

        ''' <summary> Фоновая работа с созданием спискп оцедур из разных источников </summary>
        Private Sub GetProceduresThreadWorker(sender As Object, e As DoWorkEventArgs)
            ' Builds the list shown on the page from the cached source lists plus the database
            ' procedures, according to the JSON filter sent by the page.
            Dim param As ProcedureLoadSettings
            Dim workerArgs As BwArgs = CType(e.Argument, BwArgs)
            ' An empty request returns a serialized empty list, which is a non-empty string, so
            ' the page receives success with no procedures.
            If String.IsNullOrEmpty(workerArgs.Data) Then
                e.Result = New BwArgs(workerArgs.CallbackId, JsonConvert.SerializeObject(New List(Of Procedure)()))
                Return
            End If
            param = JsonConvert.DeserializeObject(Of ProcedureLoadSettings)(workerArgs.Data)

            Dim proceduresNew = New List(Of Procedure)()
            Try
                ' A local copy is taken so the null check and AddRange see the same list even if a
                ' datamart load replaces the field in between.
                Dim datamartProcedures = _datamartProceduresNew
                If param.LoadFromDatamart AndAlso datamartProcedures IsNot Nothing Then
                    ' Datamart records go in first and unfiltered against the other sources; they
                    ' were already filtered against the database at load time.
                    proceduresNew.AddRange(datamartProcedures)
                End If
                If param.LoadFromElrolor AndAlso _elrolorProcedureNew IsNot Nothing Then
                    ' Sources are merged in a fixed order: datamart, then ELROLOR, then the court
                    ' site. Each later source is filtered against everything already merged, so on
                    ' a shared INN, OGRN or SNILS the earlier source's record wins.
                    Dim elrolorProcedures = FilterWithAma(proceduresNew, _elrolorProcedureNew)
                    proceduresNew.AddRange(elrolorProcedures)
                End If
                If param.LoadFromGaltenor AndAlso _galtenorProceduresNew IsNot Nothing Then
                    Dim galtenorProcedures As List(Of Procedure) = Nothing
                    ' The "active only" option is applied only to court-site and database
                    ' procedures; datamart and ELROLOR records pass regardless of IsActive.
                    If (param.IsActive) Then
                        ' With the "active only" option, inactive Galtenor procedures are dropped
                        ' before deduplication, so they cannot hide later entries either.
                        galtenorProcedures = _galtenorProceduresNew.Where(Function(p) p.IsActive).ToList
                    Else
                        galtenorProcedures = _galtenorProceduresNew
                    End If
                    galtenorProcedures = FilterWithAma(proceduresNew, galtenorProcedures)
                    proceduresNew.AddRange(galtenorProcedures)
                    ' In enterprise mode the Galtenor loader is also queried directly by INN and
                    ' by case number, and each result is filtered against everything merged so
                    ' far.
                    If OBVEVO.Common.Common.g_IsEnterprise Then
                        If Not String.IsNullOrEmpty(param.Inn) Then
                            Dim galtenorProcedureResult = _galtenorProcedureLoader.GetProceduresByDebtorInn(param.Inn, _manager)
                            galtenorProcedureResult = FilterWithAma(proceduresNew, galtenorProcedureResult)
                            proceduresNew.AddRange(galtenorProcedureResult)
                        End If
                        If Not String.IsNullOrEmpty(param.CaseNumber) Then
                            ' A case-number lookup may return Nothing, which becomes an empty list
                            ' and adds nothing.
                            Dim galtenorProcedure = _galtenorProcedureLoader.GetProcedureByCaseNumber(param.CaseNumber, _manager)
                            Dim galtenorProcedureResult As New List(Of Procedure)
                            If galtenorProcedure IsNot Nothing Then
                                galtenorProcedureResult.Add(galtenorProcedure)
                            End If
                            galtenorProcedureResult = FilterWithAma(proceduresNew, galtenorProcedureResult)
                            proceduresNew.AddRange(galtenorProcedureResult)
                        End If
                    End If
                End If
                ' Database procedures are appended without filtering; the external lists were
                ' filtered against this same list when they were loaded.
                If param.InAma Then
                    Dim amaProcedures As List(Of Procedure) = Nothing
                    If (param.IsActive) Then
                        amaProcedures = _managerProcedures.Where(Function(p) p.IsActive).ToList
                    Else
                        amaProcedures = _managerProcedures
                    End If
                    proceduresNew.AddRange(amaProcedures)
                End If
                ' Keeps records whose case number or INN contains the entered text. For example,
                ' INN filter 7701 keeps a record with INN 770123456789. When both filters are
                ' given, a match on either is enough, and records whose field is Nothing never
                ' match that field.
                If Not String.IsNullOrEmpty(param.Inn) OrElse Not String.IsNullOrEmpty(param.CaseNumber) Then _
                    proceduresNew = proceduresNew.Where(Function(p)
                                                            If Not String.IsNullOrEmpty(param.CaseNumber) AndAlso p.CaseNumber IsNot Nothing AndAlso p.CaseNumber.Contains(param.CaseNumber) Then
                                                                Return True
                                                            ElseIf Not String.IsNullOrEmpty(param.Inn) AndAlso p.Inn IsNot Nothing AndAlso p.Inn.Contains(param.Inn) Then
                                                                Return True
                                                            Else
                                                                Return False
                                                            End If
                                                        End Function).ToList()

                ' Sorted by manager name, then records not in the database before database ones
                ' (False sorts before True), then active first, newest registration first, and
                ' finally debtor name.
                Dim result = proceduresNew.OrderBy(Function(p) p.ManagerName).ThenBy(Function(p) p.InAma).ThenByDescending(Function(p) p.IsActive).ThenByDescending(Function(p) p.RegistrationDate).ThenBy(
                    Function(p) p.DebtorName).ToList()
                e.Result = New BwArgs(workerArgs.CallbackId, JsonConvert.SerializeObject(result))
            Catch ex As Exception
                Loger.Error("Произошла ошибка при загрузке списка процедур", ex)
                ' An empty Data string tells the completion handler to report failure.
                e.Result = New BwArgs(workerArgs.CallbackId, String.Empty)
            End Try
        End Sub

        ''' <summary> По завершении фоновой работы с созданием спискп оцедур из разных источников </summary>
        Private Sub GetProceduresThreadWorkerOnCompeate(sender As Object, e As RunWorkerCompletedEventArgs)
            ' A non-empty result is the JSON list passed to success; an empty one means failure
            ' and is passed to fail.
            Dim workerArgs As BwArgs = CType(e.Result, BwArgs)
            If Not String.IsNullOrEmpty(workerArgs.Data) Then
                WebBrowser.InvokeScript("window.externalObj.success", workerArgs.CallbackId, workerArgs.Data)
            Else
                WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, workerArgs.Data)
            End If
            SyncLock _lockObject
                If _grounWorkerArgsStack.Count > 0 Then
                    ' The newest pending request wins and all older ones are discarded. The worker
                    ' is no longer busy when this handler runs, so it can be restarted here.
                    Dim PopData = _grounWorkerArgsStack.Pop()
                    _grounWorkerArgsStack.Clear()
                    _getProceduresBackgrounWorker.RunWorkerAsync(PopData)
                End If
            End SyncLock
        End Sub

        ''' <summary> Очистить внутренние данные о процедуре по умолчанию </summary>
        Private Sub ResetInnerProceduresData()
            ' Reuses the list object if one exists; called from InitForm after _manager is loaded.
            If _managerProcedures IsNot Nothing Then
                _managerProcedures.Clear()
            Else
                _managerProcedures = New List(Of Procedure)
            End If
            ' Procedures of all managers are concatenated with no deduplication between managers.
            For Each managerItem As ManagerDS.ManagerRow In _manager.Manager
                _managerProcedures.AddRange(_databaseProceduresLoader.GetProcedures(managerItem))
            Next
            ' When demonstration data is on, the database procedures are masked the same way as
            ' the external ones.
            If (OBVEVO.Common.Settings.Instance.IsUseFakeDataForDemonstrate = True) Then
                AnonimizeProcedureData(_managerProcedures)
            End If
        End Sub

        ''' <summary>
        ''' Returns a new list holding the entries of proceduresList whose INN, OGRN and SNILS each
        ''' either are empty or do not occur in amaProcedures. For example, an entry with a matching
        ''' OGRN but a different INN is still dropped; an entry with all three keys empty is kept.
        ''' </summary>
        Private Function FilterWithAma(amaProcedures As List(Of Procedure),
                                       proceduresList As List(Of Procedure)) As List(Of Procedure)
            Dim result = FilterWithInn(amaProcedures, proceduresList)
            result = FilterWithOgrn(amaProcedures, result)
            result = FilterWithSnils(amaProcedures, result)
            Return result
        End Function

        Private Function FilterWithInn(procedureLists As List(Of Procedure),
                                       proceduresList As List(Of Procedure)) As List(Of Procedure)
            Return FilterWithKey(procedureLists, proceduresList, Function(p) p.Inn)
        End Function

        Private Function FilterWithOgrn(procedureLists As List(Of Procedure),
                                        proceduresList As List(Of Procedure)) As List(Of Procedure)
            Return FilterWithKey(procedureLists, proceduresList, Function(p) p.Ogrn)
        End Function

        Private Function FilterWithSnils(procedureLists As List(Of Procedure),
                                         proceduresList As List(Of Procedure)) As List(Of Procedure)
            Return FilterWithKey(procedureLists, proceduresList, Function(p) p.Snils)
        End Function

        ''' <summary>
        ''' Filters on one key. Matching uses the dictionary's default string comparison, which is
        ''' exact and case-sensitive, so a key with a trailing space does not match.
        ''' </summary>
        Private Function FilterWithKey(procedureLists As List(Of Procedure),
                                       proceduresList As List(Of Procedure),
                                       keySelector As Func(Of Procedure, String)) As List(Of Procedure)
            ' The active-first ordering decides which record is stored per key, but only key
            ' presence is read below, so that choice does not change the result. Grouping first
            ' keeps ToDictionary from failing on duplicate keys.
            Dim priorityByKey As Dictionary(Of String, Procedure) = Nothing

            ' собираем по ключу наиболее приоритетную запись из переданного списка процедур
            priorityByKey = procedureLists _
                .Where(Function(p) Not String.IsNullOrEmpty(keySelector(p))) _
                .GroupBy(Function(p) keySelector(p), Function(p) p) _
                .Select(Function(g) From groupItem In g Order By groupItem.IsActive Descending) _
                .Select(Function(o) o.First()) _
                .ToDictionary(Function(p) keySelector(p), Function(p) p)

            ' накладываем полученные приоритетные записи на список
            Dim result As New List(Of Procedure)
            For Each proceduresList1 In proceduresList
                Dim key As String = keySelector(proceduresList1)

                ' Entries without this key are kept, since they cannot be matched against the
                ' reference list.
                If Not String.IsNullOrEmpty(key) Then
                    If Not priorityByKey.ContainsKey(key) Then
                        result.Add(proceduresList1)
                    End If
                Else
                    result.Add(proceduresList1)
                End If
            Next

            Return result
        End Function

#End Region

        ''' <summary> Выбор новой процедуры </summary>
        ''' <param name="Data">Параметры процедуры в формате JSON</param>
        ''' <returns>Id Фонового процесса</returns>
        Public Function SelectAsyncNewProcedure(Data As String) As String Implements IExternalSelectNewProcedure.SelectAsyncNewProcedure
            ' A new worker per call; the field refers to the latest one, which FormClosing cancels
            ' if it is busy.
            _processingSelectedProcedureWorker = New BackgroundWorker
            _processingSelectedProcedureWorker.WorkerSupportsCancellation = True
            Dim callbackId = Guid.NewGuid()
            AddHandler _processingSelectedProcedureWorker.DoWork, AddressOf PrepareNewProcedure
            AddHandler _processingSelectedProcedureWorker.RunWorkerCompleted, AddressOf OnNewProcedureCompleted
            _processingSelectedProcedureWorker.RunWorkerAsync(New BwArgs(callbackId, Data))
            Return callbackId.ToString()
        End Function

        ''' <summary> Фоновая задача инициализации процедуры </summary>
        Public Sub PrepareNewProcedure(sender As Object, e As DoWorkEventArgs)
            ' Turns the JSON record chosen on the page into a CourtProcedureInfo draft, unless a
            ' procedure for that debtor already exists or the debtor limit is reached. Any warning
            ' or error leaves the result as "False".
            Dim workerArgs As BwArgs = CType(e.Argument, BwArgs)
            ' десериализуем данные о выбранной процедуре
            Dim procedureData As String = workerArgs.Data
            Try
                Dim selectedProcedure = JsonConvert.DeserializeObject(Of Procedure)(procedureData)
                Dim descriptionFromProcedure As CourtProcedureInfo = New CourtProcedureInfo()
                ' упарвляющий из выбранной процедуры правильно ссылается на эаписыь в ManagerDS, используем именно ее
                Dim foundManager = GetManager(selectedProcedure)
                If foundManager Is Nothing Then
                    'Если не нашли управляющего из выбранной процедуры, то выбираем первого
                    foundManager = _manager.Manager(0)
                End If
                If foundManager IsNot Nothing Then
                    descriptionFromProcedure.ManagerId = foundManager.manager_id
                    'Проверка на существющее предприятие не только по наименованию, но и ИНН
                    Dim deptorFromDB = BO.DeptorBO.GetByNameAndInn(selectedProcedure.DebtorName, selectedProcedure.Inn)
                    If deptorFromDB.Deptor.Any() Then
                        ' имеется должник с искомым наименованием, проверяем на наличие у него процедур
                        For Each dept In deptorFromDB.Deptor
                            ' A matching debtor with at least one procedure blocks registration. A
                            ' matching debtor with no procedures lets it continue, and in that
                            ' case the debtor limit is not checked, because that check is only the
                            ' ElseIf branch.
                            If BO.ManagerProcedureBO.GetByDeptorId(dept.deptor_id, True).ManagerProcedure.Count > 0 Then
                                ' в АМА уже есть данная процедура, не откроем форму создания новой процедуры
                                Invoke(New ManagerSearchBridge.VoidCallback(Sub()
                                                                       Alert.Warning(Me, "Такая процедура уже существует!")
                                                                   End Sub))
                                ' The string "False" is compared with True.ToString() in
                                ' OnNewProcedureCompleted, so anything other than "True" counts as
                                ' failure.
                                e.Result = New BwArgs(workerArgs.CallbackId, "False")
                                Return
                            End If
                        Next
                    ElseIf Not CanAddStore(descriptionFromProcedure.ManagerId) Then
                        Invoke(New ManagerSearchBridge.VoidCallback(Sub()
                                                               Alert.Warning(Me, "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." & vbNewLine & _
                                                                             "Создание нового предприятия ЗАПРЕЩЕНО! Обратитесь в сервисный центр.")
                                                           End Sub))
                        e.Result = New BwArgs(workerArgs.CallbackId, "False")
                        Return
                    End If
                End If
                descriptionFromProcedure.Debtor = New CourtDebtorInfo()
                descriptionFromProcedure.CourtName = selectedProcedure.CourtName
                descriptionFromProcedure.OrderNumber = selectedProcedure.CaseNumber
                If Not String.IsNullOrEmpty(descriptionFromProcedure.CourtName) Then
                    ' The court is resolved only when a name is present; an unknown court leaves
                    ' CourtID unset.
                    Dim court = FindCourt(descriptionFromProcedure.CourtName)
                    If court IsNot Nothing Then
                        descriptionFromProcedure.CourtID = court.contact_id
                    End If
                End If
                If selectedProcedure.ProcedureTypeId.HasValue Then
                    descriptionFromProcedure.ProcedureType = selectedProcedure.ProcedureTypeId.Value
                End If
                ' Without an explicit type, it is derived from the INN length. For example, a
                ' 12-character INN gives PropertyRealization, while a 10-character or missing INN
                ' gives CompetitiveProceedingsNew.
                If descriptionFromProcedure.ProcedureType = Guid.Empty Then
                    If Not String.IsNullOrEmpty(selectedProcedure.Inn) Then
                        If selectedProcedure.Inn.Length = 12 Then
                            descriptionFromProcedure.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                        Else
                            descriptionFromProcedure.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                        End If
                    Else
                        descriptionFromProcedure.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                    End If
                End If
                ' The order date is today's date as a short date string in the current culture's
                ' format.
                descriptionFromProcedure.OrderDate = Date.Now.ToShortDateString()
                descriptionFromProcedure.NextSessionDate = Nothing
                descriptionFromProcedure.NextSessionTimeHours = Nothing
                descriptionFromProcedure.NextSessionTimeMinutes = Nothing
                descriptionFromProcedure.FinishDate = Nothing
                descriptionFromProcedure.FileName = Nothing
                descriptionFromProcedure.FullFileName = Nothing
                descriptionFromProcedure.CourtDocumentType = 4
                descriptionFromProcedure.BeginFoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition
                descriptionFromProcedure.ProjectGroupId = 1

                ' No existing debtor is linked; the draft carries only the record's name, INN,
                ' OGRN and address.
                descriptionFromProcedure.Debtor.Id = Guid.Empty
                descriptionFromProcedure.Debtor.FullName = selectedProcedure.DebtorName
                descriptionFromProcedure.Debtor.ShortName = selectedProcedure.DebtorName
                descriptionFromProcedure.Debtor.Inn = selectedProcedure.Inn
                descriptionFromProcedure.Debtor.Ogrn = selectedProcedure.Ogrn
                ' StrToAddress returns an empty Address for a Nothing input, so the draft always
                ' gets an address object.
                descriptionFromProcedure.Debtor.Address = StrToAddress(selectedProcedure.DebtorAddress)
                If descriptionFromProcedure.Debtor.Address Is Nothing Then
                    descriptionFromProcedure.Debtor.Address = New OBVEVO.Domain.Address.Address()
                End If
                ' Leader and personal name fields, and SNILS, are cleared even if the record
                ' carried values for them.
                descriptionFromProcedure.Debtor.LeaderLastName = Nothing
                descriptionFromProcedure.Debtor.LeaderFirstName = Nothing
                descriptionFromProcedure.Debtor.LeaderMiddleName = Nothing
                descriptionFromProcedure.Debtor.LeaderFullName = Nothing
                descriptionFromProcedure.Debtor.LeaderType = DebtorLeaderType.NotDefined
                descriptionFromProcedure.Debtor.LastName = Nothing
                descriptionFromProcedure.Debtor.FirstName = Nothing
                descriptionFromProcedure.Debtor.MiddleName = Nothing
                descriptionFromProcedure.Debtor.Snils = Nothing

                Dim bankrotProcedureType() As Guid = _
                        {DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring), _
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), _
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)}
                ' The debtor is marked physical when the type is one of the three listed. For
                ' example, a type derived from a 12-character INN is PropertyRealization, which
                ' gives True.
                descriptionFromProcedure.Debtor.IsPhysical = bankrotProcedureType.Contains(descriptionFromProcedure.ProcedureType)


                descriptionFromProcedure.DateResolution = Nothing

                ' Cost follows from the final type, so it must be computed after the type is
                ' settled.
                descriptionFromProcedure.Cost = GetProcedureCost(descriptionFromProcedure.ProcedureType)
                ' Written on the worker thread before the result is reported, so it is in place by
                ' the time OkCloseForm runs.
                SelectedProcedureInfo = descriptionFromProcedure
                e.Result = New BwArgs(workerArgs.CallbackId, "True")

            Catch ex As Exception
                Loger.Error("Произошла ошибка при подготовке данных выбранной процедуры", ex)
                Dim errorMessage As New StringBuilder
                errorMessage.AppendLine("Произошла ошибка при подготовке данных выбранной процедуры")
                errorMessage.AppendLine()
                errorMessage.Append("Попробуйте зарегистрировать эту процедуру позже, либо зарегистрируйте ее вручную, нажав кнопку ""Перейти к старой форме""")
                Invoke(New ManagerSearchBridge.VoidCallback(Sub() Alert.Warning(Me, errorMessage.ToString())))
                e.Result = New BwArgs(workerArgs.CallbackId, "False")
            End Try
        End Sub

        ''' <summary>
        ''' When last, first and middle names are all empty, it uses ShortName, or FullName if
        ''' ShortName is empty; otherwise it composes the name from the three parts.
        ''' </summary>
        Private Function GetCourtDebtorFullName(debtor As CourtDebtorInfo) As String
            If String.IsNullOrEmpty(debtor.LastName) AndAlso String.IsNullOrEmpty(debtor.FirstName) AndAlso String.IsNullOrEmpty(debtor.MiddleName) Then
                Return If(Not String.IsNullOrEmpty(debtor.ShortName), debtor.ShortName, debtor.FullName)
            Else
                Return StringUtils.FullName(debtor.FirstName, debtor.MiddleName, debtor.LastName)
            End If
        End Function

        ''' <summary>
        ''' Detaches and disposes the finished worker first, so each selection's worker is released
        ''' whatever the outcome.
        ''' </summary>
        Public Sub OnNewProcedureCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Dim worker As BackgroundWorker = Nothing
            worker = TryCast(sender, BackgroundWorker)
            If worker IsNot Nothing Then
                RemoveHandler worker.DoWork, AddressOf PrepareNewProcedure
                RemoveHandler worker.RunWorkerCompleted, AddressOf OnNewProcedureCompleted
                worker.Dispose()
                worker = Nothing
            End If
            If Not e.Cancelled Then
                Dim workerArgs As BwArgs = CType(e.Result, BwArgs)
                If WebBrowser.IsHandleCreated Then
                    ' On "True" the page is told of success before the form closes with OK and
                    ' ProcedureSelected; otherwise the form stays open for another choice.
                    If workerArgs.Data = True.ToString Then
                        WebBrowser.InvokeScript("window.externalObj.success", workerArgs.CallbackId, workerArgs.Data)
                        OkCloseForm()
                    Else
                        WebBrowser.InvokeScript("window.externalObj.fail", workerArgs.CallbackId, workerArgs.Data)
                    End If
                End If
            End If

        End Sub

        ' ищем управляющего по ИНН из процедуры, если не находим, то ищем по краткому имени
        Private Function GetManager(selectedProcedure As Procedure) As ManagerDS.ManagerRow
            ' Rows with a null INN are skipped so reading m.inn cannot throw; the first exact INN
            ' match wins.
            Dim foundManager = _manager.Manager.Where(Function(m) Not m.IsinnNull()).FirstOrDefault(Function(m) m.inn = selectedProcedure.ManagerInn)

            ' Falls back to comparing the short name built from first, middle and last name with
            ' the record's ManagerName; null name parts count as empty, and the first exact match
            ' is returned.
            If foundManager Is Nothing Then
                For Each candidate As ManagerDS.ManagerRow In _manager.Manager
                    Dim lastname = String.Empty
                    Dim firstname = String.Empty
                    Dim middlename = String.Empty
                    If Not candidate.IslastnameNull Then lastname = candidate.lastname
                    If Not candidate.IsfirstnameNull Then firstname = candidate.firstname
                    If Not candidate.IsmiddlenameNull Then middlename = candidate.middlename
                    Dim shortname = StringUtils.ShortName(firstname, middlename, lastname)

                    If shortname = selectedProcedure.ManagerName Then
                        Return candidate
                    End If
                Next
                Return Nothing
            Else
                Return foundManager
            End If
        End Function

        ' по виду процедуры определяем ее стоимость.. .эта информация помеьается в черновик создания новой процедуры
        Private Function GetProcedureCost(procedureType As Guid) As String
            ' For example, ObservationNew gives "45000", PropertyRealization or DebtRestructuring
            ' give "25000", and any other type gives "30000".
            If procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                Return "45000"
            ElseIf procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                Return "25000"
            Else
                Return "30000"
            End If
        End Function

        ''' <summary>
        ''' A Nothing input gives an empty Address. Otherwise each parsed part is trimmed, or
        ''' becomes empty if missing, and RegionCode is looked up from the region and is never left
        ''' as Nothing.
        ''' </summary>
        Private Function StrToAddress(adress As String) As OBVEVO.Domain.Address.Address
            If adress Is Nothing Then
                Return New OBVEVO.Domain.Address.Address()
            End If
            Dim postIndex As String = Parser.GetPostIndex(adress)
            Dim region As String = Parser.GetRegion(adress)
            Dim city As String = Parser.GetCity(adress)
            Dim street As String = Parser.GetAddress(adress)
            Dim addressResult As New OBVEVO.Domain.Address.Address()
            addressResult.PostIndex = If(Not String.IsNullOrEmpty(postIndex), postIndex.Trim(), String.Empty)
            addressResult.Subject = If(Not String.IsNullOrEmpty(region), region.Trim(), String.Empty)
            addressResult.City = If(Not String.IsNullOrEmpty(city), city.Trim(), String.Empty)
            addressResult.Street = If(Not String.IsNullOrEmpty(street), street.Trim(), String.Empty)
            addressResult.RegionCode = RegionAddressHelper.CodeByRegion(addressResult.Subject, False)

            If addressResult.RegionCode Is Nothing Then
                addressResult.RegionCode = String.Empty
            End If
            ' The readable string is built only when all four parts were parsed. For example, if
            ' no postal index is found, AddressString keeps the original input text.
            If Not String.IsNullOrEmpty(addressResult.PostIndex) _
                AndAlso Not String.IsNullOrEmpty(addressResult.Subject) _
                AndAlso Not String.IsNullOrEmpty(addressResult.City) _
                AndAlso Not String.IsNullOrEmpty(addressResult.Street) Then

                addressResult.AddressString = addressResult.ToReadblestring()
            Else
                addressResult.AddressString = adress
            End If
            Return addressResult
        End Function

        ''' <summary>
        ''' Tries an exact name-and-type match first, then retries once with every occurrence of the
        ''' abbreviation replaced by the full words; returns the first row found or Nothing.
        ''' </summary>
        Private Function FindCourt(courtName As String) As ContactDS.ContactRow
            Dim courtContactType = DBCommon.ContactType.Court
            Dim court = BO.ContactBO.GetContactByNameByType(courtName, courtContactType)
            If court IsNot Nothing AndAlso court.Contact.Count > 0 Then
                Return court.Contact(0)
            Else
                ' Contains matches the abbreviation anywhere in the name, including inside other
                ' words.
                If courtName.Contains("АС") Then
                    court = BO.ContactBO.GetContactByNameByType(courtName.Replace("АС", "Арбитражный суд"), courtContactType)
                    If court IsNot Nothing AndAlso court.Contact.Count > 0 Then
                        Return court.Contact.Item(0)
                    End If
                End If
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Fills FakeInn and FakeDebtorName on each procedure in place; the real INN and name are
        ''' left unchanged. A new Random is created for each list.
        ''' </summary>
        Private Sub AnonimizeProcedureData(procedureList As List(Of Procedure))

            Dim rgen As New Random()
            For Each item In procedureList
                item.FakeInn = GetRandomNumberFixedSize(rgen)
                item.FakeDebtorName = AnonimizeFISFullName(item.DebtorName)
            Next
        End Sub
        ''' <summary>
        ''' Splits on single spaces and strips double quotes. Parts longer than 3 characters become
        ''' their first two characters plus five asterisks, and shorter parts stay as they are. For
        ''' example, "Ivanov Ivan Ivanovich" becomes "Iv***** Iv***** Iv*****", and empty parts from
        ''' doubled spaces keep their spacing.
        ''' </summary>
        Private Function AnonimizeFISFullName(fullName As String) As String
            Dim fioParts = fullName.Split(" "c)
            Dim sb As New StringBuilder()
            For i = 0 To fioParts.Length - 1
                Dim part = fioParts(i).Replace("""", "")
                If part.Length > 3 Then
                    sb.Append(part.Substring(0, 2))
                    sb.Append("*"c, 5)
                Else
                    sb.Append(part)
                End If
                If i < fioParts.Length - 1 Then sb.Append(" ")
            Next

            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Appends 12 independent digits from 0 to 9, so the result may start with zero.
        ''' </summary>
        Private Function GetRandomNumberFixedSize(rnd As Random) As String
            Dim result As New StringBuilder()
            For index = 0 To 11
                result.Append(rnd.Next(0, 10))
            Next
            Return result.ToString()
        End Function

        ''' <summary> Открыть страницу согласий на сбор данных </summary>
        Public Sub OpenDatamartConsentsUrl() Implements IExternalSelectNewProcedure.OpenDatamartConsentsUrl
            ' Hands the request to the application controller as a named command.
            OBVEVO.UIBase.AMABaseController.Instance.DoCommand("OpenDatamartConsents")
        End Sub

        ''' <summary>
        ''' Disposing the browser first means the IsHandleCreated checks in the load callbacks fail
        ''' afterwards, so threads aborted below do not script a disposed control.
        ''' </summary>
        Private Sub ProcedureSelectionForm_FormClosing(sender As Object, e As EventArgs) Handles Me.FormClosing
            If WebBrowser IsNot Nothing Then
                RemoveHandler WebBrowser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown
                WebBrowser.Dispose()
            End If
            If _processingSelectedProcedureWorker IsNot Nothing AndAlso _processingSelectedProcedureWorker.IsBusy Then
                _processingSelectedProcedureWorker.CancelAsync()
            End If
            ' The merge worker is disposed, but any requests still queued on the stack are left
            ' there.
            DisposeBackgroundGetProceduresWorker()
            ' Each load is aborted and its cache dropped. The aborted threads' own catch blocks
            ' also set their caches to Nothing.
            CancelGaltenorLoad()
            _galtenorProceduresNew = Nothing
            CancelDatamartLoad()
            _datamartProceduresNew = Nothing
            CancelElrolorLoad()
            _elrolorProcedureNew = Nothing
            _managerProcedures = Nothing
        End Sub

        ''' <summary>
        ''' JSON shape exchanged with the page by GetFormSettings and SaveProcedureLoadSettings.
        ''' </summary>
        Private Class FormSettings2
            Public Property RegisterFromDatamart As Boolean
            Public Property RegisterFromGaltenor As Boolean
            Public Property RegisterFromElrolor As Boolean
            Public Property IsTrial As Boolean
        End Class

        ''' <summary>
        ''' Filter sent by the page to GetProceduresAsync; properties missing from the JSON keep
        ''' their defaults, False or Nothing, which turns that source or filter off.
        ''' </summary>
        Private Class ProcedureLoadSettings
            Public Property InAma As Boolean
            Public Property IsActive As Boolean
            Public Property LoadFromGaltenor As Boolean
            Public Property LoadFromDatamart As Boolean
            Public Property LoadFromElrolor As Boolean
            Public Property Inn As String
            Public Property CaseNumber As String
        End Class

        ''' <summary>
        ''' Payload of the load callbacks. Success sets IsSuccess, a cancellation sets IsCancelled,
        ''' and a failure sets ErrorText.
        ''' </summary>
        Private Class ScriptResult
            Public Property IsSuccess As Boolean
            Public Property IsCancelled As Boolean
            Public Property ErrorText As String
        End Class

    End Class

End Namespace
