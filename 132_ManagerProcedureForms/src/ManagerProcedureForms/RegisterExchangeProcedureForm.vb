' Runs a dialog that hosts a web page for setting up data exchange on a new procedure, and lets
' that page read license, offer, user-settings and case-number data. The class is COM-visible and
' implements an exchange interface for this. On load the embedded browser opens the exchange page.
' GetUserDataExchangeSettings must run first with a found user, because it fills
' _exchangeSettings, which StartExchangeForNewProcedure later changes in place. Each closing
' method sets ExchangeResult and DialogResult before Close, so the caller reads both after the
' dialog returns.
Imports System.Runtime.InteropServices
Imports log4net
Imports OBVEVO.Domain.DataExchange
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.Common
Imports GARTARO.Domain

Namespace ManagerProcedureForms
<ComVisible(True)>
Partial Public Class RegisterExchangeProcedureForm
    Implements IExternalNewProcedureExchange

    ''' <summary>
    ''' Shared by all instances; GetCaseNumber and OpenUrl write their caught exceptions here.
    ''' </summary>
    Private Shared logger As ILog = LogManager.GetLogger(GetType(RegisterExchangeProcedureForm))

#Region "fields"
    Private ReadOnly _managerId As Guid
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _caseNumber As String
#End Region

#Region "props"
    ''' <summary>
    ''' The caller reads this after the dialog closes to choose the next step. It stays at its
    ''' default if the form is closed any other way, such as by Escape.
    ''' </summary>
    Public ExchangeResult As ProcedureStep

    ''' <summary>
    ''' Holds Nothing until GetUserDataExchangeSettings finds the current user.
    ''' </summary>
    Public _exchangeSettings As GARTARO.Domain.DataExchangeSettingsExtended
#End Region

#Region "ctor"
    Public Sub New(managerId As Guid, caseNumber As String)
        InitializeComponent()
        _managerId = managerId
        _caseNumber = caseNumber

        Me.Text = "Сбор данных по процедуре"
        ' Screens shorter than 720 px get the form clipped to the working-area height; the 20 px
        ' widening is applied once, in InitializeComponent.
        If Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height
        End If

        ' Navigation waits for Load, so the browser control exists by the time it is used.
        AddHandler Me.Load, AddressOf OnFormLoad
    End Sub

#End Region

    Public Sub OnFormLoad(sender As Object, e As EventArgs)
        WebBrowser.Navigate(PathHelper.ExchangeNewProcedureHtmlPath)
        SetContextMenuItemForInputElement()
    End Sub

    Public Function GetSupportIsActive() As Boolean Implements IExternalNewProcedureExchange.GetSupportIsActive
        ' Re-reads the license on every call. Support counts as active while its end date is not
        ' earlier than the current moment.
        WorkspaceState.InitializeLicense()
        Return WorkspaceState.MaxSupportDate >= DateTime.Now
    End Function

    Public Function GetIsTrial() As Boolean Implements IExternalNewProcedureExchange.GetIsTrial
        Return Launcher.Host.IsTrial
    End Function

    Public Function GetManagerAcceptOffertsData() As String Implements IExternalNewProcedureExchange.GetManagerAcceptOffertsData
        ' An empty manager id skips the database and returns the serialized default
        ' OffertsSettings.
        If _managerId = Guid.Empty Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New OffertsSettings())
        End If
        Dim dtds As OBVEVO.Data.DataExchangeDS = OBVEVO.Data.BO.ManagerDataExchangeBO.GetByManagerId(_managerId, Nothing, Nothing)
        Dim result As New OffertsSettings()

        ' Only the first row is used. With no rows, the default flags are returned.
        If dtds.ManagerDataExchange.Count > 0 Then
            Dim dtr As OBVEVO.Data.DataExchangeDS.ManagerDataExchangeRow = dtds.ManagerDataExchange(0)
            result.AcceptedDatamart = dtr.is_accept_data_mart
            result.AcceptedGaltenor = dtr.is_accept_access
        End If

        Return Newtonsoft.Json.JsonConvert.SerializeObject(result)
    End Function

    Public Function GetUserDataExchangeSettings() As String Implements IExternalNewProcedureExchange.GetUserDataExchangeSettings
        ' If no user row is found, the result is Nothing and _exchangeSettings keeps its previous
        ' value.
        Dim uds As OBVEVO.Data.UserDS = OBVEVO.Data.BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)
        If uds.User.Count > 0 Then
            ' A null settings column reaches the deserializer as an empty string.
            Dim stringOldSettings As String = ""
            If uds.User(0).Isdata_exchange_settingsNull() = False Then
                stringOldSettings = uds.User(0).data_exchange_settings
            End If
            Dim s As UserDataExchangeSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(stringOldSettings)
            _exchangeSettings = New DataExchangeSettingsExtended(s)

            ' JavaScriptSerializer is used here, as it is in StartExchangeForNewProcedure, which
            ' reads this same type back.
            Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(_exchangeSettings)
        Else
            Return Nothing
        End If

    End Function

    Public Sub ShowActivateSupportForm() Implements IExternalNewProcedureExchange.ShowActivateSupportForm
        ' After the buy page opens, the license is re-read and the page is reloaded, so
        ' GetSupportIsActive sees the new state.
        LicenseManager3.OpenDordadorBuyPage()
        WorkspaceState.InitializeLicense()
        WebBrowser.Navigate(PathHelper.ExchangeNewProcedureHtmlPath)
        SetContextMenuItemForInputElement()
    End Sub

    Public Function GetCaseNumber() As String Implements IExternalNewProcedureExchange.GetCaseNumber
        ' The lookup runs only when no case number was passed. If it throws, the error is logged
        ' and the stored null or empty value is returned.
        If String.IsNullOrEmpty(_caseNumber) Then
            Try
                Return OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure(0).verdict_def_id
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении номера дела" & vbCrLf & vbTab & "ID процедуры: {0}," & vbCrLf & vbTab & "Исключение: {1}", _procedureId, ex)
            End Try
        End If
        Return _caseNumber
    End Function

    Private Sub RegisterExchangeProcedureForm_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        ' Escape is the only close path that returns Cancel; all the others return OK.
        If e.KeyValue = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Public Sub StartExchangeForNewProcedure(settingsJson As String) Implements IExternalNewProcedureExchange.StartExchangeForNewProcedure
        ' In local-database mode a warning is shown and the form stays open with ExchangeResult
        ' unchanged.
        If Settings.Instance.IsLocalDB Then
            Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
            Return
        End If
        Me.ExchangeResult = ProcedureStep.StartProcedureRegister
        ' Only three flags are copied from the page's JSON; every other field of _exchangeSettings
        ' keeps the value loaded earlier.
        Dim dmds As GARTARO.Domain.DataExchangeSettingsExtended = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of GARTARO.Domain.DataExchangeSettingsExtended)(settingsJson)
        _exchangeSettings.DownloadEfrsbMessage = dmds.DownloadEfrsbMessage
        ' For example, DatamartAccept False with GalteNorAccept True stores GalteNorAccept as
        ' False.
        _exchangeSettings.DatamartAccept = dmds.DatamartAccept
        ' Galtenor acceptance is kept only when Datamart is also accepted.
        _exchangeSettings.GalteNorAccept = dmds.DatamartAccept AndAlso dmds.GalteNorAccept

        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Not part of the interface. It closes with OK but with ExchangeResult set to None.
    ''' </summary>
    Public Sub CloseWithoutAction()
        Me.ExchangeResult = ProcedureStep.None
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Sub SkipExchange() Implements IExternalNewProcedureExchange.SkipExchange
        DialogResult = DialogResult.OK
        Me.ExchangeResult = ProcedureStep.SkipExchange
        Me.Close()
    End Sub

    Public Sub BackToProcedureSelect() Implements IExternalNewProcedureExchange.BackToProcedureSelect
        DialogResult = DialogResult.OK
        Me.ExchangeResult = ProcedureStep.BackToSelectProcedure
        Me.Close()
    End Sub

    Public Sub OpenSite(site As String) Implements IExternalNewProcedureExchange.OpenSite
        Dim siteUrl As String = String.Empty

        ' Any other site value leaves siteUrl empty, so nothing is opened and no error is
        ' reported.
        Select Case site
            Case "vitrina"
                siteUrl = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.LotList)
            Case "galtenor"
                siteUrl = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Galtenor)
        End Select
        If (Not String.IsNullOrEmpty(siteUrl)) Then OpenUrl(siteUrl)
    End Sub

    ''' <summary>
    ''' Returns OpenUrl's JSON result to the caller.
    ''' </summary>
    Public Function OpenRsitSite() As String Implements IExternalNewProcedureExchange.OpenDordadorSite
        Return OpenUrl(Settings.Instance.RsitLink)
    End Function

    Public Function OpenRsitProfile() As String Implements IExternalNewProcedureExchange.OpenDordadorProfile
        Return OpenUrl(Settings.Instance.RsitProfileLink)
    End Function

    Private Function OpenUrl(url As String) As String
        Dim msg As String = String.Empty
        Try
            If url.StartsWith("http://") OrElse url.StartsWith("https://") Then
                WinAPIWrapper.ShellExecute(url)
            Else
                msg = "Указанная ссылка не является ссылкой на веб-ресурс"
            End If
        Catch ex As Exception
            msg = ex.Message
            logger.Error(ex.Message, ex)
        End Try
        Dim rsp As New System.Web.Script.Serialization.JavaScriptSerializer()

        ' Success serializes ResultHolder(True). Any message, whether a refusal or an exception
        ' text, serializes ResultOrError(False, message).
        If String.IsNullOrEmpty(msg) Then
            Return rsp.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
        Else
            Return rsp.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, msg))
        End If
    End Function

    Public Sub MailToSupport() Implements IExternalNewProcedureExchange.MailToSupport
        Dim startInfo As System.Diagnostics.ProcessStartInfo

        ' The mailto URI is handed to Process.Start with no Try, so a failure to start a mail
        ' handler propagates to the caller.
        startInfo = New System.Diagnostics.ProcessStartInfo("mailto:" & Settings.Instance.SupportEmail)

        System.Diagnostics.Process.Start(startInfo)
    End Sub

End Class
End Namespace
