Imports System.IO
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.Subsidiary
Imports GARTARO.Subsidiary.Forms.Models
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims

    Partial Public Class ManagerProcedureForm
        Inherits System.Windows.Forms.Form
        Implements IManagerProcedurePropsExternal
        Implements IManagerProcedureForm

#Region "Variables/Properties"

        ''' <summary>
        ''' Полный путь до папки с приложенными файлами к процедуре
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property GetAttacedFilesPath As String
            Get
                ' The path is built once and cached. A null or empty cached value triggers a
                ' rebuild.
                If String.IsNullOrEmpty(_attachedFilesPath) Then
                    _attachedFilesPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), "Приложенные файлы")
                End If

                Return _attachedFilesPath
            End Get
        End Property

        ''' <summary>
        ''' Заполнены ли все вкладки пока что.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property _isAllTabsReady As Boolean
            Get
                ' All four parts must have finished loading. Any single False keeps the result
                ' False.
                Return _generalTabReady And _additionalTabReady And _isSubsidiaryLoaded And _additionalTabReady2
            End Get
        End Property

        Public ReadOnly Property ManProcId As Guid Implements IManagerProcedurePropsExternal.ManProcId
            Get
                Return _manProcId
            End Get
        End Property
        Public ReadOnly Property ProcedureId As Guid Implements IManagerProcedurePropsExternal.ProcedureId
            Get
                Return _procedureId
            End Get
        End Property
        Public ReadOnly Property ManagerProcedurePropsRow As ManagerProcedureDS.ManagerProcedureRow Implements IManagerProcedurePropsExternal.ManagerProcedurePropsRow
            Get
                ' The table must hold at least one row, because indexing an empty table throws.
                Return _managerProcedureData.ManagerProcedure(0)
            End Get
        End Property
#End Region

        Public ReadOnly Property GetCurrentRatio As Double
            Get
                Return _currentRatio
            End Get
        End Property

        Public Sub New(manProcId As Guid, Optional state As FormSettingFlagsState = Nothing)
            Me.New()
            Dim procedureData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            _managerId = procedureData.ManagerProcedure(0).manager_id
            _procedureId = procedureData.ManagerProcedure(0).procedure_id
            _deptorId = procedureData.ManagerProcedure(0).deptor_id
            _manProcId = procedureData.ManagerProcedure(0).manproc_id
            ' State 1 means the procedure or debtor is not chosen yet. State 2 means both ids are
            ' set and the procedure is loaded in Load.
            If _procedureId = Guid.Empty OrElse _deptorId = Guid.Empty Then
                _procedureState = 1
            Else
                _procedureState = 2
            End If
            If Common.g_IsEnterprise Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
            End If
            ' ViewState is replaced only when a state is passed, so Nothing leaves it as it was.
            If state IsNot Nothing Then
                ViewState = state
            End If
        End Sub

        Public Sub New(managerId As Guid, procedureId As Guid, deptorId As Guid)
            Me.New()
            _managerId = managerId
            _procedureId = procedureId
            _deptorId = deptorId
            _manProcId = ManagerProcedureBO.GetManProcID(_managerId, _procedureId, _deptorId, Nothing)
            If _procedureId = Guid.Empty OrElse _deptorId = Guid.Empty Then
                _procedureState = 1
            Else
                _procedureState = 2
            End If
            If Common.g_IsEnterprise Then
                ' An existing link uses its own project group. A link not yet stored falls back to
                ' the default group.
                If _manProcId <> Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetDefaultProjectGroup()
                End If
            End If
        End Sub

        Public Sub New(manProcId As Guid, tabName As String, Optional state As FormSettingFlagsState = Nothing)
            Me.New(manProcId, state)
            ' When a tab name is given, every page is disabled and only the named one is
            ' re-enabled and selected. An unrecognised name leaves all pages disabled and the
            ' selection unchanged.
            If Not String.IsNullOrEmpty(tabName) Then
                For Each page As TabPage In tabProps.TabPages
                    page.Enabled = False
                Next
                Select Case tabName
                    Case "MainTab"
                        tabPropsGeneral.Enabled = True
                        tabProps.SelectedTab = tabPropsGeneral
                    Case "ManagerTeamTab"
                        tabTeam.Enabled = True
                        tabProps.SelectedTab = tabTeam
                    Case "AppealsTab"
                        tabAbuse.Enabled = True
                        tabProps.SelectedTab = tabAbuse
                    ' "AdditionalTab" and "OtherTab" both open tabOther.
                    Case "AdditionalTab"
                        tabOther.Enabled = True
                        tabProps.SelectedTab = tabOther
                    Case "MeasureTab"
                        tabMeasure.Enabled = True
                        tabProps.SelectedTab = tabMeasure
                    Case "OtherTab"
                        tabOther.Enabled = True
                        tabProps.SelectedTab = tabOther
                    Case "MemoTab"
                        tabMemo.Enabled = True
                        tabProps.SelectedTab = tabMemo
                    Case "PublishInfo"
                        tabPublishInfo.Enabled = True
                        tabProps.SelectedTab = tabPublishInfo
                End Select
            End If
        End Sub

        Public Sub New(manProcId As Guid, tabName As String, fieldName As String)
            Me.New(manProcId, tabName)
            ' A missing control or a control that is not a TextBox throws here. That is logged and
            ' the form still opens.
            Try
                DirectCast(Me.Controls.Find(fieldName, True).FirstOrDefault(), TextBox).Focus()
            Catch ex As Exception
                _log.ErrorFormat("Не удалось выбрать поле: {0}", fieldName)
            End Try
        End Sub

        Private Sub BindMeasureListEvents(sender As Object, e As EventArgs) Handles MyBase.Load
            AddHandler _measureList.NewMeasureEvent, AddressOf AddMeasure
            AddHandler _measureList.EditMeasureEvent, AddressOf EditMeasure
            AddHandler _measureList.DeleteMeasureEvent, AddressOf DeleteMeasure
            AddHandler _measureList.CloneMeasureEvent, AddressOf EditMeasure
            AddHandler _measureList.OpenMailOutPropsEvent, AddressOf OpenMeasureDialog
            AddHandler _measureList.OpenNewMailInFormEvent, AddressOf AddDefaultMeasure
            AddHandler _measureList.OpenMailInPropsEvent, AddressOf EditMeasureById
            lnkSendEmail.Text = OBVEVO.Common.Settings.Instance.InfoEmail
            Dim tabHeight, tabWidth As Single
            Dim bridge As SubsidiaryBridge
            Dim row As ManagerProcedureDS.ManagerProcedureRow
            ' In state 1 there is no stored row, so all type flags keep their default False.
            If _procedureState <> 1 Then
                row = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                ' Each flag is true when the procedure type, or the parent type of the row,
                ' matches. The parent is checked only when p_parent_id is not null.
                _allowsAppeals = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew))
                HasExtendedStatistics = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))
                UseBrowserHistoryEditor = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                _allowsAbuse = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew))
                _allowsMemo = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew))
                CanMove = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring))
                IsReadOnlyMode = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
            End If
            UpdateOtherInformationLabel()
            Select Case _procedureState
                Case 2
                    ShowExistingProcedure()
            End Select
            If Not Common.g_IsEnterprise Then
                lblProjectGroupTitleLabel.Visible = False
                lblProjectGroupTitle.Visible = False
                btnChangerProcedureProjectGroup.Visible = False
                lblAdvert1.Visible = True
                lblAdvert2.Visible = True
                lblAdvert3.Visible = True
                lnkAboutEnterprise.Visible = True
                lnkSendEmail.Visible = True
            Else
                lblProjectGroupTitleLabel.Visible = True
                lblProjectGroupTitle.Visible = True
                btnChangerProcedureProjectGroup.Visible = True
                lblAdvert1.Visible = False
                lblAdvert2.Visible = False
                lblAdvert3.Visible = False
                lnkAboutEnterprise.Visible = False
                lnkSendEmail.Visible = False
            End If
            Using g As Graphics = Me.CreateGraphics()
                Dim dpi As Integer = CInt(g.DpiX)
                ' The ratio is updated only above 96 DPI. For example, 144 DPI gives 1.5, so a
                ' 100x30 tab item becomes 150x45 and AutoScaleDimensions becomes 144x144.
                If dpi > 96 Then
                    _currentRatio = dpi / 96
                End If
            End Using
            ' AutoScaleDimensions and ItemSize are set from the ratio before FitFormToOwnerScreen
            ' runs, so the fit works on the scaled size.
            Me.AutoScaleDimensions = New SizeF(CSng(_currentRatio * 96), CSng(_currentRatio * 96))
            Me.AutoScaleMode = AutoScaleMode.Dpi
            tabHeight = CSng(tabProps.ItemSize.Height * _currentRatio)
            tabWidth = CSng(tabProps.ItemSize.Width * _currentRatio)
            tabProps.ItemSize = New Size(CInt(tabWidth), CInt(tabHeight))
            _measureList.Init(MeasureBindings)
            bridge = New SubsidiaryBridge()
            SubsidiaryTabPage.Init(DB.g_Connection, _manProcId, DirectCast(bridge, ISubsidiaryBridge))
            ' Handlers are attached after Init so that they do not fire during the first load.
            AddHandler SubsidiaryTabPage.ContentUpdated, AddressOf LoadSubsidiary
            AddHandler SubsidiaryTabPage.SubsidiaryFormOpenning, AddressOf ShowDeclarationDate
            If Common.g_IsEnterprise And Not IsNothing(_projectGroup) Then
                lblProjectGroupTitle.Text = _projectGroup.Title
            Else
                lblProjectGroupTitle.Text = "Неизвестно"
            End If
            InitializeBrowsers()
            ' HasFee is set to True when the fee is null or zero. A non-zero fee leaves the field
            ' unchanged.
            If _managerProcedureData.ManagerProcedure(0).IsmanagerfeeNull() Then
                HasFee = True
            ElseIf _managerProcedureData.ManagerProcedure(0).managerfee = 0 Then
                HasFee = True
            End If
            ' A null continuation date is represented as DateTime.MinValue.
            If _managerProcedureData.ManagerProcedure(0).Isprocedure_continueNull() Then
                ContinueDate = DateTime.MinValue
            Else
                ContinueDate = _managerProcedureData.ManagerProcedure(0).procedure_continue
            End If
            ' A null is_iomanager leaves SkipIoStatistics unchanged.
            If Not _managerProcedureData.ManagerProcedure(0).Isis_iomanagerNull() Then
                SkipIoStatistics = _managerProcedureData.ManagerProcedure(0).is_iomanager
            End If
            ' The OK button starts enabled only if the initial data passes validation.
            btnOk.Enabled = IsFormValidated()
            FitFormToOwnerScreen()
        End Sub

        Private Sub FitFormToOwnerScreen()
            ' Without an owner the form is left at its designer size. The form is only ever shrunk
            ' to the owner's screen, never enlarged.
            If Owner IsNot Nothing Then
                Dim workingArea As Rectangle = Screen.FromControl(Owner).WorkingArea
                Dim formHeight As Integer = Size.Height
                Dim formWidth As Integer = Size.Width
                If formHeight > workingArea.Height Then
                    formHeight = workingArea.Height
                End If
                If formWidth > workingArea.Width Then
                    formWidth = workingArea.Width
                End If
                ' The form is resized only when the height was clamped. If only the width exceeds
                ' the working area, the form keeps its original size.
                If formHeight <> Size.Height Then
                    Size = New Size(formWidth, formHeight)
                    ' Tab headers are sized from the form height divided by the tab count plus
                    ' one, so the tabs appear to run down the side. For example, a 700 px height,
                    ' a 60 px panel, zero margins and padding, and seven tabs give 640 / 8 = 80
                    ' px. The result only ever narrows ItemSize, never widens it.
                    Dim tabItemWidth As Integer = CInt((formHeight - Panel1.Height - Margin.Top - Margin.Bottom - Me.Padding.Top - Me.Padding.Bottom) / (tabProps.Controls.Count + 1))
                    If tabItemWidth < tabProps.ItemSize.Width Then
                        tabProps.ItemSize = New Size(tabItemWidth, tabProps.ItemSize.Height)
                    End If
                End If
            End If
        End Sub

        Private Sub MoveProcedure2(moveInfo As ManProcMoveProcedure)
            Dim oldRow As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)
            ' This replaces the form's dataset with a fresh one holding a single new row. Only the
            ' fields copied below survive the move, and everything else comes from
            ' NewManagerProcedureRow.
            _managerProcedureData = New ManagerProcedureDS()
            Dim newRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.NewManagerProcedureRow(_managerProcedureData)
            _managerProcedureData.ManagerProcedure.AddManagerProcedureRow(newRow)
            newRow.project_group_id = oldRow.project_group_id
            If Not oldRow.Isaccounts_report_au_period_startNull() Then
                newRow.accounts_report_au_period_start = oldRow.accounts_report_au_period_start
            End If
            If Not oldRow.Isaccounts_report_au_period_endNull() Then
                newRow.accounts_report_au_period_end = oldRow.accounts_report_au_period_end
            End If
            If Not oldRow.Isdeal_jsonNull() Then
                newRow.deal_json = oldRow.deal_json
            End If
            ' The restructuring plan is never copied into the new row. When the old row has a
            ' value, the new row gets an empty string instead.
            If Not oldRow.Isrestructuring_plan_jsonNull() OrElse Not String.IsNullOrEmpty(oldRow.restructuring_plan_json) Then
                newRow.restructuring_plan_json = String.Empty
            End If
            ' The continuation date and its history carry over only when OriginalDeptorId equals
            ' the DebtRestructuring type and the target is PropertyRealization. In every other
            ' move they stay at the new row's defaults.
            If OriginalDeptorId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso _newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                If Not oldRow.Isprocedure_continueNull() Then
                    newRow.procedure_continue = oldRow.procedure_continue
                End If
                If Not String.IsNullOrEmpty(oldRow.procedure_continue_history_json) Then
                    newRow.procedure_continue_history_json = oldRow.procedure_continue_history_json
                End If
            End If
            newRow.info_about_deposit = oldRow.info_about_deposit
            newRow.efrsb_message_settings_json = oldRow.efrsb_message_settings_json
            ' Tabs are refilled only after the new row is in place, because FillTabsForMove reads
            ' _managerProcedureData.
            FillTabsForMove(moveInfo)
            tabProps.SelectedIndex = 0
            OriginalManagerId = _managerId
        End Sub

        Private Sub FillTabsForMove(moveInfo As ManProcMoveProcedure)
            ' Measures are dropped only in state 3 when the procedure type does not allow moving.
            If _procedureState = 3 AndAlso Not CanMove Then
                _measures = New List(Of MeasureInfo)()
            End If
            Dim procedureData As ProcedureDS = ProcedureBO.GetById(_managerProcedureRow.procedure_id, Nothing)
            Dim managerData As ManagerDS = ManagerBO.GetById(_managerId)
            DeptorBO.GetById(_deptorId)
            Dim manager As ManagerDS.ManagerRow = managerData.Manager(0)
            Text = "Перевод процедуры"
            ' Each tab is read, changed and written back inside its own Try. A failure on one tab
            ' does not stop the others from being filled.
            Try
                Dim generalContent As String = CStr(BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();"))
                _generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(generalContent)
                _generalTab.BeginFoundation = moveInfo.BeginFoundation
                _generalTab.ManagerAssingFoundation = moveInfo.ManagerAssingFoundation
                _generalTab.FinishDate = moveInfo.FinishDate
                _generalTab.CourtMeetingDate = moveInfo.CourtMeetingDate
                _generalTab.CourtMeetingTime = moveInfo.CourtMeetingTime
                _generalTab.ProcedureType = moveInfo.NewProcedureType
                _generalTab.ContinueDate = String.Empty
                If OriginalDeptorId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso _newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso Not _managerProcedureData.ManagerProcedure(0).Isprocedure_continueNull() Then
                    _generalTab.ContinueDate = CStr(_managerProcedureRow.procedure_continue)
                End If
                _generalTab.DeceasedFoundation = moveInfo.DeceasedFoundation
                BrowserExtension.InvokeVoidScript(wbMainInfo, "window.setContentForTab", JsonConvert.SerializeObject(_generalTab))
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
            End Try
            Try
                Dim publishInfo As ManProcPublishInfoTab = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(CStr(BrowserExtension.InvokeScript(wbPublishInfo, "return window.getContentFromTab();")))
                ' Fedresurs message data is kept only when the target type is PropertyRealization.
                If _newProcedureTypeId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                    publishInfo.FedresursMessageNumber = String.Empty
                    publishInfo.FedresursPublishDate = String.Empty
                End If
                ' Newspaper data is kept only for a move from DebtRestructuring to
                ' PropertyRealization. Every other combination clears all three fields.
                If Not (OriginalDeptorId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) OrElse Not (_newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
                    publishInfo.NewsPaperNumber = String.Empty
                    publishInfo.NewsPaperMessageNumber = String.Empty
                    publishInfo.NewsPaperPublishDate = String.Empty
                End If
                BrowserExtension.InvokeVoidScript(wbPublishInfo, "window.setContentForTab", JsonConvert.SerializeObject(publishInfo))
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при заполнении данных на вкладке 'Сведения о публикации': {0}", ex)
            End Try
            ' The additional tab relies on _generalTab set in the first block. If that block
            ' failed, the exception here is caught, not logged, and the tab keeps its browser
            ' content.
            Try
                Dim additionalContent As String = CStr(BrowserExtension.InvokeScript(wbAdditionalInfo, "return window.getContentFromTab();"))
                _additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(additionalContent)
                ' The fee date is the first non-empty value among: appointment resolute date,
                ' appointment document date, start resolute date, start document date. If all four
                ' are empty, it is an empty string.
                Dim feeDate As String = String.Empty
                If Not String.IsNullOrEmpty(_generalTab.ManagerAssingFoundation.ResoluteDate) Then
                    feeDate = _generalTab.ManagerAssingFoundation.ResoluteDate
                ElseIf Not String.IsNullOrEmpty(_generalTab.ManagerAssingFoundation.DocDate) Then
                    feeDate = _generalTab.ManagerAssingFoundation.DocDate
                ElseIf Not String.IsNullOrEmpty(_generalTab.BeginFoundation.ResoluteDate) Then
                    feeDate = _generalTab.BeginFoundation.ResoluteDate
                ElseIf Not String.IsNullOrEmpty(_generalTab.BeginFoundation.DocDate) Then
                    feeDate = _generalTab.BeginFoundation.DocDate
                End If
                _additionalTab.ManagerFeeDate = feeDate
                ' Default fees are chosen by the lower-cased type title. Any other title keeps the
                ' fee already on the tab. Values are strings because the tab model carries text.
                If moveInfo.NewProcedureType.Title.ToLower() = "внешнее управление" Then
                    _additionalTab.ManagerFee = "45000"
                ElseIf moveInfo.NewProcedureType.Title.ToLower() = "конкурсное производство" Then
                    _additionalTab.ManagerFee = "30000"
                ElseIf moveInfo.NewProcedureType.Title.ToLower() = "отсутствующий должник" Then
                    _additionalTab.ManagerFee = "10000"
                End If
                _additionalTab.NewsPaperPublishDate = String.Empty
                _additionalTab.CreditorRegistryCloseDate = String.Empty
                BrowserExtension.InvokeVoidScript(wbAdditionalInfo, "window.setContentForTab", JsonConvert.SerializeObject(_additionalTab))
            Catch ex As Exception
            End Try
            btnMove.Visible = False
            btnClose.Visible = False
            btnPackageRequests.Visible = False
            oldPacketRequest.Visible = False
            _canMove = False
            _isAdditionalChanged = False
            ' The source procedure id is appended, so _movedProcedureIds must already be a list at
            ' this point.
            _movedProcedureIds.Add(procedureData.Procedure(0).procedure_id)
            tabProps.TabPages.Remove(tabTeam)
            tabProps.TabPages.Remove(tabPropsRep)
            ' The subsidiary tab stays only if at least one of the four type flags is set. This is
            ' the same rule ShowExistingProcedure applies.
            If Not _allowsAppeals AndAlso Not HasExtendedStatistics AndAlso Not _allowsMemo AndAlso Not _allowsAbuse Then
                tabProps.TabPages.Remove(tabSubsidiary)
            End If
            tabProps.SelectedTab = tabPropsGeneral
        End Sub

        Private Sub ShowNewProcedureMode()
            ' The results of these two calls are not kept.
            ProcedureBO.GetAllExceptOld()
            ManagerBO.GetById(_managerId)
            Text = String.Format("Новая процедура по {0}", "предприятию")
            listRepr.LoadByProcId(_manProcId)
            btnMove.Visible = False
            btnClose.Visible = False
            btnPackageRequests.Visible = False
            oldPacketRequest.Visible = False
            tabProps.TabPages.Remove(tabTeam)
            tabProps.TabPages.Remove(tabPropsRep)
            tabProps.TabPages.Remove(tabSubsidiary)
            tabProps.SelectedTab = tabPropsGeneral
        End Sub

        Private Sub ShowExistingProcedure()
            btnMove.Visible = True
            btnClose.Visible = True
            btnPackageRequests.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId)
            ' The old package button requires both a packet-request procedure and one for a
            ' physical person.
            oldPacketRequest.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId) AndAlso DBCommon.ProcedureForPhysical(ProcedureId)
            _managerProcedureData = ManagerProcedureBO.GetById(_managerId, _procedureId, _deptorId)
            ' An empty result leaves _managerProcedureRow unset, the form title unchanged and the
            ' subsidiary tab in place.
            If _managerProcedureData.ManagerProcedure.Count <> 0 Then
                _managerProcedureRow = _managerProcedureData.ManagerProcedure(0)
                Text = "Свойства процедуры — " & DBCommon.StringDBValue(_managerProcedureRow, "d_name", DBCommon.DBTypeEnum.String) & ", " & DBCommon.StringDBValue(_managerProcedureRow, "p_shortname", DBCommon.DBTypeEnum.String)
                ' The button label reflects the archive state: a closed procedure offers
                ' restoring, an open one offers archiving.
                btnClose.Text = CStr(IIf(_managerProcedureRow.closed, "Вернуть из архива", "Архивировать процедуру"))
                txtDescription.Text = DBCommon.StringDBValue(_managerProcedureRow, "description", DBCommon.DBTypeEnum.String)
                txtNote.Text = DBCommon.StringDBValue(_managerProcedureRow, "notes", DBCommon.DBTypeEnum.String)
                listRepr.LoadByProcId(_manProcId)
                LoadAppealsJson(_managerProcedureRow.appeals)
                LoadMeasures(_managerProcedureRow.measure)
                If Not _allowsAppeals AndAlso Not HasExtendedStatistics AndAlso Not _allowsAbuse AndAlso Not _allowsMemo Then
                    tabProps.TabPages.Remove(tabSubsidiary)
                End If
            End If
        End Sub

        ''' <summary>
        ''' A new ValidationContext is built on every call, so the result reflects the current
        ''' control values only.
        ''' </summary>
        Private Function IsFormValidated() As Boolean
            Return New ValidationContext(tipValidation).Validated
        End Function

        Private Sub ValidateFeeChangeDate(context As ValidationContext, dateBox As TextBox, changeDate As DateTime, startDate As DateTime, endDate As DateTime, feeKind As String)
            ' An empty date box skips the check. Otherwise the change date must not be later than
            ' the end or continuation date.
            If dateBox.Text <> String.Empty Then
                context.ValidateIf(dateBox, DateTime.Compare(changeDate, endDate) > 0, "Дата изменения размера вознаграждения АУ на " & feeKind & " значение " & vbCrLf & "не может быть больше даты окончания/продления процедуры")
            End If
        End Sub

        Private Sub UpdateOkOnFocus(sender As Object, e As EventArgs)
            ' Focus on any focusable editor of these types sets ShouldOpenMeasures. The OK state
            ' is recomputed on every call regardless of the sender.
            If (TypeOf sender Is TextBox AndAlso DirectCast(sender, TextBox).CanFocus) OrElse (TypeOf sender Is RadioButton AndAlso DirectCast(sender, RadioButton).CanFocus) OrElse (TypeOf sender Is LinkLabel AndAlso DirectCast(sender, LinkLabel).CanFocus) OrElse (TypeOf sender Is UCObjectPicker AndAlso DirectCast(sender, UCObjectPicker).CanFocus) OrElse (TypeOf sender Is DateTimePicker AndAlso DirectCast(sender, DateTimePicker).CanFocus) Then
                ShouldOpenMeasures = True
            End If
            btnOk.Enabled = IsFormValidated()
        End Sub

        Private Shared Sub SendUserProcedureStatistic(procedureTypeId As Guid)
            ' The statistic is sent only for user procedure types, with no payload.
            If DBCommon.IsUserProcedureType(procedureTypeId) Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.UserProcedureCreated, Nothing)
            End If
        End Sub
    End Class
End Namespace
