' Builds and prepares the manager procedure properties form for three situations: editing an
' existing procedure, starting a new one, and moving a procedure to a new type. The constructors
' record the manager, procedure type and debtor ids and pick _formMode, 1 when the type or debtor
' id is empty and 2 otherwise. OnFormLoad then derives the per-type flags, fills the tabs, scales
' for DPI and fits the form to the owner's screen. MoveProcedure2 and FillTabsForMove rebuild the
' dataset and rewrite the browser-hosted tabs through their getContentFromTab and setContentForTab
' scripts, so those pages must already be loaded.
#Region "Imports"

Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.Subsidiary
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

#End Region

Namespace ManagerProcedureForms

Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Declarations"

    ''' <summary>
    ''' Target type of a move, compared against DebtRestructuring in MoveProcedure2 and
    ''' FillTabsForMove to decide which dates, publication fields and deposit info carry over from
    ''' the previous procedure.
    ''' </summary>
    Private _newProcedureTypeId As Guid

#End Region

    Public Sub New(managerId As Guid, procedureTypeId As Guid, deptorId As Guid)
        Me.New()

        _managerId = managerId
        _procedureTypeId = procedureTypeId
        _deptorId = deptorId
        ' Resolves the manager-procedure id from the three ids; later loads such as the subsidiary
        ' tab and representatives list key on this value.
        _manProcId = ManagerProcedureBO.GetManProcID(_managerId, _procedureTypeId, _deptorId, Nothing)

        ' A missing procedure type or debtor means there is no existing procedure to show, so mode
        ' 1 skips the type flags in OnFormLoad and mode 2 loads full properties.
        If _procedureTypeId = Guid.Empty OrElse _deptorId = Guid.Empty Then
            _formMode = 1
        Else
            _formMode = 2
        End If

        ' Project groups only exist in the ProPlus edition: a known procedure uses its own group,
        ' otherwise the default group is offered; outside ProPlus _projectGroup stays unset and
        ' the label shows the fallback text.
        If Common.g_IsProPlus Then
            If _manProcId <> Guid.Empty Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId, Nothing)
            Else
                _projectGroup = ProjectGroupController.Instance.GetDefaultProjectGroup()

            End If
        End If
    End Sub

    Public Sub New(manProcId As Guid, tabName As String, Optional settings As SettingFlagsState = Nothing)
        Me.New(manProcId, settings)

        ' Restricts the form to one tab: every page is disabled first, then only the named one is
        ' re-enabled and selected. An unknown name leaves all tabs disabled, while an empty name
        ' leaves them all usable. "AdditionalTab" and "OtherTab" both open tabOther.
        If Not String.IsNullOrEmpty(tabName) Then
            For Each page As TabPage In Me.tabProps.TabPages
                page.Enabled = False
            Next

            Select Case tabName
                Case "MainTab"
                    Me.tabPropsGeneral.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabPropsGeneral
                Case "ManagerTeamTab"
                    Me.tabTeam.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabTeam
                Case "AppealsTab"
                    Me.tabAbuse.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabAbuse
                Case "AdditionalTab"
                    Me.tabOther.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabOther
                Case "MeasureTab"
                    Me.tabMeasure.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabMeasure
                Case "OtherTab"
                    Me.tabOther.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabOther
                Case "MemoTab"
                    Me.tabMemo.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabMemo
                Case "PublishInfo"
                    Me.tabPublishInfo.Enabled = True
                    Me.tabProps.SelectedTab = Me.tabPublishInfo
            End Select
        End If
    End Sub

    Public Sub New(manProcId As Guid, tabName As String, fieldName As String)
        Me.New(manProcId, tabName, CType(Nothing, SettingFlagsState))

        ' Focuses a named field after the tab is chosen. If no control has that name or it is not
        ' a TextBox, the cast or Focus call throws, the error is logged and the form still opens.
        Try
            Dim firstOrDefault = Me.Controls.Find(fieldName, True).FirstOrDefault
            CType(firstOrDefault, TextBox).Focus()
        Catch ex As Exception
            _log.ErrorFormat("Не удалось выбрать поле: {0}", fieldName)
        End Try
    End Sub

#Region "Private Methods"
    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' CloneMeasureEvent is routed to EditMeasure, the same handler as editing, so a clone
        ' opens through the edit path.
        AddHandler _measureList.NewMeasureEvent, AddressOf AddMeasure
        AddHandler _measureList.EditMeasureEvent, AddressOf EditMeasure
        AddHandler _measureList.DeleteMeasureEvent, AddressOf DeleteMeasure
        AddHandler _measureList.CloneMeasureEvent, AddressOf EditMeasure
        AddHandler _measureList.OpenMailOutPropsEvent, AddressOf OpenMeasureDialog
        AddHandler _measureList.OpenNewMailInFormEvent, AddressOf AddDefaultMeasure
        AddHandler _measureList.OpenMailInPropsEvent, AddressOf EditMeasureById

        ' The type flags are only meaningful for an existing procedure row. Each flag is true when
        ' the current type matches or when the row's parent type matches, so a derived procedure
        ' inherits its parent's tab behaviour.
        If _formMode <> 1 Then
            Dim procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

            _isGeneralLoaded = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor) _
                          OrElse _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) _
                          OrElse (Not procedureRow.Isp_parent_idNull AndAlso procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)))

            IsExtendedStatistics = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings) _
                          OrElse _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) _
                          OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                                  procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)))

            IsBankruptcyMode = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) _
                          OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                                  procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)))

            _isTeamLoaded = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) _
                          OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                                  procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)))

            _isMeasureLoaded = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) _
                          OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                                  procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)))

            IsRecoveryMode = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) _
              OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                      procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)))

            IsSanationMode = (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) _
              OrElse (Not procedureRow.Isp_parent_idNull AndAlso
                      procedureRow.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)))
        End If

        ' Mode 2 fills _procedureDataSet and _procedureRow through ShowProcedureProperties. The
        ' fee, continue-date and editability reads further down need a first ManagerProcedure row
        ' to exist by then.
        BuildOtherInformationLabel()
        Select Case _formMode
            Case 2
                ShowProcedureProperties()
        End Select
        ' Shows the project group controls only in ProPlus; other editions see the advert panel in
        ' the work group tab instead.
        If Not Common.g_IsProPlus Then
            lblProjectGroupTitleLabel.Visible = False
            lblProjectGroupTitle.Visible = False
            btnChangerProcedureProjectGroup.Visible = False
            ucTabWorkGroupAdvert.Visible = True
        Else
            lblProjectGroupTitleLabel.Visible = True
            lblProjectGroupTitle.Visible = True
            btnChangerProcedureProjectGroup.Visible = True
            ucTabWorkGroupAdvert.Visible = False
        End If

        ' Scale is screen DPI over 96. For example, 144 DPI gives 1.5, so AutoScaleDimensions
        ' becomes 144×144 and a 20-pixel tab item height becomes 30. At 96 DPI or lower, _dpiScale
        ' keeps its prior value.
        Using g As Graphics = CreateGraphics()
            Dim dx96dpi = CInt(g.DpiX)
            If dx96dpi > 96 Then
                _dpiScale = dx96dpi / 96
            End If
        End Using
        AutoScaleDimensions = New SizeF(CSng(_dpiScale * 96), CSng(_dpiScale * 96))
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        Dim coef = CSng(tabProps.ItemSize.Height * _dpiScale)
        Dim widthCoef = CSng(tabProps.ItemSize.Width * _dpiScale)

        Dim newsize = New Size(CInt(widthCoef), CInt(coef))
        tabProps.ItemSize = newsize


        'Fill Event
        _measureList.Init(MeasureBindings)

        'Fill Subsidiairy tab
        Dim subsidiaryFileStore = New SubsidiaryBridge()

        ' The subsidiary tab gets the shared connection and this procedure's id. Its content
        ' updates reload subsidiaries, and opening its form triggers the declaration date
        ' formatting.
        _subsidiaryTab2.Init(DB.g_Connection, _manProcId, subsidiaryFileStore)
        AddHandler _subsidiaryTab2.ContentUpdated, New System.Action(AddressOf LoadSubsidiary)
        AddHandler _subsidiaryTab2.SubsidiaryFormOpenning, New System.Action(AddressOf FormatDeclarationDate)

        If Common.g_IsProPlus And Not IsNothing(_projectGroup) Then
            lblProjectGroupTitle.Text = _projectGroup.Title
        Else
            lblProjectGroupTitle.Text = "Неизвестно"
        End If

        InitializeBrowsers()

        ' A null fee and a zero fee are treated alike and mark the fee as cleared.
        If (_procedureDataSet.ManagerProcedure(0).IsmanagerfeeNull()) Then
            _feeCleared = True
        Else
            If (_procedureDataSet.ManagerProcedure(0).managerfee = 0) Then
                _feeCleared = True
            End If
        End If

        ' A null continue date becomes Nothing so later code can tell "not extended" from a real
        ' date.
        If (_procedureDataSet.ManagerProcedure(0).Isprocedure_continueNull()) Then
            _continueDate = Nothing
        Else
            _continueDate = _procedureDataSet.ManagerProcedure(0).procedure_continue
        End If

        ' Editability stays at its prior value unless the row carries a non-null is_iomanager
        ' flag.
        If Not _procedureDataSet.ManagerProcedure(0).Isis_iomanagerNull() Then
            _isEditable = _procedureDataSet.ManagerProcedure(0).is_iomanager
        End If

        ' The OK button state is computed once here and recomputed on each control enter;
        ' FitFormToOwnerScreen runs last so it measures the final size after DPI scaling.
        btnOk.Enabled = IsFormValid()
        FitFormToOwnerScreen()
    End Sub

    ''' <summary>
    ''' Shrinks the form to the working area of the owner's screen and, if the height had to shrink,
    ''' narrows the tab items to fit.
    ''' </summary>
    Private Sub FitFormToOwnerScreen()

        'пробуем задать автоподбор размера формы при ее открытии из диалога
        If Owner Is Nothing Then
            Return
        End If
        Dim screenForm = Screen.FromControl(Owner).WorkingArea
        Dim height = Size.Height
        Dim width = Size.Width

        If height > screenForm.Height Then
            height = screenForm.Height
        End If
        If width > screenForm.Width Then
            width = screenForm.Width
        End If
        ' Returns when the height did not need reducing, so only a height overflow triggers the
        ' resize and tab item adjustment.
        If height = Size.Height Then
            Return
        End If

        Size = New Size(width, height)

        Dim tabsCount = tabProps.Controls.Count

        ' Splits the available height evenly over the tab count plus one. For example, 700 pixels
        ' of usable height with 8 tabs gives 700 / 9 ≈ 78, and tab items wider than 78 are set to
        ' 78.
        Dim maxTabsHeight = height - Panel1.Height - Margin.Top - Margin.Bottom - Padding.Top - Padding.Bottom
        Dim maxTabHeight = CInt(maxTabsHeight / (tabProps.Controls.Count + 1))
        If maxTabHeight < tabProps.ItemSize.Width Then
            tabProps.ItemSize = New Size(maxTabHeight, tabProps.ItemSize.Height)
        End If
    End Sub

    ''' <summary>
    ''' Starts a move by replacing the dataset with a fresh one holding a single new row. Values
    ''' from the old row are copied selectively, so anything not copied here starts empty in the new
    ''' procedure.
    ''' </summary>
    Private Sub MoveProcedure2(_packetRequestParam As ManProcMoveProcedure)
        Dim ManagerProcedureRow As ManagerProcedureDS.ManagerProcedureRow
        ' Keeps the old row before _procedureDataSet is overwritten; every value copied below is
        ' read from it.
        ManagerProcedureRow = _procedureDataSet.ManagerProcedure(0)
        _procedureDataSet = New ManagerProcedureDS
        Dim rowManagerProcedure As ManagerProcedureDS.ManagerProcedureRow
        rowManagerProcedure = ManagerProcedureBO.NewManagerProcedureRow(_procedureDataSet)
        _procedureDataSet.ManagerProcedure.AddManagerProcedureRow(rowManagerProcedure)
        rowManagerProcedure.project_group_id = ManagerProcedureRow.project_group_id
        If Not ManagerProcedureRow.Isaccounts_report_au_period_startNull Then
            rowManagerProcedure.accounts_report_au_period_start = ManagerProcedureRow.accounts_report_au_period_start
        End If
        If Not ManagerProcedureRow.Isaccounts_report_au_period_endNull Then
            rowManagerProcedure.accounts_report_au_period_end = ManagerProcedureRow.accounts_report_au_period_end
        End If
        If Not ManagerProcedureRow.Isdeal_jsonNull Then
            rowManagerProcedure.deal_json = ManagerProcedureRow.deal_json
        End If
        If Not ManagerProcedureRow.Isrestructuring_plan_jsonNull AndAlso Not String.IsNullOrEmpty(ManagerProcedureRow.restructuring_plan_json) Then
            rowManagerProcedure.restructuring_plan_json = String.Empty
        End If
        ' Continue date, its history and the deposit info carry over only for a
        ' PropertyRealization to DebtRestructuring move; other moves start without an extension.
        If (_previousProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso _newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
            If Not ManagerProcedureRow.Isprocedure_continueNull Then
                rowManagerProcedure.procedure_continue = ManagerProcedureRow.procedure_continue
            End If
            If Not String.IsNullOrEmpty(ManagerProcedureRow.procedure_continue_history_json) Then
                rowManagerProcedure.procedure_continue_history_json = ManagerProcedureRow.procedure_continue_history_json
            End If
            rowManagerProcedure.info_about_deposit = ManagerProcedureRow.info_about_deposit
        End If
        rowManagerProcedure.efrsb_message_settings_json = ManagerProcedureRow.efrsb_message_settings_json
        ' FillTabsForMove reads _procedureRow and the previous tab contents, so it must run after
        ' the new dataset is built. The first tab is then selected for the user.
        FillTabsForMove(_packetRequestParam)

        tabProps.SelectedIndex = 0
        _closingProcedureId = _managerId
    End Sub

    ''' <summary>
    ''' Rewrites each browser tab for the move target: reads its JSON via getContentFromTab, adjusts
    ''' fields, and writes it back via setContentForTab. Each tab sits in its own Try, so one
    ''' failing tab is logged and the others are still updated.
    ''' </summary>
    Private Sub FillTabsForMove(_packetRequestParam As ManProcMoveProcedure)
        ' In move mode 3 the measure list starts empty, unless the form is in recovery mode, where
        ' existing measures are kept.
        If (_formMode = 3 AndAlso Not IsRecoveryMode) Then
            _measureItems = New List(Of MeasureInfo)
        End If
        Dim _procedureTblDS = ProcedureBO.GetById(_procedureRow.procedure_id, Nothing, Nothing)
        Dim _managerDS = ManagerBO.GetById(_managerId)
        Dim _deptorDS = DeptorBO.GetById(_deptorId)

        Dim _manager As ManagerDS.ManagerRow = _managerDS.Manager(0)

        Text = "Перевод процедуры"
        'Блок вкладки основные сведения
        Try
            Dim groupTabScriptResult = wbMainInfo.InvokeScript("return window.getContentFromTab();")
            Dim newMainInfoJsonString = CStr(groupTabScriptResult)
            _generalTab2 = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(newMainInfoJsonString)

            ' Court dates, foundations and the type come from the move request. Status resets to
            ' Unknown and the continue date is cleared, then restored only for a
            ' PropertyRealization to DebtRestructuring move whose row has a continue date.
            _generalTab2.BeginFoundation = _packetRequestParam.BeginFoundation
            _generalTab2.ManagerAssingFoundation = _packetRequestParam.ManagerAssingFoundation
            _generalTab2.FinishDate = _packetRequestParam.FinishDate
            _generalTab2.CourtMeetingDate = _packetRequestParam.CourtMeetingDate
            _generalTab2.CourtMeetingTime = _packetRequestParam.CourtMeetingTime
            _generalTab2.ProcedureType = _packetRequestParam.NewProcedureType
            _generalTab2.ContinueDate = String.Empty
            _generalTab2.ProcedureStatus = ProcedureFinishStatus.Unknown
            If ((_previousProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) AndAlso (_newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) AndAlso (Not _procedureDataSet.ManagerProcedure(0).Isprocedure_continueNull)) Then
                _generalTab2.ContinueDate = CStr(_procedureRow.procedure_continue)
            End If
            _generalTab2.DeceasedFoundation = _packetRequestParam.DeceasedFoundation

            Dim json = JsonConvert.SerializeObject(_generalTab2)
            wbMainInfo.InvokeVoidScript("window.setContentForTab", JsonConvert.SerializeObject(_generalTab2))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try

        'Блок вкладки сведения  о публикации
        Try
            Dim pubInfoTabScriptResult = wbPublishInfo.InvokeScript("return window.getContentFromTab();")
            Dim pubInfodJsonString = CStr(pubInfoTabScriptResult)
            Dim pubInfoTabViewModel = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(pubInfodJsonString)
            ' Fedresurs message data survives only when the new type is DebtRestructuring.
            ' Newspaper data survives only on the PropertyRealization to DebtRestructuring path.
            ' In every other case these fields are blanked.
            If _newProcedureTypeId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                pubInfoTabViewModel.FedresursMessageNumber = String.Empty
                pubInfoTabViewModel.FedresursPublishDate = String.Empty
            End If
            If Not ((_previousProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) AndAlso (_newProcedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring))) Then
                pubInfoTabViewModel.NewsPaperNumber = String.Empty
                pubInfoTabViewModel.NewsPaperMessageNumber = String.Empty
                pubInfoTabViewModel.NewsPaperPublishDate = String.Empty
            End If
            wbPublishInfo.InvokeVoidScript("window.setContentForTab", JsonConvert.SerializeObject(pubInfoTabViewModel))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при заполнении данных на вкладке 'Сведения о публикации': {0}", ex)
        End Try

        'Блок вкладки дополнительные сведения
        Try
            Dim scriptAdditionResult = wbAdditionalInfo.InvokeScript("return window.getContentFromTab();")
            Dim newAdditionJsonString = CStr(scriptAdditionResult)
            _additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(newAdditionJsonString)

            ' Fee date takes the first non-empty of: manager appointment resolution date,
            ' appointment document date, begin resolution date, begin document date. For example,
            ' with no appointment dates but a begin resolution date, that date is used. This block
            ' reads _generalTab2 from the first block, so a failure there surfaces here as a
            ' logged error.
            Dim dateForManagerFee = String.Empty
            If (Not String.IsNullOrEmpty(_generalTab2.ManagerAssingFoundation.ResoluteDate)) Then
                dateForManagerFee = _generalTab2.ManagerAssingFoundation.ResoluteDate
            ElseIf (Not String.IsNullOrEmpty(_generalTab2.ManagerAssingFoundation.DocDate)) Then
                dateForManagerFee = _generalTab2.ManagerAssingFoundation.DocDate
            ElseIf (Not String.IsNullOrEmpty(_generalTab2.BeginFoundation.ResoluteDate)) Then
                dateForManagerFee = _generalTab2.BeginFoundation.ResoluteDate
            ElseIf (Not String.IsNullOrEmpty(_generalTab2.BeginFoundation.DocDate)) Then
                dateForManagerFee = _generalTab2.BeginFoundation.DocDate
            End If

            _additionalTab.ManagerFeeDate = dateForManagerFee

            ' The new type's title, lowercased, selects one of three fixed fee strings. Any other
            ' title keeps the fee already read from the tab.
            If _packetRequestParam.NewProcedureType.Title.ToLower = "внешнее управление" Then
                _additionalTab.ManagerFee = "45000"
            ElseIf _packetRequestParam.NewProcedureType.Title.ToLower = "конкурсное производство" Then
                _additionalTab.ManagerFee = "30000"
            ElseIf _packetRequestParam.NewProcedureType.Title.ToLower = "отсутствующий должник" Then
                _additionalTab.ManagerFee = "10000"
            End If

            _additionalTab.NewsPaperPublishDate = String.Empty
            _additionalTab.CreditorRegistryCloseDate = String.Empty
            _additionalTab.Deposit = String.Empty

            wbAdditionalInfo.InvokeVoidScript("window.setContentForTab", JsonConvert.SerializeObject(_additionalTab))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при заполнении данных на вкладке 'Дополнительные сведения': {0}", ex)
        End Try

        btnMove.Visible = False
        btnClose.Visible = False
        btnPackageRequests.Visible = False
        oldPacketRequest.Visible = False

        ' A moved procedure cannot be closed or moved again in this form session, and its source
        ' procedure id is recorded as moved.
        _canClose = False
        _canMove = False
        _movedProcedureIds.Add(_procedureTblDS.Procedure(0).procedure_id)
        tabProps.TabPages.Remove(tabTeam)
        tabProps.TabPages.Remove(tabPropsRep)
        ' The subsidiary tab is kept only for the four procedure kinds flagged in OnFormLoad; team
        ' and representatives tabs are always dropped when moving.
        If Not (_isGeneralLoaded OrElse IsExtendedStatistics OrElse _isMeasureLoaded OrElse _isTeamLoaded) Then
            tabProps.TabPages.Remove(tabSubsidiary)
        End If

        tabProps.SelectedTab = tabPropsGeneral
    End Sub

    ''' <summary>
    ''' Prepares the form for a procedure that has no saved properties yet: it sets the title, loads
    ''' representatives, hides archive, move and package buttons, and removes the team,
    ''' representatives and subsidiary tabs.
    ''' </summary>
    Private Sub ShowNewProcedureMode()
        Dim _procedureTblDS = ProcedureBO.GetAllExceptOld()
        Dim _managerDS = ManagerBO.GetById(_managerId)
        Dim _manager As ManagerDS.ManagerRow
        If _managerDS.Manager.Rows.Count > 0 Then
            _manager = _managerDS.Manager(0)
        End If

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

    ''' <summary>
    ''' Mode 2 path: shows move and archive buttons and loads the procedure row. It then fills the
    ''' title, description, notes, representatives, appeals and measures from that row.
    ''' </summary>
    Private Sub ShowProcedureProperties()
        btnMove.Visible = True
        btnClose.Visible = True
        ' Package requests depend on the procedure. The old package request button also requires
        ' the procedure to apply to a physical person.
        btnPackageRequests.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId)
        oldPacketRequest.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId) AndAlso DBCommon.ProcedureForPhysical(ProcedureId)
        _procedureDataSet = ManagerProcedureBO.GetById(_managerId, _procedureTypeId, _deptorId)
        ' With no matching row the method stops early, leaving _procedureRow unset and the fields
        ' empty.
        If _procedureDataSet.ManagerProcedure.Count = 0 Then
            Return
        End If
        _procedureRow = _procedureDataSet.ManagerProcedure.Item(0)

        Text = "Свойства процедуры — " & DBCommon.StringDBValue(_procedureRow, "d_name", DBCommon.DBTypeEnum.String) & ", " & DBCommon.StringDBValue(_procedureRow, "p_shortname", DBCommon.DBTypeEnum.String)
        ' The archive button toggles its label by the closed flag, so the same button archives an
        ' open procedure and restores a closed one.
        btnClose.Text = IIf(_procedureRow.closed, "Вернуть из архива", "Архивировать процедуру")

        txtDescription.Text = DBCommon.StringDBValue(_procedureRow, "description", DBCommon.DBTypeEnum.String)
        txtNote.Text = DBCommon.StringDBValue(_procedureRow, "notes", DBCommon.DBTypeEnum.String)

        listRepr.LoadByProcId(_manProcId)
        LoadAppeals(_procedureRow.appeals)
        LoadMeasures(_procedureRow.measure)

        ' Same subsidiary rule as in FillTabsForMove: the tab stays only for the flagged procedure
        ' kinds.
        If Not (_isGeneralLoaded OrElse IsExtendedStatistics OrElse _isTeamLoaded OrElse _isMeasureLoaded) Then
            tabProps.TabPages.Remove(tabSubsidiary)
        End If
    End Sub

    ''' <summary>
    ''' Builds a validation context over the tooltip control; its Validated result drives the OK
    ''' button in OnFormLoad and OnControlEnter.
    ''' </summary>
    Private Function IsFormValid() As Boolean
        Dim validationContext = New ValidationContext(tipValidation)

        Return validationContext.Validated
    End Function

    ''' <summary>
    ''' Flags a fee-change date field when the compared date is later than secondDateTime, the
    ''' procedure finish or extension date. changesType is inserted into the message to name the
    ''' direction of the change.
    ''' </summary>
    Private Sub ValidateFeeChangeDate(validationContext As ValidationContext,
                             controlToValidate As TextBox,
                             dateToCompare As DateTime,
                             firstDateTime As DateTime,
                             secondDateTime As DateTime,
                             changesType As String)
        ' An empty field is not validated, so leaving the date blank never blocks the form.
        If controlToValidate.Text = String.Empty Then
            Return
        End If

        validationContext.ValidateIf(
            controlToValidate, dateToCompare > secondDateTime,
            "Дата изменения размера вознаграждения АУ на " & changesType & " значение " & vbCrLf & "не может быть больше даты окончания/продления процедуры")
    End Sub

    ''' <summary>
    ''' Any focusable TextBox, RadioButton, LinkLabel, UCObjectPicker or DateTimePicker marks the
    ''' form for refresh on load. OK button validity is re-evaluated on every enter, whatever the
    ''' sender type.
    ''' </summary>
    Private Sub OnControlEnter(sender As Object, e As EventArgs)
        If (TypeOf (sender) Is TextBox AndAlso CType(sender, TextBox).CanFocus) OrElse (TypeOf (sender) Is RadioButton AndAlso CType(sender, RadioButton).CanFocus) Then
            ShouldRefreshOnLoad = True
        End If
        If (TypeOf (sender) Is LinkLabel AndAlso CType(sender, LinkLabel).CanFocus) OrElse (TypeOf (sender) Is UCObjectPicker AndAlso CType(sender, UCObjectPicker).CanFocus) Then
            ShouldRefreshOnLoad = True
        End If
        If (TypeOf (sender) Is DateTimePicker AndAlso CType(sender, DateTimePicker).CanFocus) Then
            ShouldRefreshOnLoad = True
        End If
        btnOk.Enabled = IsFormValid()
    End Sub

    ''' <summary>
    ''' Reports datamart statistics only for user-defined procedure types. The DirectCast throws if
    ''' the active controller is not a MainController.
    ''' </summary>
    Private Shared Sub SendProcedureStatistic(procedureTypeId As Guid)
        If DBCommon.IsUserProcedureType(procedureTypeId) Then
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.RegisteringCustomProcedure, Nothing)
        End If
    End Sub

#End Region

End Class

End Namespace
