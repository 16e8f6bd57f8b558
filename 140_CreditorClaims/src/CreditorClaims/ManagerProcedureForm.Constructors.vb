' Builds the procedure properties form from a stored manager procedure id and then tailors it from
' a later event handler. The id constructor loads the procedure row, caches its manager,
' procedure, debtor and manproc ids, and sets _procedureState to 1 or 2. The tab-name overload
' chains to it and limits the form to one tab. BindMeasureListEvents wires the measure list,
' derives feature flags from the procedure type, loads an existing procedure through
' ShowExistingProcedure when the state is 2, scales tab headers for the screen DPI, sets up the
' subsidiary page and browsers, and reads fee, continuation and statistics settings. The OK button
' tracks validation, rechecked by UpdateOkOnFocus.
Imports System.IO
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.Subsidiary
Imports GARTARO.Subsidiary.Forms.Models
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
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

Namespace ManagerProcedureForms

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

        ''' <summary>
        ''' Заполнены ли все вкладки пока что.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>

#End Region


        Private Sub New(manProcId As Guid, Optional state As FormSettingFlagsState = Nothing)
            Me.New()
            ' The lookup must return at least one row, because every field below is read from row
            ' 0 and indexing an empty table throws.
            Dim procedureData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            _managerId = procedureData.ManagerProcedure(0).manager_id
            _procedureId = procedureData.ManagerProcedure(0).procedure_id
            _deptorId = procedureData.ManagerProcedure(0).deptor_id
            _manProcId = procedureData.ManagerProcedure(0).manproc_id
            ' A procedure missing either its procedure type or its debtor gets state 1. Later code
            ' then skips the per-type flags and ShowExistingProcedure. Otherwise the state is 2.
            If _procedureId = Guid.Empty OrElse _deptorId = Guid.Empty Then
                _procedureState = 1
            Else
                _procedureState = 2
            End If
            ' The project group is loaded only in enterprise mode. The label in
            ' BindMeasureListEvents falls back to "Неизвестно" when it is absent.
            If Common.g_IsEnterprise Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
            End If
            ' A passed state replaces ViewState, and omitting it leaves the default from the
            ' parameterless constructor untouched.
            If state IsNot Nothing Then
                ViewState = state
            End If
        End Sub


        ''' <summary>
        ''' When tabName is empty or Nothing, the tabs stay as built. Otherwise every page is
        ''' disabled first and only the matching page is re-enabled and selected. An unrecognised
        ''' name therefore leaves all pages disabled. "AdditionalTab" and "OtherTab" both select
        ''' tabOther.
        ''' </summary>
        Private Sub New(manProcId As Guid, tabName As String, Optional state As FormSettingFlagsState = Nothing)
            Me.New(manProcId, state)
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


        ''' <summary>
        ''' This has an event-handler signature, so the setup below runs when that event fires,
        ''' after the constructors have set _procedureState and the ids.
        ''' </summary>
        Private Sub BindMeasureListEvents(sender As Object, e As EventArgs)
            AddHandler _measureList.NewMeasureEvent, AddressOf AddMeasure
            AddHandler _measureList.EditMeasureEvent, AddressOf EditMeasure
            AddHandler _measureList.DeleteMeasureEvent, AddressOf DeleteMeasure
            AddHandler _measureList.CloneMeasureEvent, AddressOf EditMeasure
            AddHandler _measureList.OpenMailOutPropsEvent, AddressOf OpenMeasureDialog
            AddHandler _measureList.OpenNewMailInFormEvent, AddressOf AddDefaultMeasure
            AddHandler _measureList.OpenMailInPropsEvent, AddressOf EditMeasureById
            Dim tabHeight, tabWidth As Single
            Dim bridge As SubsidiaryBridge
            Dim row As ManagerProcedureDS.ManagerProcedureRow
            ' Each flag is true when the procedure type matches, or when the row's parent type
            ' matches. The Isp_parent_idNull check comes first because reading a null column of a
            ' typed DataSet row throws. In state 1 none of these flags is assigned here.
            If _procedureState <> 1 Then
                row = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                _allowsAppeals = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew))
                HasExtendedStatistics = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))
                UseBrowserHistoryEditor = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                _allowsAbuse = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew))
                _allowsMemo = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew))
                CanMove = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring))
                IsReadOnlyMode = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse (Not row.Isp_parent_idNull() AndAlso row.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
            End If
            ' This runs whatever the state, before ShowExistingProcedure fills the existing data.
            UpdateOtherInformationLabel()
            Select Case _procedureState
                Case 2
                    ShowExistingProcedure()
            End Select
            If Not Common.g_IsEnterprise Then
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
            ' For example, a 120 DPI screen gives _currentRatio = 120 / 96 = 1.25.
            ' AutoScaleDimensions then becomes 120x120, and a 100x20 tab item size becomes 125x25.
            ' At 96 DPI or below, _currentRatio keeps the value it already had.
            Using g As Graphics = Me.CreateGraphics()
                Dim dpi As Integer = CInt(g.DpiX)
                If dpi > 96 Then
                    _currentRatio = dpi / 96
                End If
            End Using
            Me.AutoScaleDimensions = New SizeF(CSng(_currentRatio * 96), CSng(_currentRatio * 96))
            Me.AutoScaleMode = AutoScaleMode.Dpi
            tabHeight = CSng(tabProps.ItemSize.Height * _currentRatio)
            tabWidth = CSng(tabProps.ItemSize.Width * _currentRatio)
            tabProps.ItemSize = New Size(CInt(tabWidth), CInt(tabHeight))
            ' The measure list is initialised only after its events are bound above, so actions it
            ' raises reach this form's handlers.
            _measureList.Init(MeasureBindings)
            bridge = New SubsidiaryBridge()
            ' The subsidiary page receives the shared connection, the manproc id and a new bridge.
            ' Its content updates then reload subsidiary data through LoadSubsidiary, and opening
            ' a subsidiary form triggers ShowDeclarationDate.
            SubsidiaryTabPage.Init(DB.g_Connection, _manProcId, DirectCast(bridge, ISubsidiaryBridge))
            AddHandler SubsidiaryTabPage.ContentUpdated, AddressOf LoadSubsidiary
            AddHandler SubsidiaryTabPage.SubsidiaryFormOpenning, AddressOf ShowDeclarationDate
            If Common.g_IsEnterprise And Not IsNothing(_projectGroup) Then
                lblProjectGroupTitle.Text = _projectGroup.Title
            Else
                lblProjectGroupTitle.Text = "Неизвестно"
            End If
            InitializeBrowsers()
            ' _managerProcedureData is assigned in ShowExistingProcedure. HasFee becomes True when
            ' managerfee is null or zero, and is otherwise left as it was.
            If _managerProcedureData.ManagerProcedure(0).IsmanagerfeeNull() Then
                HasFee = True
            ElseIf _managerProcedureData.ManagerProcedure(0).managerfee = 0 Then
                HasFee = True
            End If
            ' DateTime.MinValue marks a procedure with no continuation date.
            If _managerProcedureData.ManagerProcedure(0).Isprocedure_continueNull() Then
                ContinueDate = DateTime.MinValue
            Else
                ContinueDate = _managerProcedureData.ManagerProcedure(0).procedure_continue
            End If
            ' SkipIoStatistics is changed only when is_iomanager holds a value.
            If Not _managerProcedureData.ManagerProcedure(0).Isis_iomanagerNull() Then
                SkipIoStatistics = _managerProcedureData.ManagerProcedure(0).is_iomanager
            End If
            ' OK starts enabled only if the validation context passes. After that, UpdateOkOnFocus
            ' keeps it in step.
            btnOk.Enabled = IsFormValidated()
            FitFormToOwnerScreen()
        End Sub





        Private Sub ShowExistingProcedure()
            btnMove.Visible = True
            btnClose.Visible = True
            ' The package-request button depends only on the procedure type. The old packet
            ' request control also requires the type to be one for physical persons.
            btnPackageRequests.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId)
            oldPacketRequest.Visible = DBCommon.ProcedureWithPacketRequest(ProcedureId) AndAlso DBCommon.ProcedureForPhysical(ProcedureId)
            _managerProcedureData = ManagerProcedureBO.GetById(_managerId, _procedureId, _deptorId)
            ' With no matching row, the title, texts, representatives, appeals and measures all
            ' keep their defaults.
            If _managerProcedureData.ManagerProcedure.Count <> 0 Then
                _managerProcedureRow = _managerProcedureData.ManagerProcedure(0)
                ' The window title joins the debtor name and the procedure short name read from
                ' the row.
                Text = "Свойства процедуры — " & DBCommon.StringDBValue(_managerProcedureRow, "d_name", DBCommon.DBTypeEnum.String) & ", " & DBCommon.StringDBValue(_managerProcedureRow, "p_shortname", DBCommon.DBTypeEnum.String)
                ' IIf returns Object, so CStr converts the chosen caption, which reflects whether
                ' the procedure is archived.
                btnClose.Text = CStr(IIf(_managerProcedureRow.closed, "Вернуть из архива", "Архивировать процедуру"))
                txtDescription.Text = DBCommon.StringDBValue(_managerProcedureRow, "description", DBCommon.DBTypeEnum.String)
                txtNote.Text = DBCommon.StringDBValue(_managerProcedureRow, "notes", DBCommon.DBTypeEnum.String)
                listRepr.LoadByProcId(_manProcId)
                LoadAppealsJson(_managerProcedureRow.appeals)
                LoadMeasures(_managerProcedureRow.measure)
                ' The subsidiary tab is kept only when at least one of the appeals, extended
                ' statistics, abuse or memo flags computed in BindMeasureListEvents is set.
                If Not _allowsAppeals AndAlso Not HasExtendedStatistics AndAlso Not _allowsAbuse AndAlso Not _allowsMemo Then
                    tabProps.TabPages.Remove(tabSubsidiary)
                End If
            End If
        End Sub

        Private Function IsFormValidated() As Boolean
            ' The form counts as valid when a validation context built over tipValidation reports
            ' Validated.
            Return New ValidationContext(tipValidation).Validated
        End Function


        Private Sub UpdateOkOnFocus(sender As Object, e As EventArgs)
            ' ShouldOpenMeasures is set only when the sender is one of these five control types
            ' and can take focus. Validation is rechecked for any sender.
            If (TypeOf sender Is TextBox AndAlso DirectCast(sender, TextBox).CanFocus) OrElse (TypeOf sender Is RadioButton AndAlso DirectCast(sender, RadioButton).CanFocus) OrElse (TypeOf sender Is LinkLabel AndAlso DirectCast(sender, LinkLabel).CanFocus) OrElse (TypeOf sender Is UCObjectPicker AndAlso DirectCast(sender, UCObjectPicker).CanFocus) OrElse (TypeOf sender Is DateTimePicker AndAlso DirectCast(sender, DateTimePicker).CanFocus) Then
                ShouldOpenMeasures = True
            End If
            btnOk.Enabled = IsFormValidated()
        End Sub

        ''' <summary>
        ''' This is shared and uses no form state. The statistic goes to the datamart only for
        ''' procedure types DBCommon classes as user procedures.
        ''' </summary>
        Private Shared Sub SendUserProcedureStatistic(procedureTypeId As Guid)
            If DBCommon.IsUserProcedureType(procedureTypeId) Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.RegisteringCustomProcedure, Nothing)
            End If
        End Sub
    End Class
End Namespace
