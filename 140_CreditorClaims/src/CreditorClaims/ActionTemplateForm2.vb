' Dialog for creating or editing one action template row. Load either builds a fresh ActionDS row,
' when the action id is empty, or loads the existing row and fills the controls. It then fills the
' period-base combo, whose preselection depends on _deadline having been derived from the loaded
' row first. Every edit of a tracked control reruns ValidateForm, which toggles which inputs are
' enabled and decides whether OK is enabled. On OK the controls are written back into the same
' row, after an optional enterprise permission check, and the row is created or updated through
' ActionBO. The deadline kind travels as a DBCommon.Deadline value in _deadline; GetPeriodText
' derives it from the row's from_date and preposition_of_time columns, and SetDeadline converts it
' back.
Option Strict Off
Option Explicit On
Imports GARTARO.Domain
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.WinVersion
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class ActionTemplateForm2

    ''' <summary>
    ''' Runs the designer setup and reports a screen view under the form's Text as it stands at
    ''' construction, which is the designer caption rather than the title Load sets later.
    ''' </summary>
    Public Sub New()
        MyBase.New
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' An actionId of Guid.Empty makes Load treat the dialog as a new template; isProcedure decides
    ''' whether OK looks up and stores manproc_id for the manager procedure.
    ''' </summary>
    Public Sub New(ByVal managerId As Guid, ByVal managerProcedureId As Guid, ByVal procedureId As Guid, ByVal actionId As Guid, Optional ByVal isProcedure As Boolean = True)

        Me.New()

        Me._managerId = managerId
        Me._managerProcedureId = managerProcedureId
        Me._procedureId = procedureId
        Me._actionId = actionId
        Me._isProcedure = isProcedure
    End Sub

    ' Идентификатор текущего арбитражного управляющего.
    Dim _managerId As Guid
    ' Идентификатор текущей процедуры у текущего арбитражного управляющего.
    Dim _managerProcedureId As Guid
    ' Идентификатор типовой процедуры.
    Dim _procedureId As Guid
    ' Идентификатор мероприятия (шаблона мероприятия).
    Dim _actionId As Guid

    ''' <summary>
    ''' Holds a single Action row at index 0, either freshly added in Load or returned by
    ''' ActionBO.GetById; the controls read from that row and btnOk_Click writes back into it.
    ''' </summary>
    Dim _actionData As ActionDS

    Dim _isNew As Boolean
    ''' <summary>
    ''' Deadline kind as a DBCommon.Deadline value cast to Integer; -1 means none chosen, which
    ''' leaves the combo unselected and makes SetDeadline write nothing.
    ''' </summary>
    Dim _deadline As Integer = -1
    ' Признак типовой процедуры.
    Dim _isProcedure As Boolean

    'КОСТЫЛЬ
    Dim _isVista As Boolean = False

#Region " Обработчики событий контролов "

    Private Sub ActionTemplateForm2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RestoreWindowSize()
        ' Computed here rather than in the constructor, so the parameterless constructor also
        ' yields a new-template dialog, since its action id stays Guid.Empty.
        _isNew = _actionId = System.Guid.Empty
        Try
            Me.tabProps.Visible = True
            If _isNew Then
                Text = "Свойства шаблона мероприятия — " &
                       "Новый шаблон мероприятия"
                _actionData = New ActionDS
                Dim dr As ActionDS.ActionRow = ActionBO.NewContactRow(_actionData)
                _actionData.Action.AddActionRow(dr)
                ' A new template has no saved id yet, so the documents tab is removed rather than
                ' bound.
                tabProps.TabPages.Remove(TabDocument)
                Me.tabProps.SelectedTab = tabGeneral
            Else
                LoadAction()
            End If
            ' Must follow LoadAction, because GetPeriodText sets _deadline there and
            ' FillDeadlineList uses it to preselect the combo; for a new template _deadline stays
            ' -1 and nothing is selected.
            FillDeadlineList()
            txtPeriod.Enabled = rbDate.Checked
            cmbDocs.Enabled = rbDate.Checked

            ' Set before the final ValidateForm call, since that call uses it to show or hide
            ' pvDocs; any validation triggered earlier by text changes during LoadAction ran with
            ' it still False.
            _isVista = WinVersion.GetWindowsVersion() = WindowVersion.Vista
            pvDocs.ValidMessage = "Поле не может быть пустым"
            Me.btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' When the form is shown with ShowDialog, assigning DialogResult closes it, so a
            ' failed load ends the dialog as cancelled.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    Private Sub RestoreWindowSize()
        Width = Settings.Instance.AActionTplWindowWidth
        Height = Settings.Instance.AActionTplWindowHeight
    End Sub

    ''' <summary>
    ''' Takes row 0 of the data returned by GetById as the template being edited, so that data must
    ''' hold at least one Action row.
    ''' </summary>
    Private Sub LoadAction()
        _actionData = ActionBO.GetById(_actionId)

        Dim row As ActionDS.ActionRow = _actionData.Action(0)

        Text = "Свойства шаблона мероприятия — " & row.name
        Me.txtName.Text = StringDBValue(row, "name", DBTypeEnum.[String])
        Me.txtDescription.Text = StringDBValue(row, "description", DBTypeEnum.[String])
        Me.txtPriority.Text = StringDBValue(row, "priority", DBTypeEnum.[String])
        Me.txtRecommendations.Text = StringDBValue(row, "recommendations", DBTypeEnum.[String])
        Me.txtPeriod.Text = GetPeriodText(row)
        ' The deadline column is a mode code: 0 means no deadline, 1 a period counted from a base
        ' date, and 2 a free-text description; btnOk_Click writes the same codes back.
        Me.rbNotDefine.Checked = row.deadline = 0
        Me.rbDate.Checked = row.deadline = 1
        Me.rbManual.Checked = row.deadline = 2

        ' The description box is filled only in manual mode, though OK later saves whatever the
        ' box holds in every mode.
        If rbManual.Checked Then
            Me.txtDeadline_Desc.Text = row.deadline_desc
        End If

        ' Список документов для мероприятия.
        DocumentsList.SetContext(_managerProcedureId, _actionId, True)
    End Sub

    ''' <summary>
    ''' Returns skip_days as text and, as a side effect, sets _deadline from from_date. For example,
    ''' from_date "assembly_date" with preposition_of_time "За" gives BeforeMeeting, while the same
    ''' date with any other preposition gives AfterMeeting. A from_date outside the listed codes
    ''' leaves _deadline unchanged, and a null or empty from_date yields an empty period.
    ''' </summary>
    Private Function GetPeriodText(ByVal Action As ActionDS.ActionRow) As String
        ' Преобразовать часть текста с информацией о сроке мероприятия 
        ' из строки таблицы Action в строку, читаемую пользователем.

        Dim TBL_Action As String
        If Not Action.Isfrom_dateNull AndAlso
           Not String.IsNullOrEmpty(Action.from_date) Then
            ' Установить период проведения мероприятия к дате собрания кредиторов,
            ' если указанное мероприятие привязано к дате собрания кредиторов.
            Select Case Action.from_date
                Case "assembly_date"
                    _deadline = CInt(IIf(Action.preposition_of_time =
                                 "За", DBCommon.Deadline.BeforeMeeting, DBCommon.Deadline.AfterMeeting))
                Case "procedure_start"
                    _deadline = DBCommon.Deadline.StartOfProcedure
                Case "procedure_finish"
                    _deadline = DBCommon.Deadline.EndOfProcedure
                Case "publication_date"
                    _deadline = DBCommon.Deadline.PublicationDate
                Case "assigned_manager_date"
                    _deadline = DBCommon.Deadline.ManagerAssigned
                Case "next_session_date"
                    _deadline = DBCommon.Deadline.NextSessionDate
            End Select
            TBL_Action = Action.skip_days.ToString
        Else
            TBL_Action = String.Empty
        End If
        Return TBL_Action
    End Function

    ''' <summary>
    ''' Besides validating, it enables the period, base and description inputs to match the chosen
    ''' radio button, so it runs on load and on every tracked change.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        ' Проверка правильности заполнения полей формы.

        Dim context As New ValidationContext(tipValidation)
        context.ValidateRequired(txtName, -1, False)
        context.ValidateRequired(txtPriority, -1, False)
        context.ValidateInteger(txtPriority, 1, Integer.MaxValue)
        txtPeriod.Enabled = rbDate.Checked
        cmbDocs.Enabled = rbDate.Checked
        txtDeadline_Desc.Enabled = rbManual.Checked
        pvDocs.Visible = _isVista AndAlso rbDate.Checked

        If rbDate.Checked Then
            context.ValidateRequired(txtPeriod, -1, False)
            ' The period must be a whole number from 1 through 365; for example, "400" or "0"
            ' leaves the form invalid and OK disabled.
            context.ValidateInteger(txtPeriod, 1, 365)
            context.ValidateRequired(cmbDocs, -1, False)
            ' cmbDocs is checked twice; the second result drives the pvDocs marker, which is
            ' visible only when _isVista is set and date mode is on.
            pvDocs.ControlValidate(context.ValidateRequired(cmbDocs, -1, False))
        Else
            ' Outside date mode these inputs are marked valid, so a leftover empty or invalid
            ' value does not block OK.
            context.MarkValid(txtPeriod)
            context.MarkValid(cmbDocs)
            pvDocs.ControlValidate(True)
        End If

        If rbManual.Checked Then
            context.ValidateRequired(Me.txtDeadline_Desc, -1, False)
        Else
            context.MarkValid(Me.txtDeadline_Desc)
        End If

        Return context.Validated
    End Function

    ''' <summary>
    ''' Every tracked input recomputes OK enablement; cmbDocs.SelectedIndexChanged is also handled
    ''' by cmbDocs_SelectedIndexChanged, which stores the chosen kind.
    ''' </summary>
    Private Sub Control_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPeriod.TextChanged, cmbDocs.SelectedIndexChanged, rbDate.CheckedChanged, txtPriority.TextChanged, txtName.TextChanged, rbManual.CheckedChanged, txtDeadline_Desc.TextChanged
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim row As ActionDS.ActionRow = _actionData.Action(0)
        ' These fields are set before the permission check, so a refused or failed check leaves
        ' them changed in _actionData even though nothing is saved.
        row.custom = True
        ' procedure_id receives the manager procedure id, not the procedureId passed to the
        ' constructor.
        row.procedure_id = _managerProcedureId
        row.manager_id = _managerId

        ' manproc_id is filled only in procedure mode, by looking up the manager procedure row;
        ' otherwise the row keeps its existing manproc_id, and the permission check below uses
        ' that value.
        If _isProcedure Then
            Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow
            managerProcedure = ManagerProcedureBO.GetById(_managerId,
                                             _managerProcedureId,
                                             _procedureId).ManagerProcedure(0)

            row.manproc_id = managerProcedure.manproc_id
        End If

        ' Проверка прав на управление сущностью. 
        Try
            ' Rights are checked only in enterprise mode: Create for a new template and Update for
            ' an existing one, both against the project group of the row's manproc_id.
            If Common.g_IsEnterprise Then
                Dim hasPermission = False
                Dim projectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.
                    GetByManProcId(row.manproc_id)
                If _isNew Then 'Add
                    hasPermission = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                        WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else 'Update
                    hasPermission = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                        WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                End If
                If Not hasPermission Then
                    MessageBox.Show(GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' Any error during the check shows the error and aborts the save.
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        ' Сохранение мероприятия.

        If rbDate.Checked Then
            row.deadline = 1
        ElseIf rbManual.Checked Then
            row.deadline = 2
        Else
            row.deadline = 0
        End If

        ' The period base and skip_days are written only in date mode; in other modes the previous
        ' from_date, preposition_of_time and skip_days stay in the row.
        If rbDate.Checked Then
            SetDeadline(row, _deadline)
            SetDbValue(row, "skip_days", txtPeriod.Text, DBTypeEnum.[Integer])
        End If

        SetDbValue(row, "name", txtName.Text.Trim, DBTypeEnum.[String])
        SetDbValue(row, "description", txtDescription.Text.Trim, DBTypeEnum.[String])
        SetDbValue(row, "priority", txtPriority.Text, DBTypeEnum.[Integer])
        SetDbValue(row, "recommendations", txtRecommendations.Text.Trim, DBTypeEnum.[String])
        ' deadline_desc is saved from the box in every mode, not only in manual mode.
        SetDbValue(row, "deadline_desc", txtDeadline_Desc.Text.Trim, DBTypeEnum.[String])

        If _isNew Then
            ActionBO.Create(_actionData)
        Else
            ActionBO.Update(_actionData)
        End If
    End Sub

    ''' <summary>
    ''' Inverse of GetPeriodText: writes from_date as the code of a DeadlineDates member, together
    ''' with a matching preposition. Both meeting kinds share assembly_date and differ only by
    ''' preposition, which is how GetPeriodText tells them apart on reload. Any other value,
    ''' including -1, writes nothing.
    ''' </summary>
    Private Sub SetDeadline(ByRef Action As ActionDS.ActionRow,
                    ByVal deadlineKind As DBCommon.Deadline)
        ' Задать срок выполнения мероприятия по указанным внутренним данным.

        Select Case deadlineKind
            Case DBCommon.Deadline.AfterMeeting
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.assembly_date), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "Не позднее", DBTypeEnum.[String])
                Exit Sub
            Case DBCommon.Deadline.BeforeMeeting
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.assembly_date), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "За", DBTypeEnum.[String])
                Exit Sub
            ' End of procedure and next session date use "За", while start, publication and
            ' manager assignment use "В течение"; GetPeriodText ignores the preposition for these
            ' kinds, so only from_date decides the kind on reload.
            Case DBCommon.Deadline.EndOfProcedure
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.procedure_finish), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "За", DBTypeEnum.[String])
                Exit Sub
            Case DBCommon.Deadline.StartOfProcedure
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.procedure_start), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "В течение", DBTypeEnum.[String])
                Exit Sub
            Case DBCommon.Deadline.PublicationDate
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.publication_date), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "В течение", DBTypeEnum.[String])
                Exit Sub
            Case DBCommon.Deadline.ManagerAssigned
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.assigned_manager_date), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "В течение", DBTypeEnum.[String])
                Exit Sub
            Case DBCommon.Deadline.NextSessionDate
                SetDbValue(Action, "from_date",
                    CodeAndDescriptionAttribute.GetCode(
                        DeadlineDates.next_session_date), DBTypeEnum.[String])
                SetDbValue(Action, "preposition_of_time",
                    "За", DBTypeEnum.[String])
                Exit Sub
        End Select
    End Sub

    Private Sub cmbDocs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDocs.SelectedIndexChanged
        ' The combo Id is taken directly as a DBCommon.Deadline value, so the item Ids in
        ' FillDeadlineList must equal that enum's numeric values for SetDeadline to pick the
        ' matching branch.
        _deadline = CInt(CType(cmbDocs.SelectedItem, GroupItem).Id)
    End Sub

    ''' <summary>
    ''' Counterpart to RestoreWindowSize; the size is stored on every close, including a cancelled
    ''' one.
    ''' </summary>
    Private Sub ActionTemplateForm2_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        Settings.Instance.AActionTplWindowHeight = Height
        Settings.Instance.AActionTplWindowWidth = Width
    End Sub

    Private Sub FillDeadlineList()
        ' Наполнить комбо-бокс "Добавить в течение".
        Me.cmbDocs.Items.Clear()
        Dim selectedIndex As Integer = -1
        ' Ids run from 0 to 6 in list order, which the loop below relies on when it uses an Id as
        ' the list index.
        Me.cmbDocs.Items.Add(New GroupItem(0L, "с момента проведения собрания кредиторов"))
        Me.cmbDocs.Items.Add(New GroupItem(1L, "до проведения собрания кредиторов"))
        Me.cmbDocs.Items.Add(New GroupItem(2L, "до даты окончания процедуры"))
        Me.cmbDocs.Items.Add(New GroupItem(3L, "с момента начала процедуры"))
        Me.cmbDocs.Items.Add(New GroupItem(4L, "с момента публикации"))
        Me.cmbDocs.Items.Add(New GroupItem(5L, "с момента утверждения арбитражного управляющего"))
        Me.cmbDocs.Items.Add(New GroupItem(6L, "до даты следующего судебного заседания"))

        ' Finds the item whose Id equals _deadline and uses that Id as the index; for example,
        ' _deadline 4 selects the fifth entry. If no Id matches, the index stays -1 and the combo
        ' is left empty.
        For Each item As GroupItem In Me.cmbDocs.Items
            If item.Id = _deadline Then
                selectedIndex = CInt(item.Id)
            End If
        Next

        Me.cmbDocs.SelectedIndex = selectedIndex
    End Sub

#End Region

End Class
End Namespace
