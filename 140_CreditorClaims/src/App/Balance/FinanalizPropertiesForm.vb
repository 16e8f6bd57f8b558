' Edits one financial analysis that belongs to a manager procedure, and generates Word documents
' from it. The constructor finds the manager, procedure and debtor ids and loads the results
' control. Load then works in one of two modes: when FinanalizID is empty it builds a new row with
' defaults, otherwise it reads the stored row and its per-date data rows. GetCount splits the date
' span into step-sized periods, filling _periodDates and lstPeriods; it runs on every validation
' and after each period add or delete. btnOk writes the controls back to the row and creates or
' updates it, while the generator buttons pass the ids to a generator and either store or open its
' Word output.
Imports OBVEVO.Data
Imports OBVEVO.Data.ManagerProcedureDS
Imports System.Windows.Forms
Imports OBVEVO.Reports
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace App.Balance
Public Class FinanalizPropertiesForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Guid.Empty means the analysis is not saved yet (see IsNew). btnOk replaces it with the id
    ''' returned by Create, so every later pass through the form takes the update path.
    ''' </summary>
    Public Property FinanalizID() As Guid = Guid.Empty
    ''' <summary>
    ''' Key for every load, store and permission lookup in this form; the constructor fills it from
    ''' its ProjectID argument.
    ''' </summary>
    Protected _manProcId As Guid = Guid.Empty
    Protected _managerId As Guid = Guid.Empty
    Protected _procedureId As Guid = Guid.Empty
    Protected _debtorId As Guid = Guid.Empty
    Protected _contextId As Guid = Guid.Empty
    ''' <summary>
    ''' Holds a single Finanaliz row, which btnOk writes back. Load creates it in new mode;
    ''' cbActive_Update reads it in edit mode.
    ''' </summary>
    Protected _finanalizData As FinanalizDS
    ''' <summary>
    ''' Period boundaries. In new mode these are the start of each period followed by the finish
    ''' date, and they are handed to Create. In edit mode they are the distinct date_pick values in
    ''' ascending order.
    ''' </summary>
    Protected _periodDates As ArrayList = New ArrayList
    ''' <summary>
    ''' Saved to the autocompute column. It is False for a new analysis; in edit mode it is loaded
    ''' from the row and written back unchanged.
    ''' </summary>
    Private bSelfModification As Boolean = False
    ''' <summary>
    ''' Per-date data rows, each with a date_pick and balance columns. AddPeriod and DelPeriod edit
    ''' them in memory, and btnOk saves them only when they have changes.
    ''' </summary>
    Private m_finAnalizData As FInanalizDataNbDS
    Public PropsTable As InternalDS.PropsDataTable
    ''' <summary>
    ''' Set only in enterprise mode; it is the group passed to every permission check.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _results As OBVEVO.Domain.FA.Результаты


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent, so the screen name is the designer title; Load changes
        ' Me.Text later.
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub


    Public Sub New(ByVal FinanalizID As Guid, ByVal ProjectID As Guid, ByVal ManProcID As Guid)
        Me.New()

        Me.FinanalizID = FinanalizID

        ' ProjectID goes into _manProcId and ManProcID into _contextId; every lookup below uses
        ' _manProcId.
        Me._manProcId = ProjectID
        Me._contextId = ManProcID

        ' Indexing with (0) requires the lookup to return at least one row; otherwise the
        ' constructor throws.
        Dim mpr = BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        Me._managerId = mpr.manager_id
        Me._procedureId = mpr.procedure_id
        Me._debtorId = mpr.deptor_id

        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If

        ' The handler is attached before LoadFrom. From then on, each change raised by the control
        ' is stored immediately, independent of the OK button.
        AddHandler ResultsOfFAUserControl.OnChange, AddressOf OnResultsChanged
        ResultsOfFAUserControl.LoadFrom(GARTARO.Data.CS.FA.BO.Storage.ReadForManProcId(DB.g_Connection, _manProcId))

    End Sub

    Public Sub OnResultsChanged(ByVal report As OBVEVO.Domain.FA.Результаты)
        ' Stores the whole report under the procedure id and then sends a datamart statistic.
        ' Nothing is buffered for btnOk.
        GARTARO.Data.CS.FA.BO.Storage.StoreForManProcId(DB.g_Connection, _manProcId, report)
        Global.Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, Global.Interop.Datamart.DMStatisticSections.FormResultsOfFASave, Nothing)
    End Sub

    Private ReadOnly Property IsNew As Boolean
        Get
            Return (FinanalizID = Guid.Empty)
        End Get
    End Property

    Private Sub FinanalizPropertiesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pbQuest.Image = IconList.GetImage("quest_black.png")

        tipHelp.SetToolTip(pbQuest, "Данные используются в документе ""План внешнего управления"". Указывается ставка, актуальная на сегодняшний день.")

        Try
            ' Loaded before the branch, so both modes have a data table for UpdateButtons and
            ' GetCount. In new mode it is queried with Guid.Empty.
            m_finAnalizData = BO.FA.FinanalizDataBO.GetList(FinanalizID)

            If IsNew Then
                Me.Text = "Свойства финанализа — Новый Финансовый анализ"

                _finanalizData = New FinanalizDS

                Dim row As FinanalizDS.FinanalizRow = BO.FA.FinanalizBO.NewFinanalizRow(_finanalizData)

                _finanalizData.Finanaliz.AddFinanalizRow(row)

                ' The default name is numbered from the count of analyses already stored for the
                ' procedure; for example, two existing analyses give "Финанализ №3".
                Me.txtName.Text = "Финанализ №" & (BO.FA.FinanalizBO.GetList(_manProcId).Finanaliz.Count + 1).ToString

                cbActive_Click()
            Else
                cbActive_Update()
                txtName.Select()
            End If

            ' Validation also runs GetCount, so the period list is filled before the form is
            ' shown.
            btnOk.Enabled = Validation()

            txtName.Select()

            UpdateHideTab()

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Setting Cancel makes a modal dialog close as soon as it finishes loading.
            Me.DialogResult = DialogResult.Cancel
        End Try
    End Sub

    Private Sub UpdateHideTab()
        ' The results tab stays only when the procedure's parent definition is one of the two
        ' observation types. The Contains check lets the removal run safely whether or not the tab
        ' was already removed.
        Dim procDefinationId As Guid = BO.ManagerProcedureBO.DefineParentId(_procedureId)

        If Not (procDefinationId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) OrElse procDefinationId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) Then
            If TabControl1.Contains(Me.tabResults) Then
                TabControl1.Controls.Remove(Me.tabResults)
            End If
        End If
    End Sub

    ' режим редактирования нового  финанализа
    Private Sub cbActive_Click()
        ' Defaults for a new analysis. Step index 3 gives (3+1)*3 = 12 months in GetCount. The
        ' span runs from 1 January three years back to 31 December of last year; in 2024 that is
        ' 01.01.2021 to 31.12.2023.
        mtbDateCreated.Text = Date.Now.ToString("d")
        txtRefinancingRate.Text = "8"
        comboStep.SelectedIndex = 3
        cbActive.Checked = True
        cbUnit.SelectedIndex = 0

        Dim dateStart As New DateTime(Date.Now.Year - 3, 1, 1)
        mtbDateStart.Text = dateStart.ToString("d")

        Dim dateFinish As New DateTime(Date.Now.Year - 1, 12, 31)
        mtbDateFinish.Text = dateFinish.ToString("d")

        ' Generation and the period add/delete buttons are hidden because a new analysis has no
        ' stored data rows yet.
        btnGenerate.Enabled = False
        grpGenerate.Enabled = False
        grpGenerate.Visible = False

        btnAddPeriodBegin.Visible = False
        btnAddPeriodEnd.Visible = False
        btnDelPeriodBegin.Visible = False
        btnDelPeriodEnd.Visible = False

        bSelfModification = False

    End Sub

    'режим редактирования и просмотра финанализа 
    Private Sub cbActive_Update()
        ' Reloads the row by id; the (0) index requires the id to exist.
        _finanalizData = BO.FA.FinanalizBO.GetById(Me.FinanalizID)
        Dim row As FinanalizDS.FinanalizRow = _finanalizData.Finanaliz(0)

        Dim reestr As FinanalizDS.FinanalizDataTable = _finanalizData.Finanaliz

        Me.txtName.Text = DBCommon.StringDBValue(row, "name", DBCommon.DBTypeEnum.String)
        ' The rate is stored as a fraction and shown as a percent: 0.0825 is displayed as 8.25.
        ' btnOk reverses this.
        txtRefinancingRate.Text = CStr(100 * DBCommon.DoubleDBValue(row, "refinancing_rate", 0))
        Me.mtbDateCreated.Text = Util.GetDate(DBCommon.DateDBValue(row, "date_created"), Util.DateFormat.NumberMonthYear)
        Me.mtbDateStart.Text = Util.GetDate(DBCommon.DateDBValue(row, "date_start"), Util.DateFormat.NumberMonthYear)
        Me.mtbDateFinish.Text = Util.GetDate(DBCommon.DateDBValue(row, "date_finish"), Util.DateFormat.NumberMonthYear)

        ' The step is stored as the combo index itself, not as a number of months.
        Me.comboStep.SelectedIndex = DBCommon.IntDBValue(row, "step", 0)

        Me.cbUnit.Text = DBCommon.StringDBValue(row, "unit", DBCommon.DBTypeEnum.String)
        cbActive.Checked = DBCommon.BoolDBValue(row, "active")
        Me.bSelfModification = DBCommon.BoolDBValue(row, "autocompute")

        Me.Text = "Свойства финанализа — " + Me.txtName.Text

        'Неактивно изменение даты начала и конца периода, шага для генерации
        Me.mtbDateStart.Enabled = False
        Me.mtbDateFinish.Enabled = False
        Me.comboStep.Enabled = False
        Me.DatePicker2.Enabled = False
        Me.DatePicker3.Enabled = False

        UpdateButtons()

    End Sub

    Private Sub UpdateButtons()
        Dim canRemove As Boolean

        ' Counts rows that are not deleted. Removing a boundary is allowed only with at least
        ' three, so at least two dates, and thus one period, remain after deletion.
        canRemove = Me.m_finAnalizData.FinanalizDataNb.GetChanges(DataRowState.Unchanged Or DataRowState.Added Or DataRowState.Modified).Rows.Count >= 3

        btnDelPeriodBegin.Enabled = canRemove
        btnDelPeriodEnd.Enabled = canRemove
    End Sub

    Private Function Validation() As Boolean
        With New Validation.ValidationContext(Me.tipValidation)
            .ValidateRequired(mtbDateCreated)
            .ValidateRequired(mtbDateStart)
            .ValidateRequired(mtbDateFinish)

            .ValidateDate(mtbDateCreated, False)
            .ValidateDate(mtbDateStart, False)
            .ValidateDate(mtbDateFinish, False)

            ' GetCount parses the date texts, so it runs only after the required and date checks
            ' pass.
            If .Validated Then
                Dim periodsCount As Integer = GetCount()
                If periodsCount > 0 Then
                    Me.txtPeriodCount.Text = periodsCount.ToString
                Else
                    Me.txtPeriodCount.Text = String.Empty
                    ' Both 0 (span shorter than one step) and -1 (start after finish) land here.
                    ' The method returns at once and skips the remaining checks.
                    .MarkError(mtbDateFinish, "Указанный период слишком мал.")
                    Return False
                End If
            Else
                Me.lstPeriods.Items.Clear()
            End If

            .ValidateRequired(txtName, True, False)
            .ValidateRequired(comboStep, True, False)


            .ValidateRequired(txtRefinancingRate, True, False)
            .ValidatePercent(txtRefinancingRate)

            .ValidateRequired(Me.cbUnit, True, False)

            Return .Validated
        End With
    End Function

    ''' <summary>
    ''' One handler covers every input field: each edit revalidates the whole form and enables or
    ''' disables OK and the three generator buttons together.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged, mtbDateCreated.TextChanged, mtbDateStart.TextChanged, mtbDateFinish.TextChanged, comboStep.SelectedIndexChanged, _
        txtRefinancingRate.TextChanged, cbUnit.SelectedValueChanged
        Dim enabling As Boolean = Validation()
        Me.btnOk.Enabled = enabling

        Me.btnGenerate.Enabled = enabling
        Me.btnGenerateFictBankrupt.Enabled = enabling
        Me.btnGenerateVUPlan.Enabled = enabling

    End Sub

    Private Function GetBeginOfPeriod(ByVal dt As DateTime) As DateTime
        ' Snaps a date to the nearest quarter start by day of year. Below 45 gives 1 Jan; 45–135
        ' gives 1 Apr; 136–226 gives 1 Jul; 227–320 gives 1 Oct; above 320 gives 1 Jan of the next
        ' year. For example, 15 Nov (day 319) snaps to 1 Oct, while 20 Nov (day 324) and 31 Dec
        ' snap to next 1 Jan.
        If dt.DayOfYear < 45 Or dt.DayOfYear > 320 Then
            If dt.DayOfYear > 320 Then
                dt = dt.AddYears(1)
            End If
            Return DateSerial(dt.Year, 1, 1)
        ElseIf (dt.DayOfYear >= 45) And dt.DayOfYear < 136 Then
            Return DateSerial(dt.Year, 4, 1)
        ElseIf (dt.DayOfYear >= 136) And dt.DayOfYear < 227 Then
            Return DateSerial(dt.Year, 7, 1)
        Else
            Return DateSerial(dt.Year, 10, 1)
        End If
    End Function

    ' Функция проверяет на возможность создании периода и создаёи признак, разбит ли основной период на подпериоды.
    Private Function GetCount() As Integer

        ' Новый отчет, будем проверять возможность разбить период на шаги
        If Me.IsNew Then
            Dim dateStart As DateTime = DateTime.Parse(mtbDateStart.Text)
            Dim dateFinish As DateTime = DateTime.Parse(mtbDateFinish.Text)

            Dim tmpDateStart As DateTime = GetBeginOfPeriod(dateStart)
            Dim tmpDateFinish As DateTime = GetBeginOfPeriod(dateFinish)

            ' Step in months: combo index 0, 1, 2, 3 gives 3, 6, 9, 12.
            Dim [step] As Integer = (comboStep.SelectedIndex + 1) * 3

            ' Если дата окончания раньше даты начала, то сразу возвращаем, что ничего не получиться
            If dateStart.CompareTo(dateFinish) > 0 Then
                ' Returns before clearing anything, so the previous list is left in place.
                Return -1
            End If

            ' Очищаем все поля, где может содержаться период
            Me._periodDates.Clear()
            Me.lstPeriods.Items.Clear()

            Dim count As Integer = 0

            Dim tmpDateCurrent As DateTime = tmpDateStart
            ' Whole steps are counted between the snapped dates. The first period starts at the
            ' typed start date, and a period ending exactly at the snapped finish ends at the
            ' typed finish instead. Trace for 01.01.2021–31.12.2023, step 12: snapped 01.01.2021
            ' to 01.01.2024 gives three periods, the last being 01.01.2023 — 31.12.2023.
            Do While tmpDateCurrent.AddMonths([step]).CompareTo(tmpDateFinish) <= 0
                Dim dt1 As DateTime = tmpDateCurrent
                Dim dt2 As DateTime = tmpDateCurrent.AddMonths([step])

                If dt1 = tmpDateStart Then
                    dt1 = dateStart
                End If

                If dt2 = tmpDateFinish Then
                    dt2 = dateFinish
                End If

                Me._periodDates.Add(dt1)
                Me.lstPeriods.Items.Add(dt1.ToShortDateString & " — " & dt2.ToShortDateString)

                tmpDateCurrent = tmpDateCurrent.AddMonths([step])
                count = count + 1
            Loop

            ' The finish date closes the boundary list, so there is always one more boundary than
            ' there are periods; the example above gives four.
            Me._periodDates.Add(dateFinish)

            ' Обе границы на месте и период можно создать
            Return count
        Else
            Me._periodDates.Clear()
            Me.lstPeriods.Items.Clear()

            Dim count As Integer = 0
            Dim d1 As String = ""

            ' Sorted ascending by date_pick. Each new distinct date closes a period starting at
            ' the previous one, so dates 2021, 2022 and 2023 give two periods. A repeated date
            ' adds neither a period nor a boundary.
            Dim tmpDv As New DataView(Me.m_finAnalizData.FinanalizDataNb)
            tmpDv.Sort = "date_pick ASC"

            For Each rowView As DataRowView In tmpDv
                Dim obj As FInanalizDataNbDS.FinanalizDataNbRow = CType(rowView.Row, FInanalizDataNbDS.FinanalizDataNbRow)
                If Not (obj.RowState = DataRowState.Deleted) Then
                    ' d1 is the text of the last boundary. While it is empty, the first row only
                    ' opens the first period.
                    If Not (d1 = "") Then
                        If Not (d1 = obj.date_pick.ToString("d")) Then
                            Me.lstPeriods.Items.Add(d1 & " — " & obj.date_pick.ToString("d"))
                            count = count + 1
                        End If
                    End If

                    Dim flag As Boolean = True

                    For Each date_pick_element As Date In _periodDates
                        If date_pick_element = obj.date_pick Then
                            flag = False
                        End If
                    Next

                    If flag Then
                        d1 = obj.date_pick.ToString("d")
                        Me._periodDates.Add(obj.date_pick)
                    End If
                End If
            Next

            Return count
        End If

    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' Recomputes the periods from the current fields; a span with no whole step is refused
        ' with a warning.
        If Me.GetCount() = 0 Then
            Alert.Warning(Me, "Выбранный вами период финансового анализа, с шагом " + CStr(Me.comboStep.SelectedItem) + " не содержит ни одного периода.")
        Else
            Try
                If Common.g_IsEnterprise Then
                    Dim enabling As Boolean = False
                    If Me.IsNew Then
                        ' A new analysis needs the Create right and an existing one needs Update.
                        ' DialogResult None keeps the dialog open.
                        enabling = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                    Else
                        enabling = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                    End If
                    If Not enabling Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Me.DialogResult = DialogResult.None
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Me.DialogResult = DialogResult.None
                Exit Sub
            End Try


            Me.Cursor = Cursors.WaitCursor
            Try

                Dim row As FinanalizDS.FinanalizRow = _finanalizData.Finanaliz(0)
                Dim reestr As FinanalizDS.FinanalizDataTable = _finanalizData.Finanaliz

                DBCommon.SetDbValue(row, "name", Me.txtName.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(row, "date_created", Me.mtbDateCreated.Text, DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(row, "date_start", Me.mtbDateStart.Text, DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(row, "date_finish", Me.mtbDateFinish.Text, DBCommon.DBTypeEnum.Date)

                DBCommon.SetDbValue(row, "step", Me.comboStep.SelectedIndex, DBCommon.DBTypeEnum.Integer)

                DBCommon.SetDbValue(row, "unit", Me.cbUnit.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(row, "active", Me.cbActive.Checked, DBCommon.DBTypeEnum.Boolean)
                DBCommon.SetDbValue(row, "autocompute", Me.bSelfModification, DBCommon.DBTypeEnum.Boolean)
                ' Strips a percent sign, divides by 100 and keeps four decimals; for example,
                ' "12.34%" is stored as 0.1234.
                DBCommon.SetDbValue(row, "refinancing_rate", Math.Round(CDec(txtRefinancingRate.Text.Replace("%", "")) / 100, 4), DBCommon.DBTypeEnum.Double)

                row.manproc_id = Me._manProcId

                ' UpdateActiveClear runs for the whole procedure before Create/Update, so this
                ' row's own active value is written after it.
                If row.active Then
                    BO.FA.FinanalizBO.UpdateActiveClear(Me._manProcId, False)
                End If

                If Me.IsNew Then
                    ' Create receives the boundary dates and returns the new id. The id is
                    ' assigned immediately, so IsNew is already False afterwards.
                    Me.FinanalizID = BO.FA.FinanalizBO.Create(Me._finanalizData, Me._periodDates, False)
                Else
                    BO.FA.FinanalizBO.Update(Me._finanalizData)
                End If

                ' Because of that assignment, this branch also runs right after a Create; the
                ' Count check then decides whether data rows are saved.
                If Not Me.IsNew Then
                    If m_finAnalizData.FinanalizDataNb.Count > 0 Then
                        If m_finAnalizData.HasChanges Then
                            BO.FA.FinanalizDataBO.Update(m_finAnalizData)
                        End If
                    End If
                End If


            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                ' On failure the dialog stays open with the entered values.
                Me.DialogResult = DialogResult.None
            Finally
                Me.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try


        ' отправка статистики в GA
        Dim category As String = "Финансовый анализ ЮЛ."
        Dim action As String = "Click"
        Dim label As String = "Финансовый анализ ЮЛ."
        Dim analytics As GoogleAnalytics = New GoogleAnalytics
        analytics.SendAction(category, action, label)

        ' предупреждение
        Dim generateStatus = CreditorClaims.LicenseManager.GetProcedureState(_manProcId)
        If generateStatus = CreditorClaims.ItemState.WarningState Then
            Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
        ElseIf generateStatus = CreditorClaims.ItemState.ReadOnlyState Then
            CreditorClaims.ProcedureReadonlyDialog.ShowProcedureMessageOwned(Me)
            Exit Sub
        End If

        Generate(New FAGeneratorNG(_manProcId, _managerId, _procedureId, _debtorId, FinanalizID), Settings.FINANALIZ_CODE_2)

        ' The statistic is sent after Generate returns, whether or not a document was produced.
        CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.FMSOU, Nothing)

    End Sub

    Private Sub btnGenerateFictBankrupt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerateFictBankrupt.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        ' Any step longer than three months only triggers a warning; generation still goes ahead.
        If Me.comboStep.SelectedIndex > 0 Then
            Alert.Warning(Me, "Внимание! Данный документ желательно генерировать по квартальным данным. Выбранный вами период финансового анализа, с шагом " + CStr(Me.comboStep.SelectedItem) + " может привести к некорректным результатам.")
        End If

        Generate(New FBGenerator(_manProcId, _managerId, _procedureId, _debtorId, FinanalizID), Settings.FICTBANKRUPT)
    End Sub

    Private Sub btnGenerateVUPlan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerateVUPlan.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        ' Unlike btnGenerate, no license-state check runs before this generator.
        Generate(New VUGenerator(_manProcId, _managerId, _procedureId, _debtorId, FinanalizID), Settings.VUPLAN)
    End Sub


#Region "Генерация документов"

    Private Sub Generate(ByVal generator As BaseGenerator, ByVal DefinationID As Guid)
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        Me.Cursor = Cursors.WaitCursor
        Try
            ' The pictures checkbox chooses between all images and none.
            If Me.cbWithPictures.Checked Then
                generator.ImageLevel = BaseGenerator.ImageGenerationLevel.All
            Else
                generator.ImageLevel = BaseGenerator.ImageGenerationLevel.None
            End If
            Dim ghd As New GenerationProgressHandler(generator)
            Dim saveToFileError As Boolean = False
            ' saveToFileError ends up True either when saving is unchecked or when the copy to
            ' storage fails. A failed copy also clears the checkbox.
            If Me.cbSave.Checked Then
                If Me.cbWithPictures.Checked Then
                    Dim tmp As String = generator.OutputWordDocument
                    saveToFileError = Not OBVEVO.FM.CommonFM.CopyFileToStorage(Me._managerId, Me._procedureId, Me._debtorId, DefinationID, tmp, String.Empty, "doc")
                Else
                    Dim tmp As String = generator.OutputWordDocument
                    saveToFileError = Not OBVEVO.FM.CommonFM.CopyFileToStorage(Me._managerId, Me._procedureId, Me._debtorId, DefinationID, tmp, String.Empty, "doc")
                End If
                If saveToFileError Then
                    Me.cbSave.Checked = False
                End If
            Else
                saveToFileError = True
            End If
            ' The Word document is opened only in that case. After a successful copy to storage
            ' nothing is opened here.
            If saveToFileError Then
                'Нумерация
                If BaseGenerator.IsDocWithNumbering(DefinationID) Then
                    BO.GenerationBO.GenerateFooter(Util.ConvertLongToGuid(341), _manProcId, Me._managerId, Me._procedureId, Me._debtorId, generator.SupportFolderName, False, DateTime.Now, False, False)
                End If

                ' показ
                Dim showImg As Boolean = IIf(BO.ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False)
                GeneratorUtil.OpenWordDocument(generator.OutputWordDocument, DefinationID, CreditorClaims.Launcher.Host.IsTrial, showImg)
            End If
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

#End Region

    Private Sub btnAddPeriodEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPeriodEnd.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        AddPeriod(False)
    End Sub

    Private Sub btnAddPeriodBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPeriodBegin.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        AddPeriod(True)
    End Sub

    Private Sub btnDelPeriodEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelPeriodEnd.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        DelPeriod(False)
    End Sub

    Private Sub btnDelPeriodBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelPeriodBegin.Click
        ' проверка привелегий
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        DelPeriod(True)
    End Sub

    ' обновление окна дат
    Private Overloads Sub AddPeriod(ByVal fBegin As Boolean)
        ' Step in months, with the same index-to-months rule as GetCount.
        Dim coundDays As Integer = (comboStep.SelectedIndex + 1) * 3
        'Добавление нового периода финансового анализа
        Dim dateStat As DateTime
        Dim dateFinish As DateTime
        If Not fBegin Then
            'Добавляем конец периода финансового анализа        
            dateStat = DateTime.Parse(mtbDateFinish.Text)
            ' Extending the end moves the snapped finish one step forward: 31.12.2023 with step 12
            ' snaps to 01.01.2024 and becomes 01.01.2025. Extending the start moves the snapped
            ' start one step back.
            dateFinish = GetBeginOfPeriod(dateStat).AddMonths(coundDays)
        Else
            'Добавляем начало периода финансового анализа
            dateStat = DateTime.Parse(mtbDateStart.Text)
            dateFinish = GetBeginOfPeriod(dateStat).AddMonths(-coundDays)
        End If

        'Используем функции стандартной отчетности.
        Dim newPeriodRow = BO.FA.FinanalizDataBO.NewFinanalizRow(m_finAnalizData)

        ' Every balance column is zeroed first, so the new row holds no nulls.
        Init(newPeriodRow)

        newPeriodRow.date_pick = dateFinish
        newPeriodRow.finanaliz_id = Me.FinanalizID

        Me.m_finAnalizData.FinanalizDataNb.AddFinanalizDataNbRow(newPeriodRow)

        Dim tmpDv As New DataView(Me.m_finAnalizData.FinanalizDataNb)
        tmpDv.RowFilter = "date_pick=" & Util.JetSQLDate(dateStat)
        ' A single row dated exactly at the old typed boundary is moved to its snapped date. In
        ' the example, 31.12.2023 becomes 01.01.2024, so the old period ends where the new one
        ' begins.
        If tmpDv.Count = 1 Then
            CType(tmpDv(0).Row, FInanalizDataNbDS.FinanalizDataNbRow).date_pick = GetBeginOfPeriod(dateStat)
        End If

        If _finanalizData.Finanaliz.Count > 0 Then
            Dim finRow As FinanalizDS.FinanalizRow = _finanalizData.Finanaliz(0)
            If fBegin Then
                finRow.date_start = dateFinish
                ' Changing the text also raises TextChanged, which revalidates the form.
                mtbDateStart.Text = dateFinish.ToShortDateString
            Else
                finRow.date_finish = dateFinish
                mtbDateFinish.Text = dateFinish.ToShortDateString
            End If
        End If

        UpdateButtons()

        ' Rebuilds the period list and _periodDates from the edited rows.
        GetCount()
    End Sub

    ' обновление шагов и улаление
    Private Overloads Sub DelPeriod(ByVal fBegin As Boolean)
        'Удаление предыдущего периода финансового анализа
        Dim coundDays As Integer = (comboStep.SelectedIndex + 1) * 3

        'Используем функции стандартной отчетности.
        Dim dateFinish As DateTime
        Dim finanalizDataView As New DataView(Me.m_finAnalizData.FinanalizDataNb)
        If Not fBegin Then
            'Удаляем конец периода финансового анализа
            dateFinish = GetBeginOfPeriod(DateTime.Parse(mtbDateFinish.Text)).AddMonths(-coundDays)
            finanalizDataView.Sort = "date_pick DESC"
        Else
            'Удаляем начало периода финансового анализа
            dateFinish = GetBeginOfPeriod(DateTime.Parse(mtbDateStart.Text)).AddMonths(coundDays)
            finanalizDataView.Sort = "date_pick ASC"
        End If

        If finanalizDataView.Count > 0 Then
            ' Deletes the latest row (descending sort) or the earliest row (ascending sort).
            ' DataView.Delete marks a stored row Deleted, which UpdateButtons and GetCount then
            ' ignore, and removes an Added row outright.
            finanalizDataView.Delete(0)
        End If

        If _finanalizData.Finanaliz.Count > 0 Then
            Dim finRow As FinanalizDS.FinanalizRow = _finanalizData.Finanaliz(0)
            If fBegin Then
                finRow.date_start = dateFinish
                mtbDateStart.Text = dateFinish.ToShortDateString
            Else
                finRow.date_finish = dateFinish
                mtbDateFinish.Text = dateFinish.ToShortDateString
            End If
        End If

        UpdateButtons()

        GetCount()
    End Sub

    ''' <summary>
    ''' Sets every listed balance column of a new data row to zero before it is added to the table.
    ''' </summary>
    Private Sub Init(ByRef p As FInanalizDataNbDS.FinanalizDataNbRow)
        p("b1110") = 0.0
        p("b1120") = 0.0
        p("b1130") = 0.0
        p("b1140") = 0.0
        p("b1150") = 0.0
        p("b1160") = 0.0
        p("b1170") = 0.0
        p("b1180") = 0.0
        p("b1190") = 0.0
        p("b1100") = 0.0
        p("b1210") = 0.0
        p("b1220") = 0.0
        p("b1230") = 0.0
        p("b1240") = 0.0
        p("b1250") = 0.0
        p("b1260") = 0.0
        p("b1200") = 0.0
        p("b1600") = 0.0

        p("b1310") = 0.0
        p("b1320") = 0.0
        p("b1340") = 0.0
        p("b1350") = 0.0
        p("b1360") = 0.0
        p("b1370") = 0.0
        p("b1300") = 0.0
        p("b1410") = 0.0
        p("b1420") = 0.0
        p("b1430") = 0.0
        p("b1450") = 0.0
        p("b1400") = 0.0
        p("b1510") = 0.0
        p("b1520") = 0.0
        p("b1530") = 0.0
        p("b1540") = 0.0
        p("b1550") = 0.0
        p("b1500") = 0.0
        p("b1700") = 0.0

        p("b2110") = 0.0
        p("b2120") = 0.0
        p("b2100") = 0.0

        p("b2210") = 0.0
        p("b2220") = 0.0
        p("b2200") = 0.0

        p("b2310") = 0.0
        p("b2320") = 0.0
        p("b2330") = 0.0
        p("b2340") = 0.0
        p("b2350") = 0.0
        p("b2300") = 0.0

        p("b2410") = 0.0
        p("b2421") = 0.0
        p("b2430") = 0.0
        p("b2450") = 0.0
        p("b2460") = 0.0
        p("b2400") = 0.0

        p("b2510") = 0.0
        p("b2520") = 0.0
        p("b2500") = 0.0

        p("b2900") = 0.0
        p("b2910") = 0.0
    End Sub

    Private Sub pbQuest_Click(sender As Object, e As EventArgs) Handles pbQuest.Click
        ' Shows the help text for 10000 ms, that is 10 seconds.
        Me.tipHelp.Show(Me.tipHelp.GetToolTip(Me.pbQuest), Me.pbQuest, 10000)
    End Sub

    Private Sub mtbDateFinish_Enter(sender As Object, e As EventArgs) Handles mtbDateFinish.Enter, mtbDateFinish.Click, mtbDateStart.Enter, mtbDateStart.Click, mtbDateCreated.Enter, mtbDateCreated.Click
        Dim mtb As MaskedTextBox = TryCast(sender, MaskedTextBox)

        ' "  .  ." is the mask's empty text. BeginInvoke places the caret at the start after the
        ' click has set its own caret position.
        If mtb IsNot Nothing AndAlso mtb.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() mtb.Select(0, 0)))
        End If
    End Sub
End Class
End Namespace
