' Edits the properties of one financial analysis that belongs to a manager procedure, and starts
' document generation from it. The constructor resolves the manager, procedure and debtor ids from
' the procedure id and loads the results control. Load then either fills defaults for a new
' analysis (FinanalizID empty) or reads the saved row and its per-date data set. Every edit
' re-runs validateData, which rebuilds the period list and _periodDates, and the OK handler hands
' _periodDates to Create. The boundary buttons add or delete rows in _finanalizDataDs and shift
' the start or finish date, and the generate buttons pass a generator to GenerateDocument.
Option Strict On
Option Explicit On 

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports GARTARO.Domain
Imports OBVEVO.Reports
Imports OBVEVO.Analytics

Namespace App.Financial
Partial Public Class FinanalysisPropsForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An empty Guid marks a new analysis (see IsNew). The OK handler assigns the id returned by
    ''' Create, which turns IsNew off for the rest of the form's life.
    ''' </summary>
    Public Property FinanalizID As Guid = Guid.Empty

    Protected _manprocId As Guid = Guid.Empty
    Protected _managerId As Guid = Guid.Empty
    Protected _procedureId As Guid = Guid.Empty
    Protected _deptorId As Guid = Guid.Empty
    Protected _parentDocId As Guid = Guid.Empty
    Protected _finanalizDs As FinanalizDS
    ''' <summary>
    ''' Boundary dates of the listed periods, rebuilt by UpdatePeriodList. For a new analysis, n
    ''' periods give n+1 dates, and this list is exactly what Create receives.
    ''' </summary>
    Protected _periodDates As ArrayList = New ArrayList

    ''' <summary>
    ''' False for a new analysis. For a saved one it is read from the "autocompute" column, and the
    ''' OK handler writes it back unchanged.
    ''' </summary>
    Dim RefinanceDocLoad As Boolean = False

    ''' <summary>
    ''' Per-date data rows keyed by date_pick, one row per period boundary. They are loaded in Load
    ''' for new and existing analyses alike, edited in memory by the boundary buttons, and written
    ''' by the OK handler.
    ''' </summary>
    Dim _finanalizDataDs As FInanalizDataNbDS
    Public _propsTable As InternalDS.PropsDataTable

    'project group
    Private ReadOnly _projectGroup As ProjectGroup

    Private _results As OBVEVO.Domain.FA.Результаты

    ''' <summary>
    ''' Runs the designer initialisation and sends a screen view named after the form caption. The
    ''' parameterised constructor chains here first, so the controls exist before it touches them.
    ''' </summary>
    Sub New()
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Sub New(ByVal analysisId As Guid,
                   ByVal manprocId As Guid,
                   ByVal parentDocId As Guid)
        Me.New()
        Me.FinanalizID = analysisId
        Me._manprocId = manprocId
        Me._parentDocId = parentDocId

        ' Takes the first row, so the procedure id must resolve to at least one manager-procedure
        ' row, or this line throws.
        Dim _dmp As ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Me._manprocId).ManagerProcedure(0)
        Me._managerId = _dmp.manager_id
        Me._procedureId = _dmp.procedure_id
        Me._deptorId = _dmp.deptor_id

        'получение проектной группы
        If Common.g_IsProPlus Then
            ' The project group is only loaded in PRO+, so outside PRO+ it stays Nothing. Every
            ' permission check that passes it is guarded by g_IsProPlus.
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._manprocId, Nothing)
        End If

        'загрузка данных
        AddHandler ResultsOfFAUserControl.OnChange, AddressOf SaveResults
        ' The handler is attached before the control is loaded. After that, each OnChange from the
        ' control is stored at once through SaveResults.
        Me.ResultsOfFAUserControl.LoadFrom(GARTARO.Data.CS.FA.BO.Storage.ReadForManProcId(DB.g_Connection, Me._manprocId))
    End Sub

    ''' <summary>
    ''' Сохраняет результаты ФА
    ''' </summary>
    ''' <param name="fa">Копия объекта ФА после изменения</param>
    Public Sub SaveResults(fa As OBVEVO.Domain.FA.Результаты)
        ' Results are stored by procedure id, not by FinanalizID, matching how the constructor
        ' reads them. After storing, a save statistic is sent for the same procedure.
        GARTARO.Data.CS.FA.BO.Storage.StoreForManProcId(DB.g_Connection, _manprocId, fa)
        Global.Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, Global.Interop.Datamart.DMStatisticSections.FormResultsOfFASave, Nothing)
    End Sub

    Private ReadOnly Property IsNew() As Boolean
        Get
            Return FinanalizID = Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' Runs once when the form opens. On any exception it shows the error and sets DialogResult to
    ''' Cancel.
    ''' </summary>
    Private Sub FinanalizProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pbQuest.Image = OBVEVO.UIBase.IconList.GetImage("help_icon.png")
        tipHelp.SetToolTip(pbQuest, "Данные используются в документе ""План внешнего управления"". Указывается ставка, актуальная на сегодняшний день.")
        Try
            ' Loaded before the branch because UpdatePeriodList and DisableButtonEdit both read
            ' it. For a new analysis it is requested with the empty id.
            _finanalizDataDs = OBVEVO.Data.BO.FA.FinanalizDataBO.GetList(Me.FinanalizID)
            If Me.IsNew Then
                Me.Text = "Свойства финанализа — Новый Финансовый анализ"
                _finanalizDs = New FinanalizDS
                Dim _dr As FinanalizDS.FinanalizRow = OBVEVO.Data.BO.FA.FinanalizBO.NewFinanalizRow(_finanalizDs)
                _finanalizDs.Finanaliz.AddFinanalizRow(_dr)

                ' The default name numbers the analysis after the ones already stored for this
                ' procedure. For example, two existing analyses give number 3.
                txtName.Text = "Финанализ №" & (OBVEVO.Data.BO.FA.FinanalizBO.GetList(Me._manprocId).Finanaliz.Count + 1).ToString

                SetDefaultValues()
            Else
                LoadFinanalizList()
                txtName.Select()
            End If
            ' An initial validation run enables OK according to the starting values and fills the
            ' period list on the way.
            btnOk.Enabled = validateData()
            txtName.Select()
            ' Вкладка "Результаты" доступна не для всех процедур
            CheckTab()
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    ''' <summary>
    ''' Убирает вкладку "Результаты" для процедур, где она не нужна
    ''' </summary>
    Private Sub CheckTab()
        ' The results tab is kept only when the procedure's parent type is one of the two
        ' observation types. The Contains test makes a repeated call do nothing.
        Dim dcdocd As Guid = OBVEVO.Data.BO.ManagerProcedureBO.DefineParentId(_procedureId)
        If (dcdocd <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) _
                AndAlso (dcdocd <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) _
                    AndAlso TabControl1.Contains(tabResults) Then
            TabControl1.Controls.Remove(tabResults)
        End If
    End Sub

    Private Sub SetDefaultValues()
        Me.mtbDateCreated.Text = Date.Now.ToString("d")
        Me.txtRefinancingRate.Text = "8"
        ' Step months are (index + 1) * 3, so index 3 is a 12-month step and index 0 is quarterly.
        Me.comboStep.SelectedIndex = 3
        Me.cbActive.Checked = True
        Me.cbUnit.SelectedIndex = 0
        ' The default range covers the three previous whole calendar years. With a 12-month step
        ' it yields 3 periods: Jan 1 Y-3 to Jan 1 Y-2, Y-2 to Y-1, and Jan 1 Y-1 to Dec 31 Y-1.
        Dim edateStart As Date = New Date(Date.Now.Year - 3, 1, 1)
        Me.mtbDateStart.Text = edateStart.ToString("d")
        Dim dateFinish As Date = New Date(Date.Now.Year - 1, 12, 31)
        Me.mtbDateFinish.Text = dateFinish.ToString("d")
        ' Generation and period-boundary controls are switched off for a new analysis. The
        ' generators and the add/delete handlers work with FinanalizID, which is still empty here.
        btnGenerate.Enabled = False
        grpGenerate.Enabled = False
        grpGenerate.Visible = False
        btnAddPeriodBegin.Visible = False
        btnAddPeriodEnd.Visible = False
        btnDelPeriodBegin.Visible = False
        btnDelPeriodEnd.Visible = False
        RefinanceDocLoad = False
    End Sub

    ''' <summary>
    ''' Загрузка данных из базы
    ''' </summary>
    Private Sub LoadFinanalizList()
        _finanalizDs = OBVEVO.Data.BO.FA.FinanalizBO.GetById(Me.FinanalizID)
        Dim _dr As FinanalizDS.FinanalizRow = _finanalizDs.Finanaliz(0)
        Me.txtName.Text = DBCommon.StringDBValue(_dr, "name", DBCommon.DBTypeEnum.String)
        ' The rate is stored as a fraction and shown as a percent, so a stored 0.08 is displayed
        ' as "8".
        Me.txtRefinancingRate.Text = CStr(100 * DBCommon.DoubleDBValue(_dr, "refinancing_rate", 0))
        mtbDateCreated.Text = Util.GetDate(DBCommon.DateDBValue(_dr, "date_created"), Util.DateFormat.ShortDate)
        mtbDateStart.Text = Util.GetDate(DBCommon.DateDBValue(_dr, "date_start"), Util.DateFormat.ShortDate)
        mtbDateFinish.Text = Util.GetDate(DBCommon.DateDBValue(_dr, "date_finish"), Util.DateFormat.ShortDate)
        ' The step is stored as the combo index, not as a number of months.
        comboStep.SelectedIndex = DBCommon.IntDBValue(_dr, "step", 0)
        cbUnit.Text = DBCommon.StringDBValue(_dr, "unit", DBCommon.DBTypeEnum.String)
        cbActive.Checked = DBCommon.BoolDBValue(_dr, "active")
        RefinanceDocLoad = DBCommon.BoolDBValue(_dr, "autocompute")
        Me.Text = "Свойства финанализа — " & Me.txtName.Text
        ' For a saved analysis the range and step are locked. The start and finish then move only
        ' through the add/delete boundary buttons, which keep the data rows in line with them.
        mtbDateStart.Enabled = False
        mtbDateFinish.Enabled = False
        comboStep.Enabled = False
        DatePicker2.Enabled = False
        DatePicker3.Enabled = False
        DisableButtonEdit()
    End Sub

    ''' <summary>
    ''' блокировка возможности редактирования даты начала и окончания отчетного периода
    ''' </summary>
    ''' <remarks>если указано меньше трех периодов редактировани дат для таблицы финансового анализа отключается</remarks>
    Private Sub DisableButtonEdit()
        ' GetChanges with these states returns a copy holding every row that is not deleted. Three
        ' or more rows, which is at least two periods, are needed to enable deleting a boundary,
        ' so deleting one still leaves at least one period.
        Dim _FinanalizDataNbDS As Boolean = (_finanalizDataDs.FinanalizDataNb.GetChanges(DataRowState.Unchanged Or DataRowState.Added Or DataRowState.Modified).Rows.Count >= 3)
        btnDelPeriodBegin.Enabled = _FinanalizDataNbDS
        btnDelPeriodEnd.Enabled = _FinanalizDataNbDS
    End Sub

    ''' <summary>
    ''' Проверяет введенные данные. Если все в порядке выводит количество периодов
    ''' Если есть ошибки выводит предупреждение и обнуляет количество периодов
    ''' </summary>
    Private Function validateData() As Boolean
        ' Errors are marked on the controls through the tipValidation tooltip, and Validated turns
        ' false after any failed check.
        Dim validationContext As New Validation.ValidationContext(tipValidation)
        validationContext.ValidateRequired(mtbDateCreated)
        validationContext.ValidateRequired(mtbDateStart)
        validationContext.ValidateRequired(mtbDateFinish)

        validationContext.ValidateDate(mtbDateCreated, False)
        validationContext.ValidateDate(mtbDateStart, False)
        validationContext.ValidateDate(mtbDateFinish, False)

        ' The period list is only computed once all three dates are present and well formed,
        ' because UpdatePeriodList parses them with Date.Parse, which would throw otherwise.
        If validationContext.Validated Then
            Dim periodCount As Integer = UpdatePeriodList()
            ' Zero (range shorter than one step) and -1 (start after finish) both fail. The early
            ' return skips the remaining field checks.
            If periodCount > 0 Then
                txtPeriodCount.Text = periodCount.ToString
            Else
                txtPeriodCount.Text = String.Empty
                validationContext.MarkError(mtbDateFinish, "Указанный период слишком мал.")
                Return False
            End If
        Else
            ' With invalid dates only the visible list is cleared; _periodDates keeps its last
            ' contents.
            lstPeriods.Items.Clear()
        End If

        ' These checks run only when the dates produced at least one period, so name, step, rate
        ' and unit errors show up after the range is valid.
        validationContext.ValidateRequired(txtName, -1, False)
        validationContext.ValidateRequired(comboStep, -1, False)
        validationContext.ValidateRequired(txtRefinancingRate, -1, False)
        validationContext.ValidatePercent(txtRefinancingRate)
        validationContext.ValidateRequired(cbUnit, -1, False)
        Return validationContext.Validated
    End Function

    ''' <summary>
    ''' Every edit of a checked field re-runs validateData, which also rebuilds the period list. OK
    ''' and the three generate buttons are enabled from the same result.
    ''' </summary>
    Private Sub ValidateData_OnChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged, mtbDateCreated.TextChanged, mtbDateStart.TextChanged, mtbDateFinish.TextChanged, comboStep.SelectedIndexChanged, cbUnit.SelectedValueChanged, txtRefinancingRate.TextChanged
        Dim valid = validateData()
        btnOk.Enabled = valid
        btnGenerate.Enabled = valid
        btnGenerateFictBankrupt.Enabled = valid
        btnGenerateVUPlan.Enabled = valid
    End Sub

    ''' <summary>
    ''' Snaps a date to a quarter start using day-of-year cut-offs that lie roughly midway between
    ''' quarter starts. For example, day 74 (mid-March) gives April 1, day 200 gives July 1, and day
    ''' 10 gives January 1 of the same year.
    ''' </summary>
    Private Function FindPeriodEnd(ByVal datetime As Date) As Date
        If datetime.DayOfYear < 45 Or datetime.DayOfYear > 320 Then ' 1 кв
            If datetime.DayOfYear > 320 Then
                ' Dates after day 320 roll into the next year, so December 31 of year Y becomes
                ' January 1 of Y+1.
                datetime = datetime.AddYears(1)
            End If
            Return DateSerial(datetime.Year, 1, 1)
        ElseIf (datetime.DayOfYear >= 45) And (datetime.DayOfYear < 136) Then ' 2 кв
            Return DateSerial(datetime.Year, 4, 1)
        ElseIf (datetime.DayOfYear >= 136) And (datetime.DayOfYear < 227) Then ' 3 кв
            Return DateSerial(datetime.Year, 7, 1)
        Else ' 4 кв
            Return DateSerial(datetime.Year, 10, 1)
        End If
    End Function

    ''' <summary>
    ''' Returns the number of periods and rebuilds both lstPeriods and _periodDates. A new analysis
    ''' computes the periods from the typed range and the step; a saved one derives them from the
    ''' dates of its data rows.
    ''' </summary>
    Private Function UpdatePeriodList() As Integer
        If IsNew Then
            Dim _date_start = Date.Parse(Me.mtbDateStart.Text)
            Dim _date_finish = Date.Parse(Me.mtbDateFinish.Text)
            Dim _calc_date_start = FindPeriodEnd(_date_start)
            Dim _calc_date_finish = FindPeriodEnd(_date_finish)
            ' Step in months from the combo index: 0→3, 1→6, 2→9, 3→12.
            Dim _ProceedingStepFA As Integer = (comboStep.SelectedIndex + 1) * 3
            If _date_start.CompareTo(_date_finish) > 0 Then
                Return -1
            Else
                _periodDates.Clear()
                lstPeriods.Items.Clear()
                Dim _span As Integer = 0
                Dim _period = _calc_date_start
                ' Only whole steps that end on or before the snapped finish are taken, and any
                ' shorter remainder is dropped. For example, a quarterly range from January 1 to
                ' February 10 snaps both ends to January 1, so it returns 0 and validation reports
                ' "period too small".
                While (_period.AddMonths(_ProceedingStepFA).CompareTo(_calc_date_finish) <= 0)
                    Dim item_start As Date = _period
                    Dim item_end As Date = _period.AddMonths(_ProceedingStepFA)
                    ' The outer boundaries show the exact typed dates, while the inner boundaries
                    ' stay on the snapped quarter starts.
                    If item_start = _calc_date_start Then
                        item_start = _date_start
                    End If
                    If item_end = _calc_date_finish Then
                        item_end = _date_finish
                    End If
                    ' The loop adds only period starts. The finish date is appended after the
                    ' loop, so n periods leave n+1 dates.
                    _periodDates.Add(item_start)
                    Me.lstPeriods.Items.Add(item_start.ToShortDateString & " — " & item_end.ToShortDateString)
                    _period = _period.AddMonths(_ProceedingStepFA)
                    _span = _span + 1
                End While
                _periodDates.Add(_date_finish)
                Return _span
            End If
        Else
            ' A saved analysis ignores the typed range and step; its periods come from the
            ' distinct date_pick values of its data rows.
            _periodDates.Clear()
            lstPeriods.Items.Clear()
            Dim _span As Integer = 0
            Dim date_end As String = ""
            Dim df As New DataView(_finanalizDataDs.FinanalizDataNb)
            ' Ascending order lets each pair of consecutive distinct dates form one period.
            df.Sort = "date_pick ASC"
            For Each _drv As DataRowView In df
                Dim _dr As FInanalizDataNbDS.FinanalizDataNbRow = DirectCast(_drv.Row, FInanalizDataNbDS.FinanalizDataNbRow)
                If _dr.RowState = DataRowState.Deleted Then
                    Continue For
                End If
                ' date_end holds the previous distinct date, and equal dates add no period. For
                ' example, rows dated A, B, B, C give "A — B" and "B — C" and return 2.
                If date_end <> "" Then
                    If date_end <> _dr.date_pick.ToString("d") Then
                        lstPeriods.Items.Add(date_end & " — " & _dr.date_pick.ToString("d"))
                        _span = _span + 1
                    End If
                End If
                Dim _checkadd As Boolean = True
                ' This keeps _periodDates free of duplicate dates.
                For Each _date As Date In _periodDates
                    If _date = _dr.date_pick Then _checkadd = False
                Next
                If _checkadd = True Then
                    date_end = _dr.date_pick.ToString("d")
                    _periodDates.Add(_dr.date_pick)
                End If
            Next
            Return _span
        End If
    End Function

    Private Sub FinanalizProps_Generate(sender As Object, e As EventArgs) Handles btnOk.Click

        ' Recomputed right before saving so that _periodDates matches the current fields when
        ' Create receives it.
        If UpdatePeriodList() = 0 Then
            Alert.Warning(Me, "Выбранный вами период финансового анализа, с шагом " & CStr(Me.comboStep.SelectedItem) & " не содержит ни одного периода.")
        Else
        'проверка прав доступа в PRO+
            Try
                If Common.g_IsProPlus Then
                    Dim isAvailable As Boolean = False
                    ' Creating a new analysis needs the Create operation; saving an existing one
                    ' needs Update.
                    If IsNew Then
                        isAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                    Else
                        isAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                    End If

                    If Not isAvailable Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        ' Resetting DialogResult to None keeps the modal form open after the
                        ' refused click.
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Return
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = Windows.Forms.DialogResult.None
                Return
            End Try

            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            Try
                ' There is always exactly one row here, created in Load for a new analysis or
                ' loaded by LoadFinanalizList.
                Dim _dataFinanalize = _finanalizDs.Finanaliz(0)

                DBCommon.SetDbValue(_dataFinanalize, "name", Me.txtName.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(_dataFinanalize, "date_created", mtbDateCreated.Text, DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(_dataFinanalize, "date_start", mtbDateStart.Text, DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(_dataFinanalize, "date_finish", mtbDateFinish.Text, DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(_dataFinanalize, "step", CStr(comboStep.SelectedIndex), DBCommon.DBTypeEnum.Integer)
                DBCommon.SetDbValue(_dataFinanalize, "unit", Me.cbUnit.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(_dataFinanalize, "active", CStr(cbActive.Checked), DBCommon.DBTypeEnum.Boolean)
                DBCommon.SetDbValue(_dataFinanalize, "autocompute", CStr(RefinanceDocLoad), DBCommon.DBTypeEnum.Boolean)
                ' A "%" sign is stripped and the value is divided by 100 and rounded to four
                ' places, so "7.75%" is stored as 0.0775.
                DBCommon.SetDbValue(_dataFinanalize, "refinancing_rate", CStr(Math.Round(CDec(txtRefinancingRate.Text.Replace("%", "")) / 100, 4)), DBCommon.DBTypeEnum.Decimal)

                _dataFinanalize.manproc_id = _manprocId

                ' Runs only when this analysis is marked active, and before the row is written. It
                ' is therefore applied ahead of this analysis' own Create or Update.
                If _dataFinanalize.active Then
                    OBVEVO.Data.BO.FA.FinanalizBO.UpdateActiveClear(_manprocId, False)
                End If

                If IsNew Then
                    ' Create receives the boundary dates rebuilt above. Assigning the returned id
                    ' makes IsNew false from here on.
                    FinanalizID = OBVEVO.Data.BO.FA.FinanalizBO.Create(_finanalizDs, _periodDates, False)
                Else
                    OBVEVO.Data.BO.FA.FinanalizBO.Update(_finanalizDs)
                End If

                ' IsNew is evaluated again after the Create, so this block also runs right after
                ' creating. Data rows are written only when the data set holds changes.
                If Not IsNew Then
                    If _finanalizDataDs.FinanalizDataNb.Count > 0 Then
                        'обновление информации
                        If _finanalizDataDs.HasChanges Then OBVEVO.Data.BO.FA.FinanalizDataBO.Update(_finanalizDataDs)
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = Windows.Forms.DialogResult.None
            Finally
                Me.Cursor = Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    'сгенерировать
    Private Sub FinanalizProps_Print(sender As Object, e As EventArgs) Handles btnGenerate.Click
        ' Generating needs the Create operation in PRO+. A failure of the check itself is shown
        ' and aborts the click.
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try

        ' Google Analytics
        Dim _gacategory As String = "Финансовый анализ ЮЛ."
        Dim _gaAction As String = "Click"
        Dim _gaLabel As String = "Финансовый анализ ЮЛ."
        Dim _ga As New GoogleAnalytics()
        _ga.SendAction(_gacategory, _gaAction, _gaLabel)

        ' A warning state only shows a message and carries on; a read-only state shows its dialog
        ' and stops before generation.
        Select Case ManagerProcedureForms.LicenseManager3.GetProcedureState(Me._manprocId)
            Case ManagerProcedureForms.ValidationState.WarningState
                Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
            Case ManagerProcedureForms.ValidationState.ReadOnlyState
                ManagerProcedureForms.ProcedureReadOnlyDialog.ShowOwned(Me)
                Return
        End Select
        ' After generation a statistic is sent through the main controller, which must be a
        ' MainController for the cast to succeed.
        GenerateDocument(New FAGeneratorNG(Me._manprocId, _managerId, Me._procedureId, _deptorId, FinanalizID), Settings.FINANALIZ_CODE_2)
        DirectCast(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.FMSOU, Nothing)
    End Sub

    ''' <summary>
    ''' Генерация заключения о фиктивном банкротстве
    ''' </summary>
    Private Sub btnGenerateFictBankrupt_Click(sender As Object, e As EventArgs) Handles btnGenerateFictBankrupt.Click
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        ' Any step other than index 0 (quarterly) triggers a warning, but generation still goes
        ' ahead.
        If (Me.comboStep.SelectedIndex > 0) Then
            Alert.Warning(Me, "Внимание! Данный документ желательно генерировать по квартальным данным. Выбранный вами период финансового анализа, с шагом " & CStr(Me.comboStep.SelectedItem) & " может привести к некорректным результатам.")
        End If
        GenerateDocument(New FBGenerator(Me._manprocId, _managerId, Me._procedureId, _deptorId, FinanalizID), Settings.FICTBANKRUPT)
    End Sub

    ''' <summary>
    ''' Генерация плана внешнего управления
    ''' </summary>
    Private Sub btnGenerateVUPlan_Click(sender As Object, e As EventArgs) Handles btnGenerateVUPlan.Click
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        GenerateDocument(New VUGenerator(Me._manprocId, _managerId, Me._procedureId, _deptorId, FinanalizID), Settings.VUPLAN)
    End Sub

    ''' <summary>
    ''' Shared by all generate buttons. docCode selects the storage slot for the saved file and
    ''' decides whether page numbering is added, and the permission check here repeats the caller's.
    ''' </summary>
    Private Sub GenerateDocument(ByVal generator As BaseGenerator, ByVal docCode As Guid)
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try

        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Try
            ' Генерация
            If cbWithPictures.Checked Then
                ' The pictures checkbox switches image output between all and none.
                generator.ImageLevel = BaseGenerator.ImageGenerationLevel.All
            Else
                generator.ImageLevel = BaseGenerator.ImageGenerationLevel.None
            End If

            Dim handler As New GenerationProgressHandler(generator)

            Dim errorCount As Boolean = False

            ' With saving on, the Word output is copied to storage under the manager, procedure,
            ' debtor and document code. A failed copy unchecks the save box.
            If cbSave.Checked Then
                If cbWithPictures.Checked Then
                    Dim _str As String = generator.OutputWordDocument()
                    errorCount = Not OBVEVO.FM.CommonFM.CopyFileToStorage(Me._managerId, Me._procedureId, Me._deptorId, docCode, _str, String.Empty, "doc")
                Else
                    Dim _str As String = generator.OutputWordDocument()
                    errorCount = Not OBVEVO.FM.CommonFM.CopyFileToStorage(Me._managerId, Me._procedureId, Me._deptorId, docCode, _str, String.Empty, "doc")
                End If

                If errorCount Then
                    Me.cbSave.Checked = False
                End If
            Else
                ' With saving off, the flow takes the same branch as a failed copy.
                errorCount = True
            End If

            ' The document is opened only when it was not stored, that is when saving is off or
            ' the copy failed. A footer is added first for document codes that use page numbering.
            If errorCount Then
                If BaseGenerator.IsDocWithNumbering(docCode) Then 'Делаем нумерацию страниц только если выбраны соответствующие док-ты
                    OBVEVO.Reports.BO.GenerationBO.GenerateFooter(Util.ConvertLongToGuid(341), _manprocId, _managerId, _procedureId, _deptorId, generator.SupportFolderName, False, Date.Now, False, False)
                End If
                ' The flag is true when the manager's name equals one fixed name. It is passed to
                ' the opener together with the trial flag.
                Dim isTestManager As Boolean = CBool(IIf(OBVEVO.Data.BO.ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))
                GeneratorUtil.OpenWordDocument(generator.OutputWordDocument(), docCode, Launcher.Host.IsTrial, isTestManager)
            End If
        Finally
            Me.Cursor = Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' добавление периода в отчетном периоде до последнего момента отбора данных
    ''' </summary>
    Private Sub btnAddPeriodEnd_Click(sender As Object, e As EventArgs) Handles btnAddPeriodEnd.Click
        ' All four boundary buttons require the Update operation in PRO+. Each one stops on
        ' refusal or on an exception from the check.
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        AddDelPeriod(False)
    End Sub

    ''' <summary>
    ''' добавление периода в отчетном периоде до первого момента отбора данных
    ''' </summary>
    Private Sub btnAddPeriodBegin_Click(sender As Object, e As EventArgs) Handles btnAddPeriodBegin.Click
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        AddDelPeriod(True)
    End Sub

    ''' <summary>
    ''' удаление периода в отчетном периоде до последнего момента отбора данных
    ''' </summary>
    Private Sub btnDelPeriodEnd_Click(sender As Object, e As EventArgs) Handles btnDelPeriodEnd.Click
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        DelAddPeriod(False)
    End Sub

    ''' <summary>
    ''' удаление периода в отчетном периоде до первого момента отбора данных
    ''' </summary>
    Private Sub btnDelPeriodBegin_Click(sender As Object, e As EventArgs) Handles btnDelPeriodBegin.Click
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        DelAddPeriod(True)
    End Sub

    ''' <summary>
    ''' Extends the range by one step at the chosen end. For example, at the end with a quarterly
    ''' step and a finish of December 31 Y-1, the finish snaps to January 1 Y, and a new row dated
    ''' April 1 Y becomes the new finish.
    ''' </summary>
    Private Sub AddDelPeriod(ByVal atBegin As Boolean)
        Dim _ProceedingStepFA As Integer = (comboStep.SelectedIndex + 1) * 3
        Dim _date_string As Date
        Dim _date_add As Date
        If atBegin Then
            _date_string = Date.Parse(Me.mtbDateStart.Text)
            _date_add = FindPeriodEnd(_date_string).AddMonths(-_ProceedingStepFA)
        Else
            _date_string = Date.Parse(Me.mtbDateFinish.Text)
            _date_add = FindPeriodEnd(_date_string).AddMonths(_ProceedingStepFA)
        End If

        ' The new row has every listed value column set to zero before its date and analysis id
        ' are set.
        Dim _FinanalizDataNb As FInanalizDataNbDS.FinanalizDataNbRow = OBVEVO.Data.BO.FA.FinanalizDataBO.NewFinanalizRow(_finanalizDataDs)
        NewParametrs(_FinanalizDataNb)
        _FinanalizDataNb.date_pick = _date_add
        _FinanalizDataNb.finanaliz_id = Me.FinanalizID
        _finanalizDataDs.FinanalizDataNb.AddFinanalizDataNbRow(_FinanalizDataNb)

        ' The row holding the old outer date now becomes an inner boundary, so it is moved to its
        ' snapped quarter start to line up with the step grid. This happens only when exactly one
        ' current row has that date.
        Dim _FinanalizDataNbView As DataView = New DataView(_finanalizDataDs.FinanalizDataNb, "date_pick=" & Util.JetSQLDate(_date_string), "", DataViewRowState.CurrentRows)
        If _FinanalizDataNbView.Count = 1 Then
            DirectCast(_FinanalizDataNbView.Item(0).Row, FInanalizDataNbDS.FinanalizDataNbRow).date_pick = FindPeriodEnd(_date_string)
        End If

        ' Updating the text box also fires ValidateData_OnChange, which re-runs validation and the
        ' period list.
        If _finanalizDs.Finanaliz.Count > 0 Then
            If atBegin Then
                _finanalizDs.Finanaliz(0).date_start = _date_add
                Me.mtbDateStart.Text = _date_add.ToShortDateString
            Else
                _finanalizDs.Finanaliz(0).date_finish = _date_add
                Me.mtbDateFinish.Text = _date_add.ToShortDateString
            End If
        End If
        ' Recomputes whether deleting is allowed, using the new row count, and rebuilds the period
        ' list from the rows.
        DisableButtonEdit()
        UpdatePeriodList()
    End Sub

    ''' <summary>
    ''' Reverses AddDelPeriod by one step at the chosen end. For example, at the start with a
    ''' quarterly step and a start of October 1 Y-1, the earliest row is deleted and the start
    ''' becomes January 1 Y.
    ''' </summary>
    Private Sub DelAddPeriod(ByVal atBegin As Boolean)
        Dim _ProceedingStepFA As Integer = (comboStep.SelectedIndex + 1) * 3
        Dim _date_add As Date
        ' The default DataView state shows only current rows, so rows already deleted are never
        ' picked a second time.
        Dim _FinanalizDataNbView As DataView = New DataView(_finanalizDataDs.FinanalizDataNb)
        If atBegin Then
            _date_add = FindPeriodEnd(Date.Parse(Me.mtbDateStart.Text)).AddMonths(_ProceedingStepFA)
            _FinanalizDataNbView.Sort = "date_pick ASC"
        Else
            _date_add = FindPeriodEnd(Date.Parse(Me.mtbDateFinish.Text)).AddMonths(-_ProceedingStepFA)
            _FinanalizDataNbView.Sort = "date_pick DESC"
        End If
        If _FinanalizDataNbView.Count > 0 Then
            ' Index 0 is the earliest row under the ascending sort and the latest under the
            ' descending one. A row added in this session disappears outright, while a loaded row
            ' stays marked deleted until the data set is written.
            _FinanalizDataNbView.Delete(0)
        End If
        If _finanalizDs.Finanaliz.Count > 0 Then
            If atBegin Then
                _finanalizDs.Finanaliz(0).date_start = _date_add
                Me.mtbDateStart.Text = _date_add.ToShortDateString
            Else
                _finanalizDs.Finanaliz(0).date_finish = _date_add
                Me.mtbDateFinish.Text = _date_add.ToShortDateString
            End If
        End If
        DisableButtonEdit()
        UpdatePeriodList()
    End Sub

    ''' <summary>
    ''' Zeroes each listed value column of a new data row so that none of them starts out empty.
    ''' </summary>
    Private Sub NewParametrs(ByRef _FinanalizDataNb As FInanalizDataNbDS.FinanalizDataNbRow)
        _FinanalizDataNb("b1110") = 0.0
        _FinanalizDataNb("b1120") = 0.0
        _FinanalizDataNb("b1130") = 0.0
        _FinanalizDataNb("b1140") = 0.0
        _FinanalizDataNb("b1150") = 0.0
        _FinanalizDataNb("b1160") = 0.0
        _FinanalizDataNb("b1170") = 0.0
        _FinanalizDataNb("b1180") = 0.0
        _FinanalizDataNb("b1190") = 0.0
        _FinanalizDataNb("b1100") = 0.0
        _FinanalizDataNb("b1210") = 0.0
        _FinanalizDataNb("b1220") = 0.0
        _FinanalizDataNb("b1230") = 0.0
        _FinanalizDataNb("b1240") = 0.0
        _FinanalizDataNb("b1250") = 0.0
        _FinanalizDataNb("b1260") = 0.0
        _FinanalizDataNb("b1200") = 0.0
        _FinanalizDataNb("b1600") = 0.0
        _FinanalizDataNb("b1310") = 0.0
        _FinanalizDataNb("b1320") = 0.0
        _FinanalizDataNb("b1340") = 0.0
        _FinanalizDataNb("b1350") = 0.0
        _FinanalizDataNb("b1360") = 0.0
        _FinanalizDataNb("b1370") = 0.0
        _FinanalizDataNb("b1300") = 0.0
        _FinanalizDataNb("b1410") = 0.0
        _FinanalizDataNb("b1420") = 0.0
        _FinanalizDataNb("b1430") = 0.0
        _FinanalizDataNb("b1450") = 0.0
        _FinanalizDataNb("b1400") = 0.0
        _FinanalizDataNb("b1510") = 0.0
        _FinanalizDataNb("b1520") = 0.0
        _FinanalizDataNb("b1530") = 0.0
        _FinanalizDataNb("b1540") = 0.0
        _FinanalizDataNb("b1550") = 0.0
        _FinanalizDataNb("b1500") = 0.0
        _FinanalizDataNb("b1700") = 0.0
        _FinanalizDataNb("b2110") = 0.0
        _FinanalizDataNb("b2120") = 0.0
        _FinanalizDataNb("b2100") = 0.0
        _FinanalizDataNb("b2210") = 0.0
        _FinanalizDataNb("b2220") = 0.0
        _FinanalizDataNb("b2200") = 0.0
        _FinanalizDataNb("b2310") = 0.0
        _FinanalizDataNb("b2320") = 0.0
        _FinanalizDataNb("b2330") = 0.0
        _FinanalizDataNb("b2340") = 0.0
        _FinanalizDataNb("b2350") = 0.0
        _FinanalizDataNb("b2300") = 0.0
        _FinanalizDataNb("b2410") = 0.0
        _FinanalizDataNb("b2421") = 0.0
        _FinanalizDataNb("b2430") = 0.0
        _FinanalizDataNb("b2450") = 0.0
        _FinanalizDataNb("b2460") = 0.0
        _FinanalizDataNb("b2400") = 0.0
        _FinanalizDataNb("b2510") = 0.0
        _FinanalizDataNb("b2520") = 0.0
        _FinanalizDataNb("b2500") = 0.0
        _FinanalizDataNb("b2900") = 0.0
        _FinanalizDataNb("b2910") = 0.0
    End Sub

    Private Sub pbQuest_Click(sender As Object, e As EventArgs) Handles pbQuest.Click
        ' Shows the help text on click for 10000 ms (ten seconds), in addition to the hover
        ' tooltip set in Load.
        tipHelp.Show(tipHelp.GetToolTip(pbQuest), pbQuest, 10000)
    End Sub

    ''' <summary>
    ''' Applies to the three date boxes. When a box shows nothing but its mask separators, the caret
    ''' is moved to the start. BeginInvoke delays the selection until the control has finished its
    ''' own click or focus handling, which would otherwise place the caret elsewhere.
    ''' </summary>
    Private Sub mtbDateStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateCreated.Enter, mtbDateCreated.Click, mtbDateStart.Enter, mtbDateStart.Click, mtbDateFinish.Enter, mtbDateFinish.Click
        Dim _sender = TryCast(sender, Windows.Forms.MaskedTextBox)
        If _sender IsNot Nothing Then
            If _sender.Text = "  .  ." Then
                Me.BeginInvoke(New MethodInvoker(Sub() _sender.Select(0, 0)))
            End If
        End If
    End Sub

End Class
End Namespace
