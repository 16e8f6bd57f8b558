' Hosts a web page in a WebBrowser control and answers the page's calls through
' IExternalNewProcedureExchange while data collection for a procedure is set up. The page loads
' when the form's Load event fires, reads license, trial, manager consent and user exchange
' settings as JSON strings, and reports the user's choice by calling one of the closing methods.
' Each closing method sets ExchangeAction and DialogResult before Close, so the caller reads both
' once the dialog returns. ExchangeSettings is shared state: GetUserDataExchangeSettings creates
' it and StartExchangeForNewProcedure updates it, so settings must be requested before the
' exchange is started.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization
Imports OBVEVO
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Domain
Imports OBVEVO.Domain.DataExchange
Imports AMA.Support
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports log4net
Imports Newtonsoft.Json

Namespace CreditorClaims
<ComVisible(True)>
Partial Public Class ProcedureExchangeForm
    Implements IExternalNewProcedureExchange

    Private Shared ReadOnly logger As ILog = LogManager.GetLogger(GetType(ProcedureExchangeForm))

    Private ReadOnly _documentId As Guid
    Private ReadOnly _identificationId As Guid
    ''' <summary>
    ''' Case number passed in by the caller; when it is null or empty, GetCaseNumber tries to look
    ''' one up instead.
    ''' </summary>
    Private ReadOnly _caseNumber As String

    ''' <summary>
    ''' Read by the caller after the dialog closes to decide the next step. Closing with Esc leaves
    ''' it at its default value.
    ''' </summary>
    Public ExchangeAction As ProcedureStepResult
    ''' <summary>
    ''' Stays Nothing until GetUserDataExchangeSettings finds the current user.
    ''' </summary>
    Public ExchangeSettings As DataExchangeSettingsExtended

    Public Sub New(managerId As Guid, caseNumber As String)
        InitializeComponent()
        _identificationId = managerId
        _caseNumber = caseNumber
        Text = "Сбор данных по процедуре"

        ' On working areas under 720 pixels, the height is clamped to the screen; the width
        ' grows by 20 once, in InitializeComponent.
        If Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Height = Screen.FromControl(Me).WorkingArea.Height
        End If
        ' Navigation is deferred to Load, so the page is requested only once the form is being
        ' shown.
        AddHandler Load, AddressOf HandleFormLoad
    End Sub
#Region "init"
    Public Sub HandleFormLoad(sender As Object, e As EventArgs)
        WebBrowser.Navigate(WebForms.Helpers.PathHelper.ExchangeNewProcedureHtmlPath)
        ' In this form, every Navigate call is followed by this call, both here and after a
        ' license refresh.
        SetContextMenuItemForInputElement()
    End Sub
#End Region

    Public Function GetSupportIsActive() As Boolean Implements IExternalNewProcedureExchange.GetSupportIsActive
        ' Reloads the license first, so a renewal made during this session is seen. Support counts
        ' as active up to and including the moment MaxSupportDate is reached.
        WorkspaceState.InitializeLicense()
        Return WorkspaceState.MaxSupportDate >= DateTime.Now()
    End Function

    Public Function GetIsTrial() As Boolean Implements IExternalNewProcedureExchange.GetIsTrial
        Return Launcher.Host.IsTrial
    End Function


    Public Function GetManagerAcceptOffertsData() As String Implements IExternalNewProcedureExchange.GetManagerAcceptOffertsData
        Dim json As String
        ' With no manager id, default OffertsSettings are returned without a database call.
        If _identificationId = Guid.Empty Then

            json = JsonConvert.SerializeObject(New OffertsSettings())
        Else
            Dim methodResult = ManagerDataExchangeBO.GetByManagerId(_identificationId, Nothing, Nothing)
            Dim result As New OffertsSettings()
            ' Only the first matching row is used. With no rows, the defaults are serialized, just
            ' as in the empty-id case.
            If methodResult.ManagerDataExchange.Count > 0 Then
                Dim dataExchange = methodResult.ManagerDataExchange(0)
                result.AcceptedDatamart = dataExchange.is_accept_data_mart
                result.AcceptedGaltenor = dataExchange.is_accept_access
            End If
            json = JsonConvert.SerializeObject(result)
        End If
        Return json
    End Function

    Public Function GetUserDataExchangeSettings() As String Implements IExternalNewProcedureExchange.GetUserDataExchangeSettings
        Dim methodResult = UserBO.GetById(WorkspaceState.CurrentUser.Id)
        If methodResult.User.Count > 0 Then
            Dim user = methodResult.User(0)


            Dim dataExchangeSettingsString = ""
            ' A null settings column is passed to the deserializer as an empty string rather than
            ' Nothing.
            If methodResult.User(0).Isdata_exchange_settingsNull = False Then
                dataExchangeSettingsString = methodResult.User(0).data_exchange_settings
            End If

            Dim dataExchangeSettings As UserDataExchangeSettings = Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(dataExchangeSettingsString)
            ExchangeSettings = New DataExchangeSettingsExtended(dataExchangeSettings)
            ' Serialized with JavaScriptSerializer, the same serializer
            ' StartExchangeForNewProcedure uses to read the page's reply, so the property names
            ' match both ways.
            Return New JavaScriptSerializer().Serialize(ExchangeSettings)
        Else
            ' Nothing is returned when the user row is missing, and ExchangeSettings keeps its
            ' previous value.
            Return Nothing
        End If
    End Function

    Public Sub ShowActivateSupportForm() Implements IExternalNewProcedureExchange.ShowActivateSupportForm
        LicenseManager.OpenDordadorSite()
        WorkspaceState.InitializeLicense()
        'Перезагружаем браузер после окончания обновления, чтобы данные в нём обновились
        WebBrowser.Navigate(WebForms.Helpers.PathHelper.ExchangeNewProcedureHtmlPath)
        SetContextMenuItemForInputElement()
    End Sub


    Public Function GetCaseNumber() As String Implements IExternalNewProcedureExchange.GetCaseNumber
        ' The lookup runs only when no case number was supplied. Any exception is logged, and the
        ' original empty value is returned.
        If String.IsNullOrEmpty(_caseNumber) Then
            Try
                Dim managerProcedureDS As ManagerProcedureDS = ManagerProcedureBO _
                    .GetByManProcId(_documentId)
                Return managerProcedureDS.ManagerProcedure(0).verdict_def_id
            Catch ex As Exception
                logger.ErrorFormat(
                    "Ошибка при получении номера дела" & vbCrLf & vbTab & "ID процедуры: {0}," &
                    vbCrLf & vbTab & "Исключение: {1}", _documentId,
                    ex)
            End Try
        End If
        Return _caseNumber
    End Function
#Region "Обработка нажатия Esc"
    Private Sub RegisterExchangeProcedureForm_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        If e.KeyValue = Keys.Escape Then
            ' Cancel sets no ExchangeAction, so the caller can tell it apart from the OK results
            ' below.
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub
#End Region
#Region "Аргументы при закрытии формы"

    Public Sub StartExchangeForNewProcedure(settingsJson As String) Implements IExternalNewProcedureExchange.StartExchangeForNewProcedure
        ' In local database mode, the page gets a warning and the dialog stays open with nothing
        ' changed.
        If Settings.Instance.IsLocalDB Then
            Common.Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
            Return
        End If
        ExchangeAction = ProcedureStepResult.StartProcedureRegister

        ' ExchangeSettings must already exist from GetUserDataExchangeSettings. Only the three
        ' flags below are copied onto it; its other fields keep the values loaded earlier.
        Dim resSettings = New JavaScriptSerializer().Deserialize(Of DataExchangeSettingsExtended)(settingsJson)
        ExchangeSettings.DownloadEfrsbMessage = resSettings.DownloadEfrsbMessage
        ExchangeSettings.DatamartAccept = resSettings.DatamartAccept
        ' GalteNor consent is kept only when Datamart consent is also given; Datamart false with
        ' GalteNor true stores false.
        ExchangeSettings.GalteNorAccept = resSettings.DatamartAccept AndAlso resSettings.GalteNorAccept

        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Not part of the interface. It closes with OK and ExchangeAction None, unlike SkipExchange.
    ''' </summary>
    Public Sub ContinueWithoutExchange()
        ExchangeAction = ProcedureStepResult.None
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Public Sub SkipExchange() Implements IExternalNewProcedureExchange.SkipExchange
        DialogResult = DialogResult.OK
        ExchangeAction = ProcedureStepResult.SkipExchange
        Close()
    End Sub

    Public Sub BackToProcedureSelect() Implements IExternalNewProcedureExchange.BackToProcedureSelect
        DialogResult = DialogResult.OK
        ExchangeAction = ProcedureStepResult.BackToSelectProcedure
        Close()
    End Sub

#Region "Сайты/почта"

    Public Sub OpenSite(siteUrlId As String) Implements IExternalNewProcedureExchange.OpenSite
        Dim url As String = String.Empty
        ' Only "vitrina" and "galtenor" map to a URL. Any other id leaves url empty, so nothing
        ' opens.
        Select Case siteUrlId
            Case "vitrina"
                url = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.HideVitrineOnSite)
            Case "galtenor"
                url = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.GaltenorOnSite_RegisterExchange)
        End Select

        If Not String.IsNullOrEmpty(url) Then
            OpenSitePrivate(url)
        End If
    End Sub

    Public Function OpenRsitSite() As String Implements IExternalNewProcedureExchange.OpenDordadorSite
        Return OpenSitePrivate(Settings.Instance.RsitLink)
    End Function

    Public Function OpenRsitProfile() As String Implements IExternalNewProcedureExchange.OpenDordadorProfile
        Return OpenSitePrivate(Settings.Instance.RsitProfileLink)
    End Function

    Private Function OpenSitePrivate(siteUrl As String) As String
        Dim errorText = String.Empty
        Try
            If siteUrl.StartsWith("http://") OrElse siteUrl.StartsWith("https://") Then
                Common.WinAPIWrapper.ShellExecute(siteUrl)
            Else
                errorText = "Указанная ссылка не является ссылкой на веб-ресурс"
            End If
        Catch ex As Exception
            errorText = ex.Message
            logger.Error(ex.Message, ex)
        End Try

        ' The page gets JSON either way: a ResultHolder holding True on success, or a
        ' ResultOrError holding False and the message on failure.
        Dim serializer = New JavaScriptSerializer()
        If String.IsNullOrEmpty(errorText) Then
            Return serializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
        Else
            Return serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, errorText))
        End If
    End Function

    Public Sub MailToSupport() Implements IExternalNewProcedureExchange.MailToSupport
        ' The address is not checked here, so the mailto link is always passed to the system's
        ' mail handler.
        Process.Start("mailto:" & Settings.Instance.SupportEmail)
    End Sub

#End Region
#End Region

End Class
End Namespace
