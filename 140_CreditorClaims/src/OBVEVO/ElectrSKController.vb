' Connects the embedded browser section to the welrinix module by building the URL the browser
' opens and by relaying AJAX calls from the page to the module, posting results back into the
' WebView2 container. GetBrowserUrl gathers the debtor, the manager and the procedure type for the
' current state into a Процедура and asks the module for a URL. When a server link is configured,
' it moves that URL onto the configured server and appends licence parameters. BrowserExternalAjax
' runs the module call on a background task and reports a success or error code to the page
' script.
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.WebView2Adapter

Namespace OBVEVO
Public Class ElectrSKController
    Inherits CreditorClaims.ServiceCommand
    Protected Shared Property _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ElectrSKController))
    Private ReadOnly _successCode As Integer
    Private ReadOnly _errorCode As Integer
    ''' <summary>
    ''' Each constructor call replaces this shared instance, so both Init and direct construction
    ''' overwrite the previous one.
    ''' </summary>
    Private Shared _Instance As ElectrSKController = Nothing

    Private _module As valvinia.mod.welrinix.Module

    Public Shared Sub Init(view As IView, dataMart As Global.Interop.Datamart.IDatamartSender)
        _Instance = New ElectrSKController(view, dataMart)
    End Sub

    Public Sub New(view As IView, dataMart As Global.Interop.Datamart.IDatamartSender)
        MyBase.New(view)
        _Instance = Me
        ' Replaces the shared logger with one named after the runtime type, for all instances.
        _log = log4net.LogManager.GetLogger(Me.GetType())
        _successCode = 200
        _errorCode = 400
        _module = New valvinia.mod.welrinix.binded.Module(DB.g_Connection.ConnectionString, dataMart)
    End Sub

    Public Shared Property ElectrSKControllerInstance() As ElectrSKController
        Get
            Return _Instance
        End Get
        Set(value As ElectrSKController)
            _Instance = value
        End Set
    End Property

    Public Function GetBrowserUrl() As String
        Dim ama_proc As New valvinia.mod.Процедура
        ama_proc.должник = Debtor()
        ama_proc.АУ = CType(Manager(), valvinia.mod.IАУ)
        ama_proc.ama_id = AMAState.ManProcId.ToString
        ' The procedure type is filled only when a procedure is selected, and ProcedureType throws
        ' for types it does not map.
        If AMAState.ProcedureID <> Guid.Empty Then
            ama_proc.тип_процедуры = ProcedureType()
        End If
        Dim url = _module.browser_window_URL(ama_proc)
        Dim server_url = OBVEVO.Common.Settings.Instance.ReskLink
        If String.IsNullOrEmpty(server_url) Then
            Return url
        Else
            ' Scheme, host and path come from the configured link while the module URL's query
            ' string is kept, so only the server location changes.
            Dim url_parser = New Uri(server_url)
            Dim url_build = New UriBuilder(url)
            url_build.Scheme = url_parser.Scheme
            url_build.Host = url_parser.Host
            url_build.Path = url_parser.LocalPath

            Dim s As String = Nothing
            If CreditorClaims.LicenseManager2.CurrentLicense IsNot Nothing Then
                s = CreditorClaims.LicenseManager2.CurrentLicense.license_id
            End If
            ' A missing licence or licence id is sent as an empty token rather than left out.
            If s Is Nothing Then
                s = String.Empty
            End If
            AddQueryParam(url_build, "license_number", CreditorClaims.LicenseManager2.DefaultContractNumber)
            AddQueryParam(url_build, "token", s)

            ' The port is copied only when the configured link uses its scheme's default port; a
            ' non-default port in the link leaves the module URL's port in place.
            If url_parser.IsDefaultPort Then
                url_build.Port = url_parser.Port
            End If
            Return url_build.ToString()
        End If
    End Function

    Private Sub AddQueryParam(url_build As UriBuilder, name As String, value As String)
        ' UriBuilder.Query returns the text with its leading question mark, which Substring(1)
        ' drops before appending, and the setter adds the mark back; for example ?a=1 becomes
        ' a=1&token=x.
        If url_build.Query.Length > 0 Then
            url_build.Query = url_build.Query.Substring(1) & String.Format("&{0}={1}", name, value)
        Else
            url_build.Query = String.Format("{0}={1}", name, value)
        End If
    End Sub

    Private Function ProcedureType() As valvinia.mod.Тип_процедуры
        Dim procedureTypeValue = DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing)
        ' Several stored procedure types map to the same module type; for example, both
        ' PropertyRealization and DeceasedDebtor become РеализацияИмущества. Any unlisted value
        ' raises an exception that carries the value in its message.
        Select Case procedureTypeValue
            Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                Return valvinia.mod.Тип_процедуры.РеализацияИмущества
            Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings
                Return valvinia.mod.Тип_процедуры.ФинансовоеОздоровление
            Case DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.AbsentDebtor
                Return valvinia.mod.Тип_процедуры.ФинансовоеОздоровление
            Case DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.ManagerProcedureType.ExternalManagement
                Return valvinia.mod.Тип_процедуры.РеструктуризацияДолгов
            Case DBCommon.ManagerProcedureType.ObservationNew
                Return valvinia.mod.Тип_процедуры.Наблюдение
            Case DBCommon.ManagerProcedureType.ExternalManagementNew
                Return valvinia.mod.Тип_процедуры.ВнешнееУправление
            Case DBCommon.ManagerProcedureType.Observation
                Return valvinia.mod.Тип_процедуры.Наблюдение
            Case Else
                Throw New Exception(String.Format("Не получается привести тип процедуры {0}", procedureTypeValue))
        End Select
    End Function

    Private Function Debtor() As valvinia.mod.IДолжник
        Dim currentDeptorRow = DeptorBO.GetById(AMAState.DebtorID).Deptor.FirstOrDefault
        Dim debtorInfo As New valvinia.mod.Должник
        ' A missing debtor is logged and replaced by an empty debtor object so that URL building
        ' can continue.
        If currentDeptorRow Is Nothing Then
            _log.Warn(String.Format("Не получилось найти должника id={0}", AMAState.DebtorID))
            Return New valvinia.mod.Должник
        Else
            debtorInfo.фамилия = currentDeptorRow.last_name
            debtorInfo.имя = currentDeptorRow.first_name
            debtorInfo.отчество = currentDeptorRow.middle_name
            debtorInfo.ama_id = currentDeptorRow.deptor_id.ToString
            debtorInfo.ИНН = currentDeptorRow.inn
            debtorInfo.ОГРН = currentDeptorRow.ogrn
            debtorInfo.СНИЛС = currentDeptorRow.snils
            debtorInfo.наименование = DeptorBO.GetShortDebtorName(currentDeptorRow)
            debtorInfo.полное_наименование = currentDeptorRow.fullname
            Return debtorInfo
        End If
    End Function
    Private Function Manager() As valvinia.mod.АУ
        Dim currentManagerRow = ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId).Manager.FirstOrDefault
        Dim managerInfo As New valvinia.mod.АУ
        ' As with the debtor, a missing manager yields an empty object after a warning.
        If currentManagerRow Is Nothing Then
            _log.Warn(String.Format("Не получилось найти управляющего id={0}", CreditorClaims.WorkspaceState.CurrentManagerId))
            Return managerInfo
        Else
            managerInfo.фамилия = currentManagerRow.lastname
            managerInfo.имя = currentManagerRow.firstname
            managerInfo.отчество = currentManagerRow.middlename
            managerInfo.ИНН = currentManagerRow.inn
            managerInfo.ama_id = currentManagerRow.manager_id.ToString
            Return managerInfo
        End If
    End Function

    Public Sub BrowserExternalAjax(method As String, url As String, data As Object, callGroupTitle As String, lastScript As String, container As UCWebView2Container)
        ' The module call runs on a thread-pool task so the caller returns at once; the page gets
        ' the result later through the script named by callGroupTitle.
        Task.Run(Sub()
                     Try
                         Dim response = _module.browser_external_ajax(method, url, data)
                         ' VB string literals have no escapes, so these replacements double
                         ' literal backslash pairs and turn backslash-n and backslash-r pairs into
                         ' escaped forms, adding one escaping level to the serialized JSON before
                         ' it becomes a script argument.
                         Dim jsonResponse As String = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(response).Replace("\\", "\\\\").Replace("\n", "\\n").Replace("\r", "\\r")
                         InvokeBrowserCode(container, callGroupTitle, New Object() {_successCode, jsonResponse, lastScript})
                     Catch ex As Exception
                         _log.Error(String.Format("Раздел Resk - Произошла ошибка. http method: {0}, url: {1}", method, url), ex)
                         ' On failure the page gets the error code with no data, still followed by
                         ' lastScript.
                         InvokeBrowserCode(container, callGroupTitle, New Object() {_errorCode, Nothing, lastScript})
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Because this is an Async Sub, the await happens here and BrowserExternalAjax does not wait
    ''' for the script to finish.
    ''' </summary>
    Private Async Sub InvokeBrowserCode(container As UCWebView2Container, callGroupTitle As String, args As Object())
        Await container.InvokeScript(callGroupTitle, args)
    End Sub

End Class
End Namespace
