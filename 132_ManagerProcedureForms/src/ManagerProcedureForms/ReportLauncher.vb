' Static entry points that open the two manager-report preview dialogs for a procedure. Each
' public method first needs a non-empty procedure id and a state check that can refuse read-only
' procedures. It may then show a one-time notice about unconfirmed claim histories, and then shows
' the preview modally. When the dialog closes with OK and names a section, OpenSection maps that
' name to a navigation call on the main controller. CreateMassReportController builds the report
' controller from the shared connection, the current user and manager, and the configured report
' time.
Imports OBVEVO.Common.CS.Providers
Imports GARTARO.MassReport.Forms
Imports GARTARO.MassReport.Core
Imports GARTARO.MassReport.Data
Imports GARTARO.MassReport.Interfaces

Namespace ManagerProcedureForms
Public Class ReportLauncher

#Region "Методы"
    ''' <summary>
    ''' Returns False only for the read-only state, after showing the read-only dialog modelessly.
    ''' The warning state shows a message but still returns True, as does any other state.
    ''' </summary>
    Private Shared Function CheckProcedureState(ByVal procedureId As Guid, Optional ByVal owner As IWin32Window = Nothing) As Boolean
        Select Case LicenseManager3.GetProcedureState(procedureId)
            Case ValidationState.ReadOnlyState
                Call New ProcedureReadOnlyDialog().Show(owner)
                Return False
            Case ValidationState.WarningState
                OBVEVO.Common.Alert.Warning(owner, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End Select
        Return True
    End Function

    Private Shared Sub OpenSection(ByVal sectionName As String)
        ' A name not listed falls through the Select and does nothing. Both the bankrupt-estate
        ' and debtor-debts names lead to the same estate section call.
        Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

        Select Case sectionName
            Case "OpenManagerProps" : controller.ConfirmManagerChange()
            Case "OpenCreditorRegistrySection" : controller.ShowRegistryClaimSection()
            Case "OpenAccountingSummarySection" : controller.ShowAccountingSummarySection()
            Case "OpenBankruptEstateSection" : controller.ShowMassaAllByListSection()
            Case "OpenBankruptEstatePersonalSection" : controller.ShowPersonalItemList()
            Case "OpenCurrentClaimsSection" : controller.ShowRegistryClaimCurSection()
            Case "OpenCreditorMeetingSection" : controller.ShowAssemblySection()
            Case "OpenDebtorDebtsSection" : controller.ShowMassaAllByListSection()
            Case "OpenDebtorPropsAccountsTab" : controller.OpenProcedureEditor("DebtorAccountsTab")
            Case "OpenSubsidiaryForm" : controller.OpenSubsidiaryMain()
            Case "OpenRegistryDataForm" : controller.OpenRegistryReport()
            Case "OpenActionsSection" : controller.ShowActionSection()
            Case "OpenMailsSection" : controller.ShowMailSection()
        End Select

    End Sub

    Private Shared Sub ShowClaimHistoryWarning(ByVal procedureId As Guid, Optional ByVal owner As IWin32Window = Nothing)
        ' The notice appears only while this setting is on and the procedure has an unconfirmed
        ' claim history. Ticking the checkbox in the message turns the setting off for later
        ' calls.
        If OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories Then
            If OBVEVO.Data.BO.CreditorClaimHistoryBO.HasAnyNotConfirmedClaimHistory(procedureId) Then
                Dim caption As String = System.Windows.Forms.Application.ProductName
                Dim messageText As String = "С версии 4.1 в отчете АУ, в таблице ""Сведения о сумме текущих обязательств должника"", не отображаются погашения, связанные с неподтверждёнными расходами."

                Using form As New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(messageText, caption, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK, 450)
                    form.ShowDialog(owner)

                    If form.DontShowAgain Then
                        OBVEVO.Common.Settings.Instance.ShowWarning410ManagerReportAboutClaimHistories = False
                    End If

                End Using

            End If

        End If

    End Sub

    Private Shared Sub SendStatistic(ByVal procedureTypeId As Guid)
        Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

        ' Only these two procedure types send statistics; every other type sends nothing.
        Select Case procedureTypeId
            Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ateEditDateReportBankrupt, Nothing)
            Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ateEditDateReportSuspension, Nothing)
        End Select
    End Sub

    Public Shared Sub ShowSectionDialog(ByVal procedureId As Guid, ByVal procedureTypeId As Guid, Optional ByVal owner As IWin32Window = Nothing)
        ' Comparing a Guid with Nothing tests it against Guid.Empty, so an empty id shows no
        ' dialog and no warnings.
        If procedureId <> Nothing AndAlso CheckProcedureState(procedureId, owner) Then
            ShowClaimHistoryWarning(procedureId, owner)

            Using dialog As New ManagerReportPreviewForm2(procedureId, WorkspaceState.CurrentUser.Id)
                ' Statistics are sent after the dialog is constructed and before it is shown,
                ' whatever the user then does in it.
                SendStatistic(procedureTypeId)

                ' The section opens while still inside the Using block, from the name the dialog
                ' left in _lastSectionName. An empty name, or any result other than OK, opens
                ' nothing.
                If dialog.ShowDialog(owner) = DialogResult.OK AndAlso String.IsNullOrEmpty(dialog._lastSectionName) = False Then
                    OpenSection(dialog._lastSectionName)
                End If

            End Using

        End If

    End Sub

    Public Shared Sub ShowMassReportDialog(ByVal procedureId As Guid, ByVal procedureTypeId As Guid, Optional ByVal owner As IWin32Window = Nothing, Optional ByVal creditorClaim As Boolean = False)
        If procedureId <> Nothing AndAlso CheckProcedureState(procedureId, owner) Then
            ShowClaimHistoryWarning(procedureId, owner)
            ' On this path the report controller is built here and passed to the preview, and no
            ' statistics are sent.
            Dim reportController As MassReportController = CreateMassReportController()
            Using dialog As New ManagerReportPreviewForm(procedureId, WorkspaceState.CurrentUser.Id, reportController, creditorClaim)
                ' The creditorClaim flag goes to the preview unchanged. The section to open comes
                ' from _requestedSection, not from _lastSectionName as in the other dialog.
                If dialog.ShowDialog(owner) = DialogResult.OK AndAlso String.IsNullOrEmpty(dialog._requestedSection) = False Then
                    OpenSection(dialog._requestedSection)
                End If

            End Using
        End If

    End Sub
#End Region

    ''' <summary>
    ''' The reports controller of both previews (ManagerReportPreviewForm2 asks for it on its first report call).
    ''' </summary>
    Friend Shared Function CreateMassReportController() As MassReportController
        ' The bridge gets a time provider built from the configured manager-report date-time
        ' setting.
        Dim bridge = New ReportPreviewBridge(New AMATimeProvider(OBVEVO.Common.Settings.Instance.ManagerReportDateTime))
        Dim reportDao As New MassReportDAO(OBVEVO.Data.DB.g_Connection)
        Return New MassReportController(reportDao, OBVEVO.Common.Common.g_IsProPlus, WorkspaceState.CurrentUser.Id, WorkspaceState.CurrentManagerId, bridge)
    End Function

End Class
End Namespace
