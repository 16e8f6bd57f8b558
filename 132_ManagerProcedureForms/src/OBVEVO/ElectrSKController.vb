' Links the workspace to an external service shown in an embedded browser, through a welrinix
' module. GetBrowserUrl gathers the current debtor, manager and procedure type into a Процедура,
' asks the module for a URL and may rebase it onto the configured ReskLink with license and
' version query parameters. BrowserExternalAjax runs requests through the module on a background
' task and hands the result back to a page script through InvokeBrowserCode. The constructor
' stores each new instance in a shared field, and DoCommand handles the instruction command before
' deferring to the base class.
Imports valvinia.[mod]
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports GARTARO.WebView2Adapter
Imports OBVEVO.UIBase
Imports Interop.Datamart
Imports ManagerProcedureForms

Namespace OBVEVO
    Public Class ElectrSKController
        Inherits ServiceInstructionCommands
        Private Shared _opLog As ILog = OptimizationLog.Log
        ''' <summary>
        ''' Shared across instances, yet each constructor replaces it with a logger for its own
        ''' runtime type.
        ''' </summary>
        Protected Shared Property _log As ILog = log4net.LogManager.GetLogger(GetType(ElectrSKController))
        Private ReadOnly _successCode As Integer
        Private _module As welrinix.Module
        Public Shared Sub Init(view As IView, datamartSender As IDatamartSender)
            _Instance = New ElectrSKController(view, datamartSender)
        End Sub
        Public Sub New(view As IView, datamartSender As IDatamartSender)
            MyBase.New(view)
            _Instance = Me
            _log = log4net.LogManager.GetLogger(Me.GetType)
            _successCode = 200
            ' Created once per controller from the app's connection string and the datamart
            ' sender, and used both for URL building and for the ajax calls.
            _module = New welrinix.binded.Module(DB.g_Connection.ConnectionString, datamartSender)
        End Sub

        Private Shared _Instance As ElectrSKController = Nothing
        Public Shared Property ElectrSKControllerInstance As ElectrSKController
            Get
                Return _Instance
            End Get
            Set(ByVal value As ElectrSKController)
                _Instance = value
            End Set
        End Property

        Public Function GetBrowserUrl() As String
            Dim reskProcedure As New Процедура()
            reskProcedure.должник = Debtor()
            reskProcedure.АУ = Manager()
            reskProcedure.ama_id = AMAState.ManProcId.ToString()
            ' With no procedure selected the type stays unset and ProcedureType is not called.
            If AMAState.ProcedureID <> Guid.Empty Then
                reskProcedure.тип_процедуры = ProcedureType()
            End If
            Dim reskUrl = _module.browser_window_URL(reskProcedure)
            Dim reskSetting = Common.Settings.Instance.ReskLink
            ' Without a ReskLink setting the module's URL is returned unchanged, with no license
            ' or version parameters.
            If String.IsNullOrEmpty(reskSetting) Then Return reskUrl
            Dim u = New Uri(reskSetting)
            ' Scheme, host and path come from the setting, while the module URL's query is kept: a
            ' module query a=1 ends up as a=1&license_number=…&token=…&version=….
            Dim u2 = New UriBuilder(reskUrl)
            u2.Scheme = u.Scheme
            u2.Host = u.Host
            u2.Path = u.LocalPath
            Dim token = LicenseManager2.CurrentLicense?.license_id
            If token Is Nothing Then token = ""
            AddQueryParam(u2, "license_number", LicenseManager2.DefaultContractNumber)
            AddQueryParam(u2, "token", token)
            AddQueryParam(u2, "version", AppInfo.ProductVersionFull)
            ' The port is copied only when the setting URL uses its scheme's default port;
            ' otherwise the module URL's port stays.
            If u.IsDefaultPort Then
                u2.Port = u.Port
            End If
            Return u2.ToString()
        End Function
        Private Sub AddQueryParam(builder As UriBuilder, name As String, value As String)
            ' UriBuilder.Query returns the query with its leading "?", which Substring(1) strips
            ' before appending, and the setter adds it back.
            If builder.Query.Length > 0 Then
                builder.Query = $"{builder.Query.Substring(1)}&{name}={value}"
            Else
                builder.Query = $"{name}={value}"
            End If
        End Sub

        Private Function ProcedureType() As Тип_процедуры
            Dim procType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing)
            Select Case procType
                ' The older competitive and absent-debtor types map to АУ, while their New
                ' counterparts map to Конкурсное_производство.
                Case DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                    Return Тип_процедуры.АУ
                Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                    Return Тип_процедуры.Наблюдение
                Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement  'перехожу на наблюдение в процедуре восстановления
                    Return Тип_процедуры.Наблюдение
                Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.AbsentDebtorNew
                    Return Тип_процедуры.Конкурсное_производство
                Case DBCommon.ManagerProcedureType.PropertyRealization
                    Return Тип_процедуры.НРИ
                Case DBCommon.ManagerProcedureType.DebtRestructuring
                    Return Тип_процедуры.Реструктуризация
                Case DBCommon.ManagerProcedureType.DeceasedDebtor
                    Return Тип_процедуры.НРИ
                Case Else
                    ' Any other type stops URL building with an exception that names the type.
                    Throw New Exception(String.Format("Не получается привести тип процедуры {0}", procType))
            End Select
        End Function

        Private Function Debtor() As valvinia.[mod].IДолжник
            Dim dsDebtor = DeptorBO.GetById(AMAState.DebtorID)
            Dim contactDS As DeptorDS.DeptorRow = dsDebtor.Deptor.FirstOrDefault()

            Dim AmaDebtor As New valvinia.[mod].Должник()
            ' A missing debtor is logged and answered with a blank Должник, so the URL is still
            ' built; the AmaDebtor prepared above is discarded.
            If contactDS Is Nothing Then
                _log.Warn($"Не получилось найти должника id={AMAState.DebtorID}")
                Return New Должник()
            End If
            AmaDebtor.фамилия = contactDS.last_name
            AmaDebtor.имя = contactDS.first_name
            AmaDebtor.отчество = contactDS.middle_name
            AmaDebtor.ama_id = contactDS.deptor_id.ToString
            AmaDebtor.ИНН = contactDS.inn
            AmaDebtor.ОГРН = contactDS.ogrn
            AmaDebtor.СНИЛС = contactDS.snils
            AmaDebtor.наименование = BO.DeptorBO.GetShortDebtorName(contactDS)
            AmaDebtor.полное_наименование = contactDS.fullname
            Return AmaDebtor
        End Function

        Private Function Manager() As АУ
            Dim dsManager = ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId)
            Dim AmaManager As New valvinia.[mod].АУ()
            Dim contactDS As ManagerDS.ManagerRow = dsManager.Manager.FirstOrDefault()
            ' As with the debtor, a missing manager yields an empty АУ instead of failing.
            If contactDS Is Nothing Then
                _log.Warn($"Не получилось найти управляющего id={CreditorClaims.WorkspaceState.CurrentManagerId}")
                Return AmaManager
            End If

            AmaManager.фамилия = contactDS.lastname
            AmaManager.имя = contactDS.firstname
            AmaManager.отчество = contactDS.middlename
            AmaManager.ИНН = contactDS.inn
            AmaManager.ama_id = contactDS.manager_id.ToString
            Return AmaManager
        End Function

        Public Sub BrowserExternalAjax(method As String, url As String, data As Object, callback As String, context As String, browser As UCWebView2Container)
            ' Runs on the thread pool, so the caller returns at once; both success and failure are
            ' reported through the callback script, with the context passed back unchanged.
            Task.Run(
            Sub()
                Try
                    Dim response = _module.browser_external_ajax(method, url, data)
                    ' VB strings have no escapes, so these replace literal backslash sequences and
                    ' give the JSON one more level of escaping: a newline the serializer wrote as
                    ' backslash-n becomes backslash-backslash-n.
                    Dim responseInvariant As String = (New System.Web.Script.Serialization.JavaScriptSerializer()).Serialize(response).Replace("\\", "\\\\").Replace("\n", "\\n").Replace("\r", "\\r")
                    InvokeBrowserCode(browser, callback, _successCode, responseInvariant, context)
                Catch ex As Exception
                    _log.Error($"Раздел Resk - Произошла ошибка. http method: {method}, url: {url}", ex)
                    InvokeBrowserCode(browser, callback, _longDelayMs, Nothing, context)
                End Try
            End Sub)
        End Sub

        ''' <summary>
        ''' Async Sub makes each call fire-and-forget, so script errors are caught and logged here,
        ''' where callers cannot observe them.
        ''' </summary>
        Private Async Sub InvokeBrowserCode(browser As UCWebView2Container, scriptName As String, ParamArray args() As Object)
            Try
                Await browser.InvokeScript(scriptName, args)
            Catch ex As Exception
                _log.Error("Раздел Resk - Произошла ошибка при вызове скрипта в браузере.", ex)
            End Try
        End Sub

        Public Overrides Sub DoCommand(command As String)
            _opLog.WarnFormat("ElectroSK - DoCommand({0})", command)
            ' Disabled commands return before the cursor changes, so no reset is needed for them.
            If Not Me.EnabledCommand(command) Then Exit Sub
            GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Try
                Select Case command
                    Case "ServiceInstruction"
                        System.Diagnostics.Process.Start(Global.Interop.Instruction.InstructionUrlHelper.GetUrl(Global.Interop.Instruction.InstructionUrlIds.Resk))
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                ' Errors from either branch are shown to the user rather than propagated, and
                ' Finally restores the cursor in every case.
                Common.Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        End Sub
    End Class
End Namespace
