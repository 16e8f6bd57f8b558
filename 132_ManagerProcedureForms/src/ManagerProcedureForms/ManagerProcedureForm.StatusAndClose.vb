' Part of the procedure properties form: it opens the finish-status dialog and the
' continuation-history dialog, asks for confirmation on close, builds full names from data rows,
' and runs the packet-request click flow. EditContinueHistory sets HasUnsavedContinuation when the
' continuation history changes, and ConfirmClose reads that flag when the form is closing. The
' click handler refreshes _generalTab2 from the browser tab. EditContinueHistory reads
' CourtMeetingDate from whatever _generalTab2 holds at that moment. Row 0 of
' _procedureDataSet.ManagerProcedure is the row that these edits are made to and saved from.
Imports System.ComponentModel
Imports OBVEVO.Data, OBVEVO.Data.CS, OBVEVO.Common.CS, OBVEVO.Common, OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase, OBVEVO.Domain.Procedures, DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports DM = Interop.Datamart.DatamartClass
Imports System.Runtime.InteropServices
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Model
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.Domain
Imports Newtonsoft.Json
Imports System.Text

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm

    ''' <summary>
    ''' Holds the form's setting flags as one FormOpenFlags bitmask, so several flags can be set
    ''' together and each one can be tested or cleared on its own.
    ''' </summary>
    Public Class SettingFlagsState
        Private _formSettingFlags As FormOpenFlags
        ''' <summary>
        ''' Признаки настройки формы
        ''' </summary>
        Public Property FormSettingFlags() As FormOpenFlags
            Get
                Return _formSettingFlags
            End Get
            Set(ByVal value As FormOpenFlags)
                _formSettingFlags = value
            End Set
        End Property
        ''' <summary>
        ''' True only when no bit is set, that is, when the mask equals FormOpenFlags.None.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags() As Boolean
            Get
                Return FormSettingFlags = FormOpenFlags.None
            End Get
        End Property
        ''' <summary>
        ''' Добавляет признак настройки в список
        ''' </summary>
        Public Sub AddSettingFlag(ByVal byFlag As FormOpenFlags)
            ' A bitwise Or, so adding a flag that is already set leaves the mask unchanged.
            FormSettingFlags = FormSettingFlags Or byFlag
        End Sub
        ''' <summary>
        ''' Удаляет признак настройки из списка
        ''' </summary>
        Public Sub RemoveSettingFlag(ByVal byFlag As FormOpenFlags)
            ' And Not clears only the bits of byFlag and keeps the rest; removing a flag that is
            ' absent does nothing.
            FormSettingFlags = FormSettingFlags And Not byFlag
        End Sub
    End Class

    ''' <summary>
    ''' The finish status dialog of the procedure, with its EFRSB message kept by the bridge; a debt
    ''' restructuring (IsSanationMode) is the RD case. Nothing when the dialog is cancelled.
    ''' </summary>
    Private Function EditProcedureStatus() As OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus?
        ' The bridge, DAO and controller are created fresh on each call and live only as long as
        ' the dialog.
        Dim bridge As New EfrsbProcedureStatusBridge(New GARTARO.EFRSB.DB.DAO.EfrsbDemandDAO(DB.g_Connection))
        Dim controller As New GARTARO.ProcedureStatus.Core.ProcedureStatusController(New GARTARO.ProcedureStatus.Data.ProcedureStatusDAO(), bridge)
        Using statusForm As New GARTARO.ProcedureStatus.Forms.FormProcedureStatus(controller, _manProcId, IsSanationMode)
            ' Any result other than OK, including closing the window, returns Nothing, so callers
            ' treat Nothing as "no change".
            If statusForm.ShowDialog(Me) <> DialogResult.OK Then
                Return Nothing
            End If
            Return statusForm.SelectedStatus
        End Using
    End Function

    ''' <returns>Действующая дата продления</returns>
    Private Function EditContinueHistory() As Date?
        ' With no procedure row loaded there is nothing to edit, so the error is shown and Nothing
        ' is returned.
        If _procedureDataSet.ManagerProcedure.Count = 0 Then
            Dim ex As New ApplicationException("Для открытия формы истории продлений процедуры должны быть загружены данные по процедуре.")
            Alert.Error(Me, ex.Message, ex)
            Return Nothing
        Else
            Dim row As ManagerProcedureDS.ManagerProcedureRow = _procedureDataSet.ManagerProcedure(0)
            Dim messs As String = String.Empty
            If Not row.Isprocedure_continue_history_jsonNull Then messs = row.procedure_continue_history_json
            ' Despite its name, this is True when procedure_continue holds a value.
            Dim continue_is_Null As Boolean = Not row.Isprocedure_continueNull
            ' When a continuation date exists but no history does, the history is seeded with a
            ' one-item list holding that date. The seed is written into the row straight away,
            ' before the dialog opens.
            If continue_is_Null AndAlso String.IsNullOrEmpty(messs) Then
                Dim continue_date = New ProcedureContinueInfo()
                continue_date.ProcedureContinueDate = row.procedure_continue
                messs = JsonConvert.SerializeObject(New List(Of ProcedureContinueInfo) From {continue_date})
                row.procedure_continue_history_json = messs
            ElseIf Not continue_is_Null AndAlso String.IsNullOrEmpty(messs) Then
                messs = "[]"
            End If
            ' Bankruptcy, recovery and sanation modes use ProcedureContinueHistoryForm; every
            ' other mode uses ProcedureContinueHistoryForm2. Both branches handle the result in
            ' the same way.
            If IsBankruptcyMode OrElse IsRecoveryMode OrElse IsSanationMode Then
                Using f As New ProcedureContinueHistoryForm(messs)
                    Dim test As String = f.Text
                    Dim lName As String = row.d_name
                    Dim PsName As String = row.p_shortname
                    ' The title is the form's own caption followed by the debtor name and the
                    ' short name, separated by a space and a comma.
                    test = $"{test} {lName}, {PsName}"
                    f.Text = test
                    ' The dialog result is ignored; a change is detected only by comparing the
                    ' returned JSON with the JSON the dialog was given.
                    f.ShowDialog(Me)
                    ' Comparing against messs, which may be the freshly seeded JSON, means an
                    ' untouched history does not raise HasUnsavedContinuation.
                    If Not (messs = f.ProcedureContinueDatesJson) Then
                        row.procedure_continue_history_json = f.ProcedureContinueDatesJson
                        ' The dialog's current date becomes procedure_continue. When the dialog
                        ' reports no date, procedure_continue is cleared to DB null.
                        If f.ProcedureContinueDate IsNot Nothing Then
                            row.procedure_continue = f.ProcedureContinueDate.Value
                            If Not String.IsNullOrEmpty(_generalTab2.CourtMeetingDate) Then
                                ' Convert.ToDateTime parses the court meeting string with the
                                ' current culture. An unparseable value throws here, and this
                                ' method does not catch it.
                                Dim dtCourtdata As Date = Convert.ToDateTime(_generalTab2.CourtMeetingDate)
                                ' Only the date part of the continuation is compared. With
                                ' continuation 15.06 and court meeting 15.06 10:00, 15.06 00:00 is
                                ' not later, so no notice is shown; with continuation 16.06 the
                                ' notice appears.
                                If row.procedure_continue.Date > dtCourtdata Then
                                    Dim mess As String = $"Процедура была продлена до {row.procedure_continue.ToString("dd.MM.yyyy")}. Рекомендуем изменить дату и время судебного заседания по результатам процедуры."
                                    Alert.Info(Me, mess)
                                End If
                            End If
                        Else
                            row.Setprocedure_continueNull()
                        End If
                        ' ConfirmClose reads this flag to warn that the unsaved continuation edits
                        ' will be lost.
                        HasUnsavedContinuation = True
                    End If
                End Using
            Else
                Using f As New ProcedureContinueHistoryForm2(messs)
                    Dim test As String = f.Text
                    Dim lName As String = row.d_name
                    Dim PsName As String = row.p_shortname
                    test = $"{test} {lName}, {PsName}"
                    f.Text = test
                    f.ShowDialog(Me)
                    If Not (messs = f.ProcedureContinueDatesJson) Then
                        row.procedure_continue_history_json = f.ProcedureContinueDatesJson
                        If f.ProcedureContinueDate IsNot Nothing Then
                            row.procedure_continue = f.ProcedureContinueDate.Value
                            If Not String.IsNullOrEmpty(_generalTab2.CourtMeetingDate) Then
                                Dim dtCourtdata As Date = Convert.ToDateTime(_generalTab2.CourtMeetingDate)
                                If row.procedure_continue.Date > dtCourtdata Then
                                    Dim mess As String = $"Процедура была продлена до {row.procedure_continue.ToString("dd.MM.yyyy")}. Рекомендуем изменить дату и время судебного заседания по результатам процедуры."
                                    Alert.Info(Me, mess)
                                End If
                            End If
                        Else
                            row.Setprocedure_continueNull()
                        End If
                        HasUnsavedContinuation = True
                    End If
                End Using
            End If

            ' Returns the row's continuation date as it stands after any edit, or Nothing when it
            ' is DB null.
            If Not row.Isprocedure_continueNull Then
                Return row.procedure_continue
            Else
                Return Nothing
            End If
        End If
    End Function

    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every FormClosing; when _formMode is 3, or when there is no unsaved
        ' continuation, the close goes ahead without a prompt.
        If _formMode <> 3 AndAlso HasUnsavedContinuation Then
            Dim sb As New StringBuilder
            sb.AppendLine("При закрытии окна внесённые данные о продлении процедуры не сохранятся.")
            sb.AppendLine()
            sb.Append("Вы уверены что хотите закрыть окно свойств процедуры?")
            ' Answering No sets e.Cancel, which keeps the form open.
            e.Cancel = Not Alert.YesNoWarning(Me, sb.ToString)
        End If
    End Sub


    ''' <summary>
    ''' Joins lastname, firstname and middlename with single spaces and skips null parts; for
    ''' example "A", null, "C" gives "A C". A null row gives an empty string.
    ''' </summary>
    Private Function GetFullName(ByVal row As DataRow) As String

        Try

            If row Is Nothing Then
                Return String.Empty
            End If
            Dim cs_FullName As String = String.Empty
            If Not row.IsNull("lastname") Then cs_FullName += CStr(row("lastname"))
            If Not row.IsNull("firstname") Then
                If Not String.IsNullOrEmpty(cs_FullName) Then cs_FullName += " "
                cs_FullName += CStr(row("firstname"))
            End If
            If Not row.IsNull("middlename") Then
                If Not String.IsNullOrEmpty(cs_FullName) Then cs_FullName += " "
                cs_FullName += CStr(row("middlename"))
            End If
            Return cs_FullName
        Catch ex As Exception
            ' A failure such as a missing column is only logged. The method then falls through and
            ' returns Nothing rather than an empty string.
            _log.ErrorFormat("Ошибка при получении полного имени")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same joining rule as GetFullName, but reads the m_-prefixed columns of the procedure row.
    ''' </summary>
    Private Function GetArbitrationManagerName(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As String

        Try

            If row Is Nothing Then
                Return String.Empty
            End If

            Dim cs_FullName As String = String.Empty
            If Not row.IsNull("m_lastname") Then cs_FullName += CStr(row("m_lastname"))
            If Not row.IsNull("m_firstname") Then
                If Not String.IsNullOrEmpty(cs_FullName) Then cs_FullName += " "
                cs_FullName += CStr(row("m_firstname"))
            End If
            If Not row.IsNull("m_middlename") Then
                If Not String.IsNullOrEmpty(cs_FullName) Then cs_FullName += " "
                cs_FullName += CStr(row("m_middlename"))
            End If
            Return cs_FullName
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении полного имени арбитражного управляющего")
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Although named OnFormLoaded, it handles the oldPacketRequest click. It runs a permission
    ''' check, makes sure a declaration date is set, optionally saves, sends statistics, and for a
    ''' physical-person procedure opens the packet request.
    ''' </summary>
    Private Sub OnFormLoaded(ByVal sender As Object, ByVal e As EventArgs) Handles oldPacketRequest.Click
        'Проверка доступов
        Try
            ' The check applies only when g_IsProPlus is set. Lacking the permission stops the
            ' handler; an exception during the check is only logged, and the handler goes on.
            If g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        Try

            ' Nothing after this point in the try runs until every tab is ready, but the code
            ' after the try still does.
            If Not _isAllTabsReady Then Return
            'сохраняем промежуточные изменения
            Dim jsonTab = CType(OBVEVO.WebForms.Browsers.BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();"), String)
            _generalTab2 = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(jsonTab)

            Dim caseNumber As String = _generalTab2.CourtCaseNumber
            Dim foundationDate As String = _generalTab2.BeginFoundation.DocDate
            Dim declDate As String = _generalTab2.DeclarationDate
            ' The dialog is shown only when no declaration date exists; cancelling it leaves the
            ' date empty and the flow goes on.
            If String.IsNullOrEmpty(declDate) Then
                Using form As New DeclarationDateDialog(caseNumber, foundationDate, declDate, True)
                If form.ShowDialog(Me) = DialogResult.OK Then
                    Try
                        _generalTab2.DeclarationDate = form.txtDate.Text
                        ' The date is kept in three places: the tab model, the procedure row, and
                        ' the database through ManagerProcedureBO.Update.
                        SetDbValue(_procedureDataSet.ManagerProcedure(0), "declaration_date", form.txtDate.Text, DBTypeEnum.Date)
                        ManagerProcedureBO.Update(_procedureDataSet, Nothing)
                        ' Pushes the updated model back into the browser so the tab shows the new
                        ' date.
                        OBVEVO.WebForms.Browsers.BrowserExtension.InvokeVoidScript(wbMainInfo, "window.setContentForTab", JsonConvert.SerializeObject(_generalTab2))
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при установке даты приёма заявления о банкротстве: {0}", ex)
                        Alert.Warning(Me, "Ошибка при установке даты приёма заявления о банкротстве: " & ex.Message)
                        ' A failure to store the date ends the whole handler, so no save,
                        ' statistics or packet request happens.
                        Return
                    End Try
                End If
                End Using
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try

        ' Saves only when the form is valid and ShouldRefreshOnLoad is set.
        If IsFormValid() AndAlso ShouldRefreshOnLoad Then SaveProcedure(Me, Nothing)

        Dim controller As MainController = CType(AMABaseController.Instance, MainController)
        ' Statistics are sent for every click that reaches this point; the debtor section is added
        ' only when IsExtendedStatistics is set.
        controller.DoSendStatisticToDatamart(DMStatisticSections.PacketRequest, Nothing)
        If IsExtendedStatistics Then
            controller.DoSendStatisticToDatamart(DMStatisticSections.PacketRequestDebtorOD, Nothing)
        End If

        'если это физическое лицо - то мы должны сразу создать заявление
        If ProcedureForPhysical(_procedureTypeId) Then
            ' For physical-person procedures the packet request form opens at once, as a party of
            ' kind Debtor.
            Using packetReqForm As PacketRequestForm = New PacketRequestForm(_manProcId, _managerId, _deptorId, _procedureTypeId, PartyKind.Debtor, Nothing)
            If packetReqForm.ShowDialog(Me) = DialogResult.OK Then
                CurrentAction = ProcedureNotice.PacketRequest
                ' CurrentAction is set before Close so it is already in place when the close runs.
                ' Closing also raises FormClosing, so ConfirmClose may still cancel it.
                Me.Close()
            End If
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Handles Closed despite its name, and releases the measure event subscriptions once the form
    ''' is gone.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        UnsubscribeMeasureEvents()
    End Sub

End Class
End Namespace
