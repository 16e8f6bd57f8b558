' Opens the manager report preview for a procedure. Both public entry points return early for an
' empty id or a read-only procedure. They may show a dismissable notice about unconfirmed claim
' histories, send an analytics action and, for some report types, a datamart statistic, then show
' the preview form modally. If that form returns OK with a section name, triggerMassReportAction
' maps the name to a MainController navigation call. PreviewReport uses ManagerReportPreviewForm2.
' PreviewMassReport first builds a MassReportController around a ReportPreviewBridge and passes it
' to ManagerReportPreviewForm.
Imports GARTARO.MassReport.Core
Imports GARTARO.MassReport.Data
Imports GARTARO.MassReport.Interfaces
Imports Interop.Datamart

Namespace CreditorClaims
Public Class ReportPreviewLauncher

    ''' <summary>
    ''' Returns False only for the read-only state, after showing the read-only form. The warning
    ''' state shows an alert but still returns True, and any other state passes silently.
    ''' </summary>
    Private Shared Function checkProcAccessibility(procedureId As System.Guid, Optional owner As IWin32Window = Nothing) As Boolean
        Dim state = LicenseManager.GetProcedureState(procedureId)

        If state = ItemState.ReadOnlyState Then
            My.Forms.FormProcedureReadonlyMessage.Show(owner)
            Return False

        ElseIf state = ItemState.WarningState Then
            OBVEVO.Common.Alert.Warning(owner, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Any id that no Case matches, including one that differs only in letter case, does nothing.
    ''' </summary>
    Private Shared Sub triggerMassReportAction(actionId As String)
        ' CType throws InvalidCastException if the base controller instance is not a
        ' MainController, even when actionId matches no Case.
        Dim controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

        Select Case actionId
            Case "OpenManagerProps" : controller.OpenManagerProps()
            Case "OpenCreditorRegistrySection" : controller.OpenCreditorRegistrySection()
            Case "OpenAccountingSummarySection" : controller.OpenAccountingSummarySection()
            Case "OpenBankruptEstateSection" : controller.OpenBankruptEstateSection()
            Case "OpenBankruptEstatePersonalSection" : controller.OpenBankruptEstatePersonalSection()
            Case "OpenCurrentClaimsSection" : controller.OpenCurrentClaimsSection()
            Case "OpenCreditorMeetingSection" : controller.OpenCreditorMeetingSection()
            Case "OpenDebtorDebtsSection" : controller.OpenBankruptEstateSection()
            ' The debtor properties are opened on the tab named by this string.
            Case "OpenDebtorPropsAccountsTab" : controller.OpenDebtorProps("DebtorAccountsTab")
            Case "OpenSubsidiaryForm" : controller.OpenSubsidiaryForm()
            Case "OpenRegistryDataForm" : controller.OpenRegistryDataForm()
            Case "OpenActionsSection" : controller.OpenActionsSection()
            Case "OpenMailsSection" : controller.OpenMailsSection()
        End Select
    End Sub

    Public Shared Sub PreviewReport(procedureId As Guid, reportType As Guid, Optional owner As IWin32Window = Nothing)
        ' OrElse skips the license check and any message for an empty id.
        If procedureId.Equals(Guid.Empty) OrElse Not checkProcAccessibility(procedureId, owner) Then
            Return
        End If


        ' AndAlso skips the database query once the setting is off. Ticking the checkbox turns the
        ' setting off, so later calls show no notice and run no query.
        If OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories AndAlso OBVEVO.Data.BO.CreditorClaimHistoryBO.HasAnyNotConfirmedClaimHistory(procedureId) Then
            Dim msg As String = "С версии 4.1 в отчете АУ, в таблице ""Сведения о сумме текущих обязательств должника"", не отображаются погашения, связанные с неподтверждёнными расходами."
            Dim caption As String = Application.ProductName
            ' Using disposes the message form after its modal display.
            Using fm = New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(msg, caption, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                fm.ShowDialog(owner)
                If fm.DontShowAgain Then
                    OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories = False
                End If
            End Using
        End If
        Dim oForm = New ManagerReportPreviewForm2(procedureId, WorkspaceState.CurrentUser.Id)
        Dim ga = New OBVEVO.Analytics.GoogleAnalytics
        ga.SendAction("Превью отчета (главная форма).", "Click", "Превью отчета (главная форма).")
        ' Only the realization and observation report types send a datamart statistic; other types
        ' send none.
        If reportType = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization) Then
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.dmRealizationCurrentClaims, Nothing)
        ElseIf reportType = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew) Then
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.dmObservationCurrentClaims, Nothing)
        End If

        ' The requested section is dispatched only on OK with a non-empty name; any other result
        ' discards it.
        If oForm.ShowDialog(owner) = DialogResult.OK Then
            If Not String.IsNullOrEmpty(oForm._requestedSection) Then
                triggerMassReportAction(oForm._requestedSection)
            End If
        End If
        ' ShowDialog does not dispose the form on close, so it is disposed here.
        oForm.Dispose()
    End Sub

    ' NOTE: Вариант метода для форм массового отчета
    Public Shared Sub PreviewMassReport(procedureId As Guid, reportType As Guid, Optional owner As IWin32Window = Nothing, Optional eEfrsbSetting As Boolean = False)
        If procedureId.Equals(Guid.Empty) OrElse Not checkProcAccessibility(procedureId, owner) Then
            Return
        End If

        If OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories AndAlso OBVEVO.Data.BO.CreditorClaimHistoryBO.HasAnyNotConfirmedClaimHistory(procedureId) Then
            Dim msg As String = "С версии 4.1 в отчете АУ, в таблице ""Сведения о наличии и исполнении требований кредиторов по текущим платежам"", не отображаются погашения, связанные с неподтверждёнными расходами."
            Dim caption As String = Application.ProductName
            Using fm = New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(msg, caption, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                fm.ShowDialog(owner)
                If fm.DontShowAgain Then
                    OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories = False
                End If
            End Using
        End If

        ' The bridge is handed to the controller, which also gets the global connection, the
        ' enterprise flag and the current user and manager ids.
        Dim previewBridge As New ReportPreviewBridge()
        Dim newMassController As New MassReportController(New MassReportDAO(OBVEVO.Data.DB.g_Connection), OBVEVO.Common.Common.g_IsEnterprise, WorkspaceState.CurrentUser.Id, WorkspaceState.CurrentManagerId, previewBridge)

        Dim oForm = New ManagerReportPreviewForm(procedureId, WorkspaceState.CurrentUser.Id, newMassController, eEfrsbSetting)

        Dim ga = New OBVEVO.Analytics.GoogleAnalytics
        ga.SendAction("Превью отчета (главная форма).", "Click", "Превью отчета (главная форма).")

        ' Unlike PreviewReport, only the realization type sends a statistic here.
        If reportType = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization) Then
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.dmRealizationCurrentClaims, Nothing)
        End If

        If oForm.ShowDialog(owner) = DialogResult.OK Then
            ' This form exposes the chosen section as SelectedSection rather than
            ' _requestedSection.
            If Not String.IsNullOrEmpty(oForm.SelectedSection) Then
                triggerMassReportAction(oForm.SelectedSection)
            End If
        End If
        oForm.Dispose()
    End Sub

End Class
End Namespace
