' Handles the ЕФРСБ menu actions of MainController. Each Send… method checks a permission that
' depends on a flag, then passes the current manager, procedure, debtor and main form from
' CreditorClaims.WorkspaceState and AMAState to an Elrolor call, then records a ЕФРСБ statistic
' through DoSendStatisticToDatamart. ChooseAndSendEfrsbMessage lets the user pick a message type
' and decision in a dialog configured by BuildMessageTypeSettings. DispatchEfrsbMessage turns that
' choice into a code that selects a handler. IsMessageTypeAvailable rebuilds the same settings to
' decide whether the code goes to a dedicated handler or falls through to ValidateAndSendMessage.
' The methods read procedure state from AMAState rather than from parameters, so that state must
' be loaded before any of them is called.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Interop
Imports Interop.Datamart
Imports Interop.Instruction
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports gartaro.datamart

Imports System.Windows.Forms
Imports System.IO

Namespace ManagerProcedureForms
Partial Public Class MainController
	Inherits AMABaseController
	Implements IDatamartSender

#Region "Обработчики меню ЕФРСБ. "

#Region "Обработчики стандартных сообщений. "

    ''' <summary>
    ''' When Common.g_IsProPlus is set, the current user needs the AppCommands.CommonEmployer.Create
    ''' operation in AMAState.ProjectGroup. Without it a warning is shown and the method returns
    ''' before the Elrolor call and before any statistic is sent. When the flag is clear the check
    ''' is skipped entirely. The same guard opens every Send… method in this file.
    ''' </summary>
    Public Sub SendActPersonSubsidiaryMessage()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.DoElrolorActPersonSubsidiaryMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		' The statistic is recorded only after the Elrolor call returns.
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "a-17". It follows the same guard, Elrolor call
    ''' and statistic sequence as the other senders.
    ''' </summary>
    Public Sub SendSatisfactionApplications()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.SatisfactionApplications(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "C".
    ''' </summary>
    Public Sub SendCreditorChoiceRightMessage()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.DoElrolorCreditorChoiceRightSubsidiaryMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    Public Sub SendPropertyInventoryResult()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        ' Only the PropertyRealization procedure type is refused. DeceasedDebtor shares that
        ' type's settings in BuildMessageTypeSettings but is not caught here. Through
        ' DispatchEfrsbMessage, code "m" is absent from the implemented list for both types, so
        ' this guard matters for direct callers.
        If (Me.IsProcedureOfType(AMAState.ProcedureID, DBCommon.ManagerProcedureType.PropertyRealization)) Then
            Alert.Warning(Nothing, "Сообщение о результатах инвентаризации НЕ реализовано для процедуры Реализация имущества")
            Exit Sub
        End If
        Elrolor.DoElrolorPropertyInventoryResultMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
        DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
    End Sub

    ''' <summary>
    ''' Shared target of codes "a-21", "a-25" and "a-28" in DispatchEfrsbMessage.
    ''' </summary>
    Public Sub SendProcedureCompletionMessage()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.DoElrolorCompletionOfProceduresMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "a-8".
    ''' </summary>
    Public Sub SendTerminationOfProceedings()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.DoEfrsbOnTerminationOfProceedings(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "a-23".
    ''' </summary>
    Public Sub SendCollectionNotice()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.NoticeOfCollectionFromArbitrationManager(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "a-22".
    ''' </summary>
    Public Sub SendIllegalManagerActionsMessage()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Elrolor.ServiceIllegalArbitrationManagerActions(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
		DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
	End Sub

    ''' <summary>
    ''' Reached from DispatchEfrsbMessage for code "a-6". Unlike the other senders, the user must
    ''' first choose a basis in FormCustomDialog, and the Boolean passed to Elrolor depends on which
    ''' button was pressed.
    ''' </summary>
    Public Sub SendLiberationOrDismissalMessage()
        If Common.g_IsProPlus AndAlso Not (PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Using fcd As New FormCustomDialog("Сообщение об освобождении/отстранении АУ",
                    "Основание для публикации сообщения",
                    "Отстранение",
                    "Освобождение",
                    SystemIcons.Information, 300, 0, False, True)
		fcd.ShowDialog()
		' Button1 passes True and Button2 passes False to DoEfrsbLiberationOrDismissalAuMessage.
		' Any other result, such as closing the dialog, leaves through Exit Sub. The Using block
		' still disposes the dialog, but no Elrolor call and no statistic are made.
		Select Case fcd.CustomDialogResult

			Case FormCustomDialog.CustomDialogResults.Button1

                Elrolor.DoEfrsbLiberationOrDismissalAuMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID,
					AMAState.MainForm, True)
			Case FormCustomDialog.CustomDialogResults.Button2

                Elrolor.DoEfrsbLiberationOrDismissalAuMessage(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID,
					AMAState.MainForm, False)
			Case Else

				Exit Sub
		End Select
        End Using
        ' Runs after the Using block, so the dialog is already disposed when the statistic is
        ' sent, and only when one of the two buttons was chosen.
        DoSendStatisticToDatamart(DMStatisticSections.дм_раздел_ЕФРСБ, Nothing)
    End Sub


    ''' <summary>
    ''' Shows the final report form for the current procedure, and OpenHelperAndReportOnEFRSB runs
    ''' only when the form closes with OK. Unlike the Send… methods, no permission guard and no
    ''' statistic apply here.
    ''' </summary>
    Public Sub OpenFinalReport()
        Using frmProperty As GARTARO.Data.CS.EFRSB.FormFinalReport = _
            New GARTARO.Data.CS.EFRSB.FormFinalReport(AMAState.ManProcId, AMAState.DebtorID, _
                        AMAState.ProcedureID)
        frmProperty.ShowDialog()
        If (frmProperty.DialogResult = DialogResult.OK) Then
            frmProperty.OpenHelperAndReportOnEFRSB()
        End If
        End Using
    End Sub

#End Region

    Public Sub ShowEfrsbMessages()
        ' The debtor must exist. When the lookup returns no rows, an info message is shown instead
        ' of the messages form, and only the first row is used otherwise.
        Dim ds As DeptorDS = DeptorBO.GetById(AMAState.DebtorID)
        If ds.Deptor.Count > 0 Then
            Dim dsDeptorRow As DeptorDS.DeptorRow = ds.Deptor(0)
            ' The license id is Nothing when no current license is loaded. The relevance flag is
            ' False for a trial host or one whose support has expired, so a trial host gives False
            ' whatever its support state.
            Dim strLicenseId As String = If(LicenseManager2.CurrentLicense IsNot Nothing, LicenseManager2.CurrentLicense.license_id, Nothing)
            Dim bolIsLicenseRelevant As Boolean = (Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired)

            Using frmElrolorMessages As New GARTARO.Data.CS.FedresursMessages.FormsElrolorMessageProperties.FormElrolorMessages(DB.g_Connection, AMAState.ManProcId, strLicenseId, bolIsLicenseRelevant)

                ' The update warning handler is attached only for the modal lifetime of the dialog
                ' and is detached before the Using block disposes it.
                AddHandler frmElrolorMessages.UpdateNotAvailableWarningShow, AddressOf ShowUpdateNotAvailableForm
                frmElrolorMessages.ShowDialog()
                RemoveHandler frmElrolorMessages.UpdateNotAvailableWarningShow, AddressOf ShowUpdateNotAvailableForm

            End Using
        Else
            Alert.Info(Nothing, "Для получения сообщений с ЕФРСБ необходимо зарегистрировать процедуру")
        End If
    End Sub

    ''' <summary>
    ''' Raised through UpdateNotAvailableWarningShow while FormElrolorMessages is open; it shows
    ''' SupportActivationForm modally over it.
    ''' </summary>
    Private Sub ShowUpdateNotAvailableForm()
        Dim fuw As New SupportActivationForm()
        fuw.ShowDialog()
    End Sub

#End Region

    Public Sub ChooseAndSendEfrsbMessage()
        ' When Common.g_IsLite is set, only an info message pointing to other menu items is shown,
        ' and no chooser dialog or dispatch happens.
        If Common.g_IsLite Then
            Alert.Info(AMAState.MainForm, "Функция подачи сообщения через данное меню доступна только пользователям редакции ПРО, УК и ПРО+." &
                                          vbNewLine & vbNewLine &
                                          "Для подачи сообщения нажмите на кнопку ЕФРСБ и выберите пункт ""Подать сообщение ЕФРСБ из меню"" или ""Подать сообщение ЕФРСБ из старого меню""."
                      )
        Else
            Using Frm_chooce_efrsb_message_type As New FormChooseEfrsbMessageType

                ' Settings come from the current procedure type, so the dialog is fed only the
                ' code lists defined for that type.
                Frm_chooce_efrsb_message_type.Settings = BuildMessageTypeSettings(Me.AMAState.ProcedureID)

                AddHandler Frm_chooce_efrsb_message_type.EfrsbTypeChoosed, AddressOf Handle_EfrsbTypeChoosed
                ' DirectCast requires AMAState.View to be a Form, otherwise an
                ' InvalidCastException is thrown before the dialog opens. Dispatch happens only on
                ' OK, while the EfrsbTypeChoosed handler is still attached.
                Dim dr As DialogResult = Frm_chooce_efrsb_message_type.ShowDialog(DirectCast(Me.AMAState.View, Form))
                If DialogResult.OK = dr Then
                    Me.DispatchEfrsbMessage(Frm_chooce_efrsb_message_type.Choosed_Efrsb_message_type, Frm_chooce_efrsb_message_type.Choosed_Efrsb_decision_type)
                End If
                RemoveHandler Frm_chooce_efrsb_message_type.EfrsbTypeChoosed, AddressOf Handle_EfrsbTypeChoosed
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Builds four code lists for one procedure type: message-type db_values in implemented and
    ''' actual, and decision ids in implemented_decision_type and actual_decision_type.
    ''' IsMessageTypeAvailable needs a code in both its implemented and its actual list before it
    ''' routes the code to a dedicated handler. New and old variants of a type share a branch, and
    ''' DeceasedDebtor shares the PropertyRealization branch.
    ''' </summary>
    Private Shared Function BuildMessageTypeSettings(ByVal procedureId As Guid) As Choose_Efrsb_message_type_settings
        Dim st As Choose_Efrsb_message_type_settings = New Choose_Efrsb_message_type_settings
        st.ShowOnlyActual = True
        ' The procedure type is looked up anew on every call, and this function runs both when the
        ' chooser opens and again inside IsMessageTypeAvailable.
        Select Case DBCommon.GetProcedureType(procedureId, Nothing)
            Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                st.CurrentProcedureName = "Наблюдение"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п", "C", ",", "*", "=", "/"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "о", "п", "з", "й", "I", "ё", "ж", "C", "1", ".", ",", "*", "=", "/"}
                st.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17", "11"}
                st.actual_decision_type = New String() {"30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "11", "10"}
            Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings
                st.CurrentProcedureName = "Конкурсное производство"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "C", ",", "*", "=", "/"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "3", "c", "d", "q", "r", "6", "7", "8", "т", "m", "n", "1", "b", "e", "s", "у", "х", "p", "3", "2", "о", "п", "з", "й", "I", "ё", "ж", "C", ".", ",", "*", "=", "/"}
                st.implemented_decision_type = New String() {"29", "28", "4", "8", "6", "22", "23", "17", "7"}
                st.actual_decision_type = New String() {"29", "30", "31", "28", "3", "4", "8", "6", "22", "23", "17", "12", "7", "10", "26", "27"}
            Case DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.AbsentDebtor
                st.CurrentProcedureName = "Отсутствующий дожник"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "C", ",", "*", "=", "/"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "3", "d", "q", "r", "6", "7", "8", "т", "m", "n", "p", "b", "e", "о", "s", "х", "у", "п", "з", "й", "I", "ё", "ж", "C", "1", "2", ".", ",", "*", "=", "/"}
                st.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "7", "28"}
                st.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "7", "10", "26", "27", "28"}
            Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                st.CurrentProcedureName = "Внешнее управление"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "C", ",", "*", "=", "/"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "6", "7", "8", "p", "х", "т", "m", "n", "b", "о", "п", "з", "у", "s", "й", "I", "ё", "ж", "C", "1", "e", ".", ",", "*", "=", "/"}
                st.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "1"}
                st.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "1", "10", "26", "27"}
            Case DBCommon.ManagerProcedureType.DebtRestructuring
                st.CurrentProcedureName = "Реструктуризация долгов"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п", "а", "b", "*"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "1", "о", "п", "p", "з", "й", "I", "р", "с", "а", "ф", "s", "х", "ц", "b", "e", "у", "ё", "ж", "Z", ".", "*"}
                st.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17", "18", "21"}
                st.actual_decision_type = New String() {"30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "18", "20", "21"}
            Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                st.CurrentProcedureName = "Реализация имущества"
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "b", "о", "п", "а", "*"}
                st.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "b", "e", "s", "у", "х", "p", "2", "о", "п", "з", "й", "I", "а", "ф", "ц", "1", "ё", "ж", "Z", ".", "*"}
                st.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "24", "25", "19"}
                st.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "24", "25", "19"}
            ' Unlisted procedure types get a minimal set and leave CurrentProcedureName unset.
            ' Here "*" is implemented but not actual, so IsMessageTypeAvailable returns False for
            ' it and it goes to ValidateAndSendMessage.
            Case Else
                st.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п", "*"}
                st.actual = New String() {"a", "t", "c", "d", "q", "r", "о", "п"}
                st.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17"}
                st.actual_decision_type = New String() {"4", "8", "6", "22", "23", "17"}
        End Select
        Return st
    End Function

    Public Sub DispatchEfrsbMessage(ByVal messageType As Efrsb_message_type, ByVal efrsbdt As Efrsb_decision_type)
        Dim code As String
        ' Only the db_value "a" is combined with a decision id. Type "a" with decision "29" gives
        ' "a-29" and calls SendProcedureExtensionMessage, while any other type uses its db_value
        ' alone and its decision plays no part in routing.
        If messageType.db_value = "a" Then
            code = messageType.db_value + "-" + efrsbdt.id
        Else
            code = messageType.db_value
        End If

        ' When the code is not available for the current procedure, or is available but has no
        ' case below, the message goes to ValidateAndSendMessage with the original type and
        ' decision.
        If Me.IsMessageTypeAvailable(messageType, efrsbdt) Then
            Select Case code
                ' Five decision ids, 1, 7, 11, 18 and 19, all open PrepareFedresursMessage with
                ' the same caption.
                Case "a-1"
                    PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                Case "a-7"
                    PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                Case "a-11"
                    PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                Case "a-18"
                    PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                Case "a-19"
                    PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                Case "a-29"
                    SendProcedureExtensionMessage()
                Case "a-4"
                    SendStatementMessage()
                Case "a-6"
                    SendLiberationOrDismissalMessage()
                Case "a-22"
                    SendIllegalManagerActionsMessage()
                Case "a-23"
                    SendCollectionNotice()
                Case "c"
                    SendCreditorMeetingMessage()
                Case "d"
                    SendCreditorMeetingResult()
                Case "q"
                    SendCommitteeMessage()
                Case "r"
                    SendCommitteeResult()
                Case "о"
                    SendWorkerAssemblyMessage()
                Case "п"
                    SendWorkerAssemblyResult()
                ' Keys "6" and "7" are message db_values, distinct from "a-6" and "a-7", because
                ' decision codes always carry the "a-" prefix.
                Case "6"
                    SendBuilderAssemblyMessage()
                Case "7"
                    SendBuilderAssemblyResult()
                ' This key is not the same character as the "a" tested for the prefix, so it
                ' matches as a whole db_value and is never joined with a decision id.
                Case "а"
                    SendDeliberateBankruptcyMessage()
                Case "a-24"
                    SendExemptionRulesFailure()
                Case "t"
                    ShowRequirementReceiptHelp()
                Case "*"
                    ShowClaimInclusionHelp()
                Case "a-17"
                    SendSatisfactionApplications()
                Case "m"
                    SendPropertyInventoryResult()
                Case "n"
                    SendAppraiserReport()
                Case "b"
                    ShowTradesSubmissionHelp()
                Case "="
                    SendPersonSubsidiaryDeclaration()
                Case "/"
                    SendActPersonSubsidiaryMessage()
                Case "C"
                    SendCreditorChoiceRightMessage()
                Case ","
                    SendCreditorChoiceRightChange()
                Case "a-21"
                    SendProcedureCompletionMessage()
                Case "a-25"
                    SendProcedureCompletionMessage()
                Case "a-28"
                    SendProcedureCompletionMessage()
                Case "a-8"
                    SendTerminationOfProceedings()
                Case Else
                    Call Me.ValidateAndSendMessage(messageType, efrsbdt)
            End Select
        Else
            Call Me.ValidateAndSendMessage(messageType, efrsbdt)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the settings for the current procedure rather than reusing the ones given to the
    ''' dialog. For "a", both the type and the decision id must be in their implemented and actual
    ''' lists. In Observation decision "11" passes, while in CompetitiveProceedings "10" is actual
    ''' but not implemented, so the result is False. Other types check only the db_value: "m" passes
    ''' in CompetitiveProceedings and fails in Observation.
    ''' </summary>
    Private Function IsMessageTypeAvailable(ByVal messageType As Efrsb_message_type, ByVal efrsbdt As Efrsb_decision_type) As Boolean
        Dim res As Boolean
        Dim settings As Choose_Efrsb_message_type_settings = BuildMessageTypeSettings(Me.AMAState.ProcedureID)
        If messageType.db_value = "a" Then
            res = settings.implemented.Contains(messageType.db_value) AndAlso settings.implemented_decision_type.Contains(efrsbdt.id) _
                AndAlso settings.actual.Contains(messageType.db_value) AndAlso settings.actual_decision_type.Contains(efrsbdt.id)

        Else
            res = settings.implemented.Contains(messageType.db_value) AndAlso settings.actual.Contains(messageType.db_value)

        End If
        Return res
    End Function



End Class
End Namespace
