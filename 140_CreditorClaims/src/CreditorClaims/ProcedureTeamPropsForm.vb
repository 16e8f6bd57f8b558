' Edits one procedure team member (an engaged specialist or organization) of a managed procedure
' and can generate the current claims that pay for that member. The form loads or creates the team
' row in _dsManProcTeam, copies it into the controls, and re-runs ValidateData on every relevant
' edit to enable or disable OK. On OK it writes the controls back into row 0, saves through
' ManagerProcedureTeamBO, and can then build one CreditorClaim per payment period plus a registry
' row inside a single transaction. Once claims exist for a saved member, several change handlers
' put the payment and term fields back to their stored values. The expected order is constructor,
' then Load (which calls LoadDataNew), then OK, which calls AddNewCurrencyClaimByManProcTeamId and
' CreateNewCurrencyClaimRow for each period.
Imports System.Text
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common.Validation.ValidationContext
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.UIBase.Lookup
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports Accounts
Imports App.ContractValidation

Namespace CreditorClaims
Public Class ProcedureTeamPropsForm
    ''' <summary>
    ''' Holds the payment type index recorded by cmbPaymentType_SelectedIndexChanged, so
    ''' cmbPaymentType_SelectionChangeCommitted can put back a rejected choice; -1 until the combo
    ''' first changes.
    ''' </summary>
    Private _indChangePaymentType As Integer = -1
    Private _manProcId As Guid
    ''' <summary>
    ''' Guid.Empty marks a record that is not saved yet (see IsNew); after a save it takes the new
    ''' row's team_id, so later claim creation links to the saved row.
    ''' </summary>
    Private _manProcTeamId As Guid

    ' Кэш данных
    Private _dsManProcTeam As ManagerProcedureTeamDS
    ''' <summary>
    ''' Set in Load from the procedure's parent (or own) procedure id. It picks which queue caption
    ''' list fills cmbQueueName and how a queue index maps to a claim queue type id.
    ''' </summary>
    Private isMonthlyPayment As Boolean = False

    ''' <summary>
    ''' The queue index stored in the row is the position in this list: 0, 1 or 2. Index 2 exists
    ''' only in this list, which is used when isMonthlyPayment is False.
    ''' </summary>
    Private sMonthlyPayerName As Object() = {"1-я оч. (суд. расходы; вознагр. АУ; иные обязат. расходы на процедуру)", "3-я оч. (оплата деятельности лиц, привлеченных АУ)", "4-я оч. (иные текущие платежи)"}
    ''' <summary>
    ''' Two-entry list used when isMonthlyPayment is True. Here index 1 is the fourth-queue caption,
    ''' which is why queue mapping code checks isMonthlyPayment together with index 1.
    ''' </summary>
    Private sMonthlyPayerNameWithoutDischarge As Object() = {"1-я оч. (суд. расходы.; вознагр. АУ; иные обязат. расходы на процедуру)", "4-я оч. (иные текущие платежи)"}

    'Переменные для создания текущих требований
    Private _dsCreditorRegistry As New CreditorRegistryDS
    ''' <summary>
    ''' Ensures the warning about changing the funding source of a member with claims is shown at
    ''' most once while the form is open; the value is still reverted each time.
    ''' </summary>
    Private _isChangingBoxNotifyDisplayed As Boolean = False
    ''' <summary>
    ''' True only while LoadDataNew fills the regularity combo, so cbRegularity_SelectedIndexChanged
    ''' does not treat loading as a user edit and revert it.
    ''' </summary>
    Private isOpened As Boolean = False
    ''' <summary>
    ''' Same role as isOpened, for the event kind combo; cleared right after LoadDataNew selects the
    ''' stored event kind.
    ''' </summary>
    Private isFuzzyEventOpened As Boolean = False
    ''' <summary>
    ''' Items for cmbInfoPayment when a numbered day is chosen. Index 0 means payment in the month
    ''' after the service month, and claim creation then shifts every period by one month.
    ''' </summary>
    Private _dateOnContractPay As Object() = {"число месяца, следующего за месяцем оказания услуг", "число месяца оказания услуг"}
    ''' <summary>
    ''' Items for cmbInfoPayment when "Последний день" is chosen; the same index meaning as
    ''' _dateOnContractPay applies.
    ''' </summary>
    Private _dealStartDateInfoText As Object() = {"месяца, следующего за месяцем оказания услуг", "месяца оказания услуг"}
    ''' <summary>
    ''' Only assigned in enterprise mode; used for the Create and Update permission checks in OK and
    ''' in the contact lookup.
    ''' </summary>
    Private ReadOnly _groupProject As Global.GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' Set to the edited dataset after a successful save, so code holding the form can read what
    ''' was stored.
    ''' </summary>
    Public _savedTeamData As ManagerProcedureTeamDS
    ''' <summary>
    ''' The user's answer to the proration question in OK. When True, the first and last monthly or
    ''' quarterly periods get a share of the salary based on the days worked.
    ''' </summary>
    Private _isDualPayment As Boolean = False
    ''' <summary>
    ''' Days worked in the first month of a monthly contract, computed in OK just before claims are
    ''' built; when start and end fall in the same month it is the whole span.
    ''' </summary>
    Private dayPaymentCount As Integer = 0
    ''' <summary>
    ''' The end date's day of month, used as the days worked in the final month. It keeps its
    ''' previous value (initially 0) when start and end share a month.
    ''' </summary>
    Private monthsPaymentDayCount As Integer = 0
    ''' <summary>
    ''' Despite its name this holds the JSON list of AdditionalContractInfo for the row's
    ''' additional_contract; an empty string means no additional agreements and selects the plain
    ''' contract text in GetContractValue.
    ''' </summary>
    Private isChangingAdditionalContract As String = String.Empty
    ''' <summary>
    ''' The stored is_create_cur_claim value, captured only when the column is not null; passed to
    ''' the agreement forms.
    ''' </summary>
    Private isNewCurrencyClaimCreatedChbxValue As Boolean = False
    ''' <summary>
    ''' Claim queue type id passed to the agreement forms. It starts at 11 and LoadDataNew changes
    ''' it from the stored queue only when claims already exist.
    ''' </summary>
    Private manProcedureTypeId As Integer = 11
    ''' <summary>
    ''' Queue wording passed to the agreement forms; LoadDataNew sets it alongside
    ''' manProcedureTypeId.
    ''' </summary>
    Private numberCur As String = " первой очереди"
    ' список категорий текущих требований (текст)
    Private listCategoryCurrentDemands As New List(Of AccountDS.AccountCategoryRow)
    ''' <summary>
    ''' Set by SetContract when the term is given by an event whose description equals
    ''' closeManProcTypeTask. It decides whether ValidateData checks the termination date against
    ''' the procedure finish date, and it is passed to the termination agreement editor.
    ''' </summary>
    Private NeedChangeCloseDate As Boolean
    Private ReadOnly closeManProcTypeTask As String = "окончание процедуры"
    ''' <summary>
    ''' Set by mtbDateOnContractPay_TextChanged; while it is False, typing a deal date in a new
    ''' record also copies it into the start date.
    ''' </summary>
    Private _isFirstCreated As Boolean = False

    Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Uses the form caption from InitializeComponent, so the analytics screen name is the
        ' caption before Load appends the member's name.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Returns Nothing before Load has filled _dsManProcTeam; otherwise it is the same row that the
    ''' rest of the form reaches as ManagerProcedureTeam(0).
    ''' </summary>
    Private ReadOnly Property GetFirstManProcTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow
        Get
            If _dsManProcTeam Is Nothing Then Return Nothing
            Return _dsManProcTeam.ManagerProcedureTeam.FirstOrDefault()
        End Get
    End Property
    Private ReadOnly Property IsNew As Boolean
        Get
            Return _manProcTeamId = Guid.Empty
        End Get
    End Property
    ''' <summary>
    ''' Passing Guid.Empty for manProcTeamId opens the form for a new member; any other id is loaded
    ''' in Load.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal manProcTeamId As Guid)
        Me.New()
        _manProcId = manProcId
        _manProcTeamId = manProcTeamId
        If Common.g_IsEnterprise Then
            _groupProject = Global.GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            ' The CType cast throws if the controller singleton is not a MainController.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private Sub ProcedureTeamPropsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Дополнения к ДУ
        If Not IsNew Then
            ' An existing member is read fresh from storage each time the form loads.
            _dsManProcTeam = BO.ManagerProcedureTeamBO.GetById(_manProcTeamId)
        Else
            ' A new member gets a row with only manproc_id set. The row is added to the table so
            ' that ManagerProcedureTeam(0) exists for every later method.
            _dsManProcTeam = New ManagerProcedureTeamDS
            Dim r = BO.ManagerProcedureTeamBO.NewManagerProcedureTeamRow(_dsManProcTeam)
            r.manproc_id = _manProcId
            _dsManProcTeam.ManagerProcedureTeam.AddManagerProcedureTeamRow(r)
        End If

        Dim drManProc = BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        Dim parent_proc_id As Guid = drManProc.procedure_id
        ' The parent procedure id, when present, decides monthly payment; for example an
        ' observation that has a parent procedure is classified by the parent's type.
        If Not drManProc.Isp_parent_idNull Then parent_proc_id = drManProc.p_parent_id
        isMonthlyPayment = parent_proc_id.Equals(DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew)) _
        OrElse parent_proc_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ObservationNew)) _
        OrElse parent_proc_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ExternalManagementNew))
        '---
        Text = Text & Space(1) & Chr(151) & Space(1)
        If IsNew Then
            Text &= "Новый"
            ' New records start as organizations; existing ones lock the checkbox, and LoadDataNew
            ' sets it from is_organization.
            chOrg.Checked = True
        Else
            Text &= DBCommon.StringDBValue(_dsManProcTeam.ManagerProcedureTeam(0), "lastname")
            chOrg.Enabled = False
        End If
        ' Новый реестр+текущие требования
        LoadDataNew()
        '---------
        ' Enable or disable Update Buttons
        btnOk.Enabled = ValidateData()
    End Sub

    'Новый реестр+текущие требования
    Private Sub LoadDataNew()
        ' Values are read from a detached copy: NewManagerProcedureTeamRow is never added to the
        ' table and only receives a clone of the stored values. All writes in OK go to the
        ' original row 0.
        Dim originalRow = _dsManProcTeam.ManagerProcedureTeam(0)
        Dim manProcTeamRow = _dsManProcTeam.ManagerProcedureTeam.NewManagerProcedureTeamRow
        manProcTeamRow.ItemArray = originalRow.ItemArray.Clone()

        ' Both flags stay True while controls are filled, so the revert handlers skip changes made
        ' by loading.
        isOpened = True
        isFuzzyEventOpened = True
        ' Периодичность вознаграждения
        cbRegularity.DataSource = ContractRegularityNames()
        cbEventKind.DataSource = FuzzyEventEnumNames()
        cmbPaymentType.DataSource = PaymentTypeNames()
        CategoryCurrentDemands()
        ' The queue captions must be added before SelectedIndex is restored at the next steps.
        If isMonthlyPayment Then
            cmbQueueName.Items.AddRange(sMonthlyPayerNameWithoutDischarge)
        Else
            cmbQueueName.Items.AddRange(sMonthlyPayerName)
        End If

        ' A new row, or a stored queue that is null or -1, starts at the first queue; a stored
        ' queue of 0 or more is restored a few lines later.
        If IsNew OrElse manProcTeamRow.IsqueueNull OrElse (manProcTeamRow.queue = -1) Then
            cmbQueueName.SelectedIndex = 0
        End If

        If IsNew Then
            tabProps.SelectedTab = tabPropsGeneral
        Else
            tabProps.SelectedTab = tabDogovor
        End If
        ' At this point cmbSalarySource has not yet received the stored founding_source (that
        ' happens later in this method), so this branch works on the combo's initial text; setting
        ' the text later raises TextChanged and cmbSalarySource_SelectedIndexChanged recomputes
        ' the same visibility.
        If cmbSalarySource.Text.ToLower() = "средства должника" Then
            chbIsCreateCurClaim.Visible = True
            cmbQueueName.Visible = True
            txtCreditorNames.Visible = False
            lblCreditorsName.Visible = False
            If cmbPaymentType.SelectedItem = "Фиксированная сумма" Then
                cmbCategory.Enabled = True
            Else
                cmbCategory.Enabled = False
            End If
        Else
            chbIsCreateCurClaim.Visible = False
            cmbQueueName.Visible = False
            ' Creditor names are shown only for a non-empty source that is none of the debtor's
            ' funds, the manager's funds or pledge sale proceeds; any other value counts as
            ' funding by named creditors.
            If cmbSalarySource.Text.ToLower() <> "средства должника" AndAlso cmbSalarySource.Text.ToLower() <> "средства арбитражного управляющего" AndAlso cmbSalarySource.Text.ToLower() <> "средства от реализации объекта залога" AndAlso cmbSalarySource.Text.ToLower() <> "" Then
                txtCreditorNames.Visible = True
                lblCreditorsName.Visible = True
                If cmbPaymentType.SelectedItem = "Фиксированная сумма" Then
                    cmbCategory.Enabled = True
                Else
                    cmbCategory.Enabled = False
                End If
            Else
                txtCreditorNames.Visible = False
                lblCreditorsName.Visible = False
            End If

        End If
        lblInfoAboutCurClaim.Visible = False
        lnkLblExtendContract.Visible = CheckEnableExtendedContract()
        ' The eleven category captions are added in the same order as CategoryCurrentDemands adds
        ' their rows, so list position and combo position refer to the same category.
        cmbCategory.Items.AddRange(New Object() {CategoryManProcTeamName(ManProcTeamCategoryName.Courtexpenses), CategoryManProcTeamName(ManProcTeamCategoryName.Pfr), CategoryManProcTeamName(ManProcTeamCategoryName.Fsr), CategoryManProcTeamName(ManProcTeamCategoryName.Fss), CategoryManProcTeamName(ManProcTeamCategoryName.Vats), CategoryManProcTeamName(ManProcTeamCategoryName.Fms), CategoryManProcTeamName(ManProcTeamCategoryName.Minprirod), CategoryManProcTeamName(ManProcTeamCategoryName.Mchs), CategoryManProcTeamName(ManProcTeamCategoryName.Publication), CategoryManProcTeamName(ManProcTeamCategoryName.Assistant), CategoryManProcTeamName(ManProcTeamCategoryName.Other)})

        Dim values = _dsManProcTeam.ManagerProcedureTeam

        txtLastname.Text = DBCommon.StringDBValue(manProcTeamRow, "lastname")
        txtFirstname.Text = DBCommon.StringDBValue(manProcTeamRow, "firstname")
        txtMiddlename.Text = DBCommon.StringDBValue(manProcTeamRow, "middlename")
        txtAccreditation.Text = manProcTeamRow.accreditation
        txtINN.Text = DBCommon.StringDBValue(manProcTeamRow, "inn")

        'Дополнения к ДУ
        txtDealNumber.Text = DBCommon.StringDBValue(manProcTeamRow, "doc_number")
        txtKind.Text = DBCommon.StringDBValue(manProcTeamRow, "doc_kind")
        mtbDealDate.Text = DBCommon.StringDBValue(manProcTeamRow, "doc_date")
        mtbCourtDate.Text = DBCommon.StringDBValue(manProcTeamRow, "court_date")
        mtbDealStartDate.Text = DBCommon.StringDBValue(manProcTeamRow, "starting_date")

        'Опции Создавать текущее требование
        If manProcTeamRow.Isis_create_cur_claimNull Then
            chbIsCreateCurClaim.Checked = False
        Else
            chbIsCreateCurClaim.Checked = manProcTeamRow.is_create_cur_claim
            isNewCurrencyClaimCreatedChbxValue = chbIsCreateCurClaim.Checked
        End If

        ' The stored queue is used directly as the combo index, which relies on the same caption
        ' list being chosen as when the row was saved.
        If Not manProcTeamRow.IsqueueNull AndAlso manProcTeamRow.queue > -1 Then cmbQueueName.SelectedIndex = CInt(manProcTeamRow.queue)

        ' Regularity 0 is a one-time payment with a fixed date in mtbDateOnContractPay; other
        ' regularities store a day index and a weekend rule instead.
        If manProcTeamRow.regularity = 0 Then
            mtbDateOnContractPay.Text = DBCommon.StringDBValue(manProcTeamRow, "contract_payment_date")
        Else
            If Not manProcTeamRow.Ispayment_dayNull Then _
            cmbDateOnContractPay.SelectedIndex = CType(DBCommon.StringDBValue(manProcTeamRow, "payment_day"),  _
            Int32)
            If Not manProcTeamRow.Ispayment_on_day_offNull Then _
            cmbHolidayPay.SelectedIndex = CType(DBCommon.StringDBValue(manProcTeamRow, "payment_on_day_off"),  _
            Int32)
            ' For regularity 2 the wording goes into a label, because a quarterly payment is
            ' always in the last month of the quarter and has no month choice.
            If manProcTeamRow.regularity = 2 Then
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    lblInfoPayment.Text = "последнего месяца каждого квартала"
                Else
                    lblInfoPayment.Text = "числа последнего месяца каждого квартала"
                End If

            ElseIf (Not manProcTeamRow.Ispayment_infoNull) Then
                cmbInfoPayment.SelectedIndex = CInt(manProcTeamRow.payment_info)
            End If
        End If
        ' After the stored event kind is selected, the flag is cleared so that later user changes
        ' can be reverted by cbEventKind_SelectedIndexChanged.
        cbEventKind.SelectedItem = FuzzyEventEnumName(CType(manProcTeamRow.expiration_type, FuzzyEventEnum))
        isFuzzyEventOpened = False

        ' A strict term is a date; any other kind keeps only the description text, and the unused
        ' field stays empty.
        If (manProcTeamRow.expiration_type = FuzzyEventEnum.Strict) Then
            mtbDealFinalDate.Text = DBCommon.StringDBValue(manProcTeamRow, "expiration_date")
        Else
            cmbEventDesc.Text = DBCommon.StringDBValue(manProcTeamRow, "expiration_desc")
        End If
        txtContract.Text = DBCommon.StringDBValue(manProcTeamRow, "contract")
        ' Доп. условия вознаграждения
        txtCreditorNames.Text = DBCommon.StringDBValue(manProcTeamRow, "payment_creditors_name")
        ' An amount of 0 leaves the salary box empty instead of showing a zero sum.
        If manProcTeamRow.amount <> 0 Then txtSalary.Text = Util.FormatCurrency(manProcTeamRow.amount)
        ' Selected while isOpened is still True so the regularity revert handler ignores it;
        ' isOpened is cleared on the next line.
        cbRegularity.SelectedItem = ContractRegularityName(manProcTeamRow.regularity)
        isOpened = False
        ' Setting Text raises cmbSalarySource.TextChanged, which runs
        ' cmbSalarySource_SelectedIndexChanged and txtData_TextChanged and refreshes visibility
        ' and validation.
        cmbSalarySource.Text = DBCommon.StringDBValue(manProcTeamRow, "founding_source")

        Dim info As ManagerProcedureTeam.TerminationAgreementInfo

        txtDescription.Text = DBCommon.StringDBValue(manProcTeamRow, "description")
        txtNotes.Text = DBCommon.StringDBValue(manProcTeamRow, "notes")

        Dim _ds As CreditorRegistryDS

        ' The stored category id is turned into a name through listCategoryCurrentDemands; an id
        ' not in the list leaves the combo text unchanged.
        If manProcTeamRow.Iscategory_idNull Then
            cmbCategory.Text = String.Empty
        Else
            For Each cat In listCategoryCurrentDemands
                If cat.category_id = manProcTeamRow.category_id Then
                    cmbCategory.Text = cat.category_name
                    Exit For
                End If
            Next
        End If

        ' A null payment type defaults to the first entry; both branches then run CheckPaymentType
        ' so dependent controls match the selection.
        If manProcTeamRow.Ispayment_typeNull Then
            cmbPaymentType.SelectedIndex = 0
            CheckPaymentType()
        Else
            cmbPaymentType.SelectedItem = PaymentTypeName(CType(manProcTeamRow.payment_type, PaymentType))
            CheckPaymentType()
        End If

        ' For a new member _manProcTeamId is still Guid.Empty, so this reads claims linked to the
        ' empty id.
        _ds = BO.CreditorClaimBO.GetByManProcTeamId(_manProcTeamId)
        If IsNew OrElse Not IsNew OrElse Not manProcTeamRow.is_create_cur_claim OrElse manProcTeamRow.Isis_create_cur_claimNull OrElse _ds.CreditorClaim.Count = 0 Then
            ' Claims can only be generated from the debtor's funds, so for any other source the
            ' checkbox and queue are hidden and the label explains what is needed.
            If (cmbSalarySource.Text.ToLower() <> "средства должника") Then
                lblInfoAboutCurClaim.Text = "Для создания текущих требований укажите источник оплаты Средства должника"
                lblInfoAboutCurClaim.Visible = True
                chbIsCreateCurClaim.Visible = False
                cmbQueueName.Visible = False
                If cmbPaymentType.SelectedItem = "Фиксированная сумма" Then
                    cmbCategory.Enabled = True
                Else
                    cmbCategory.Enabled = False
                End If
            End If
        End If
        ' For a saved member with the flag set and at least one claim, the label reports the
        ' claims and takes the place of the checkbox and queue combo. A visible label is what the
        ' revert handlers below test for.
        If (Not IsNew AndAlso
            Not manProcTeamRow.Isis_create_cur_claimNull AndAlso
            manProcTeamRow.is_create_cur_claim AndAlso
            _ds.CreditorClaim.Count > 0) Then
            If cbRegularity.SelectedIndex = 0 Then
                lblInfoAboutCurClaim.Text = "По данному привлеченному специалисту создано текущее требование"
            Else
                Dim countTR As Integer = _ds.CreditorClaim.Count
                ' Russian plural forms: a count of 1 uses the singular, 2 to 4 the genitive
                ' singular, anything else the genitive plural; for example 3 gives "3 текущих
                ' требования" and 7 gives "7 текущих требований".
                lblInfoAboutCurClaim.Text = "По данному привлеченному специалисту создано " & countTR.ToString
                If countTR = 1 Then
                    lblInfoAboutCurClaim.Text &= " текущее требование"
                ElseIf (countTR >= 2 AndAlso countTR <= 4) Then
                    lblInfoAboutCurClaim.Text &= " текущих требования"
                Else
                    lblInfoAboutCurClaim.Text &= " текущих требований"
                End If
            End If
            lblInfoAboutCurClaim.Visible = True
            chbIsCreateCurClaim.Visible = False
            cmbQueueName.Visible = False
            ' The stored queue maps to a queue type id by the same rule
            ' AddNewCurrencyClaimByManProcTeamId uses: 1 with monthly payment gives 14, 1
            ' otherwise gives 13, 2 otherwise gives 14, and queue 0 keeps the default 11.
            If _dsManProcTeam.ManagerProcedureTeam(0).queue = 1 AndAlso isMonthlyPayment Then
                Me.manProcedureTypeId = 14
            End If
            If _dsManProcTeam.ManagerProcedureTeam(0).queue = 1 AndAlso Not isMonthlyPayment Then
                Me.manProcedureTypeId = 13
            End If
            If _dsManProcTeam.ManagerProcedureTeam(0).queue = 2 AndAlso Not isMonthlyPayment Then
                Me.manProcedureTypeId = 14
            End If
            ' Queue 0 is the first queue; otherwise the wording follows the selected combo index
            ' and isMonthlyPayment, matching the text built in OK.
            If _dsManProcTeam.ManagerProcedureTeam(0).queue = 0 Then
                numberCur = " первой очереди"
            Else
                If cmbQueueName.SelectedIndex = 1 AndAlso isMonthlyPayment Then
                    numberCur = " четвертой очереди"
                ElseIf cmbQueueName.SelectedIndex = 1 AndAlso Not isMonthlyPayment Then
                    numberCur = " третьей очереди"
                Else
                    numberCur = " четвертой очереди"
                End If
            End If
        End If

        ' The stored additional agreements must be known before SetContract, because
        ' GetContractValue chooses the contract wording from them.
        If Not manProcTeamRow.Isadditional_contractNull Then
            isChangingAdditionalContract = manProcTeamRow.additional_contract
        End If

        SetContract()

        ' Termination can only be set for a saved member; the date box also needs the checkbox
        ' checked.
        cbTerminated.Enabled = Not IsNew
        mtbTerminationDate.Enabled = Not IsNew AndAlso cbTerminated.Checked
        dtpTerminationDate.Enabled = Not IsNew

        info = Nothing
        ' The agreement JSON is read only when the row has a non-empty value; otherwise info stays
        ' Nothing and the helper returns the default description.
        If Not GetFirstManProcTeamRow Is Nothing AndAlso Not GetFirstManProcTeamRow.Istermination_agreementNull AndAlso Not String.IsNullOrEmpty(GetFirstManProcTeamRow.termination_agreement) Then
            info = JsonConvert.DeserializeObject(Of ManagerProcedureTeam.TerminationAgreementInfo)(GetFirstManProcTeamRow.termination_agreement)
        End If

        lnkLblTermination.Text = TerminationAgreementHelper.GetAgreementDescription(info)

        ' Checking the box raises cbTerminated_CheckedChanged, which fills the date box; the lines
        ' below then set the date from the stored value, or clear it.
        If BoolDBValue(manProcTeamRow, "is_terminated") Then
            cbTerminated.Checked = True

        End If

        If (manProcTeamRow.Isterminated_dateNull) Then
            mtbTerminationDate.Text = ""
        Else
            mtbTerminationDate.Text = manProcTeamRow.terminated_date
        End If

        ' For existing records chOrg is disabled, yet this still updates the name fields through
        ' chOrg_CheckedChanged.
        If BoolDBValue(manProcTeamRow, "is_organization") Then chOrg.Checked = True
    End Sub

    Private ReadOnly Property IsExpirationEventStrict As Boolean
        Get
            ' Compares by parsing the selected caption back to the enum, so it follows whatever is
            ' shown in cbEventKind.
            Return FuzzyEventEnumByName(cbEventKind.SelectedItem) = FuzzyEventEnum.Strict
        End Get
    End Property

    Private Sub SetContract()
        If _dsManProcTeam Is Nothing Then Return

        Dim manProcTeamRow = _dsManProcTeam.ManagerProcedureTeam(0)

        Dim newContract As String = GetContractValue()
        Dim oldContract As String = DBCommon.StringDBValue(manProcTeamRow, "contract")
        ' A freshly generated contract text wins; the stored text is kept only when the generator
        ' returns an empty string.
        txtContract.Text = IIf(newContract = String.Empty, oldContract, newContract)

        cmbEventDesc.Visible = Not IsExpirationEventStrict
        ' Only a term given by the procedure-end event needs the termination date checked against
        ' the procedure finish date.
        NeedChangeCloseDate = cmbEventDesc.Visible And cmbEventDesc.Text = closeManProcTypeTask
        mtbDealFinalDate.Visible = IsExpirationEventStrict
        dtpDealFinalDate.Visible = IsExpirationEventStrict
    End Sub

    ''' <summary>
    ''' Builds the contract wording from the deal fields. Invalid or empty dates are passed as empty
    ''' strings. With stored additional agreements the end date is the latest DateFinish among them;
    ''' for example finishes of 31.03.2024 and 30.06.2024 give 30.06.2024.
    ''' </summary>
    Private Function GetContractValue() As String
        Dim strContract As String
        Dim sContractDateTo As String = String.Empty
        Dim sContractDateFrom As String = String.Empty
        Dim sFinalDate As String = String.Empty
        If DateIsValid(mtbDealStartDate, False) Then
            sContractDateFrom = mtbDealStartDate.Text
        End If
        If DateIsValid(mtbDealDate, False) Then
            sContractDateTo = mtbDealDate.Text
        End If
        If DateIsValid(mtbDealFinalDate, False) Then
            sFinalDate = mtbDealFinalDate.Text
        End If
        If (String.IsNullOrEmpty(isChangingAdditionalContract)) Then
            strContract = BO.ManagerProcedureTeamBO.GenerateContract(txtKind.Text, txtDealNumber.Text, sContractDateTo, sContractDateFrom, IsExpirationEventStrict, sFinalDate, cmbEventDesc.Text)
        Else
            Dim listAdditionalContracts As List(Of Procedures.AdditionalContractInfo) = (JsonConvert.DeserializeObject(Of List(Of Procedures.AdditionalContractInfo))(Me.isChangingAdditionalContract))
            Dim maxDateFinish As String = String.Empty
            If listAdditionalContracts.Count = 1 Then
                strContract = BO.ManagerProcedureTeamBO.GenerateContractWithAdditionalContract(txtKind.Text, txtDealNumber.Text, mtbDealDate.Text, mtbDealStartDate.Text(), listAdditionalContracts(0).DateFinish(), String.Empty)
            Else
                For Each contractInfo In listAdditionalContracts
                    If (String.IsNullOrEmpty(maxDateFinish)) Then
                        maxDateFinish = contractInfo.DateFinish
                    ElseIf (Convert.ToDateTime(maxDateFinish) < Convert.ToDateTime(contractInfo.DateFinish)) Then
                        maxDateFinish = contractInfo.DateFinish
                    End If
                Next
                strContract = BO.ManagerProcedureTeamBO.GenerateContractWithAdditionalContract(txtKind.Text, txtDealNumber.Text, mtbDealDate.Text, mtbDealStartDate.Text(), maxDateFinish, String.Empty)
            End If
        End If

        Return strContract
    End Function

    ''' <summary>
    ''' Every check is recorded in one ValidationContext that marks controls through tipValidation;
    ''' the result enables OK. Each handler that changes a checked field calls this again.
    ''' </summary>
    Private Function ValidateData() As Boolean
        Dim validator = New ValidationContext(tipValidation)
        validator.ValidateRequired(txtLastname)
        validator.ValidateINN(txtINN)
        validator.ValidateCurrency(txtSalary, 0.01, Double.MaxValue)

        validator.ValidateDate(mtbCourtDate, False)
        validator.ValidateDate(mtbDealDate, False)
        validator.ValidateDate(mtbDealStartDate, False)
        validator.ValidateDate(mtbDealFinalDate, False)
        validator.ValidateDate(mtbDateOnContractPay, False)
        validator.ValidateDate(mtbTerminationDate, False)

        ' When the first event description is selected the term is tied to the procedure, so the
        ' start date may not be later than the procedure continuation date or, when that is null,
        ' the finish date.
        If cmbEventDesc.SelectedIndex = 0 Then
            ' дата начала действия договора не должна быть больше даты окончания полномочий
            Dim drManProc = BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            If (drManProc.Isprocedure_continueNull) Then
                validator.ValidateDateMax(mtbDealStartDate, drManProc.procedure_finish)
            Else
                validator.ValidateDateMax(mtbDealStartDate, drManProc.procedure_continue)
            End If
        End If

        ' A one-time payment accepts equal start and end dates; periodic payments need the start
        ' strictly before the end, as the two message pairs state.
        If cbRegularity.SelectedIndex = 0 Then
            validator.ValidateDateRangeGT(mtbDealStartDate, mtbDealFinalDate, "Начальная дата должна быть не больше чем Конечная.", "Конечная дата должна быть не меньше чем Начальная.")
        Else
            validator.ValidateDateRange(mtbDealStartDate, mtbDealFinalDate, "Начальная дата должна быть меньше чем Конечная.", "Конечная дата должна быть больше чем Начальная.")
        End If

        ' The salary is required only when the debtor pays a fixed sum, which is the case that can
        ' generate claims.
        If cmbSalarySource.SelectedItem = "Средства должника" OrElse (cmbSalarySource.Text.ToLower() = "средства должника") Then
            If cmbPaymentType.SelectedItem = "Фиксированная сумма" OrElse (cmbPaymentType.Text.ToLower() = "фиксированная сумма") Then
                validator.ValidateRequired(Me.txtSalary)
            End If
        End If
        ' Дата расторжения договора
        If mtbTerminationDate.Enabled Then
            ' Which termination rule applies depends on the term kind: event terms are checked
            ' only for the procedure-end event, strict terms against the additional agreement
            ' dates.
            If Not IsExpirationEventStrict Then
                If NeedChangeCloseDate Then
                    ContractDateValidator.ValidateProcedureFinishDate(GetFirstManProcTeamRow, mtbTerminationDate, validator)
                End If
            Else
                ContractDateValidator.ValidateAdditionalContractDate(GetFirstManProcTeamRow, mtbTerminationDate, validator)
            End If
        Else
            ' A disabled termination date is marked valid so that an old error mark does not keep
            ' OK disabled.
            validator.MarkValid(mtbTerminationDate)
        End If

        Return validator.Validated
    End Function

    ''' <summary>
    ''' One handler for the fields that affect validation; the date and event boxes reach
    ''' ValidateData through SetContractFieldsInternal instead.
    ''' </summary>
    Private Sub txtData_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtINN.TextChanged, txtLastname.TextChanged, cmbPaymentType.TextChanged, mtbDealStartDate.TextChanged, cmbSalarySource.TextChanged, mtbDateOnContractPay.TextChanged, txtSalary.TextChanged
        btnOk.Enabled = ValidateData()
    End Sub

    Private Sub mtbSetFinalDate(sender As Object, e As EventArgs) Handles mtbDealFinalDate.TextChanged
        If (GetFirstManProcTeamRow IsNot Nothing) Then
            If DateIsValid(mtbDealFinalDate, False) Then
                ' The expiration date is written to the stored row at once, before OK, so the
                ' termination validators read the current value.
                GetFirstManProcTeamRow.expiration_date = CDate(mtbDealFinalDate.Text)
            End If
            btnOk.Enabled = ValidateData()
        End If
    End Sub
    'Дополнение к контракту
    Private Function GetHasOneOrMoreAdditionalContract() As Boolean
        Dim HasOneOrMoreAdditionalContract As Boolean = False
        If (Not GetFirstManProcTeamRow Is Nothing) Then
            If Not String.IsNullOrEmpty(isChangingAdditionalContract) Then
                Dim _AdditionalContractInfos = JsonConvert.DeserializeObject(Of List(Of Procedures.AdditionalContractInfo))(isChangingAdditionalContract)
                If (_AdditionalContractInfos.Count > 0) Then
                    HasOneOrMoreAdditionalContract = True
                End If
            End If
        End If

        Return HasOneOrMoreAdditionalContract
    End Function
    'Дополнение к контракту/Расторжение договора
    Private Function CheckEnableExtendedContract() As Boolean
        Dim isNewTeam = IsNew
        Dim terminated = cbTerminated.Checked
        Dim IsHasAdditionalContract As Boolean = GetHasOneOrMoreAdditionalContract()
        Dim isProvisionTypeAction As Boolean = cmbEventDesc.SelectedIndex = 0
        Dim notNecessaryValue As Boolean = terminated And IsHasAdditionalContract
        Return Not isNewTeam And Not isProvisionTypeAction And ((Not terminated) Or notNecessaryValue)
    End Function

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Dim dtDealStartDate As Date
        Dim dtDealFinalDate As Date
        Dim infoText As String
        ' Any exception from the permission check is ignored and saving goes on; only a clear
        ' refusal stops the save.
        Try
            If Common.g_IsEnterprise Then
                Dim ret As Boolean = False
                If IsNew Then
                    ret = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _groupProject, AppCommands.CommonEmployer.Create)
                Else
                    ret = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _groupProject, AppCommands.CommonEmployer.Update)
                End If
                If Not ret Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try
        Cursor = Cursors.WaitCursor
        infoText = String.Empty
        ' Claims are built only when the checkbox is both checked and visible; otherwise only the
        ' member row is saved.
        If chbIsCreateCurClaim.Checked AndAlso chbIsCreateCurClaim.Visible Then
            infoText = infoText & "Будет создано "
            If DateIsValid(mtbDealStartDate, False) Then
                dtDealStartDate = CDate(mtbDealStartDate.Text())
            Else
                Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату начала действия договора")
                DialogResult = Windows.Forms.DialogResult.None
                Cursor = Cursors.Default
                Exit Sub
            End If
            ' Periodic payments need an end date. For the event kind at index 1 only the first
            ' description is accepted, and its end is the procedure continuation date or, when
            ' that is null, the finish date.
            If cbRegularity.SelectedIndex <> 0 Then
                If cbEventKind.SelectedIndex = 1 Then
                    If cmbEventDesc.SelectedIndex = 0 Then
                        Dim manProcDr = BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                        If (manProcDr.Isprocedure_continueNull) Then
                            dtDealFinalDate = manProcDr.procedure_finish
                        Else
                            dtDealFinalDate = manProcDr.procedure_continue
                        End If
                    Else
                        Alert.Info(Me, "Текущие требования создаются только при указании даты окончания действия договора")
                        DialogResult = Windows.Forms.DialogResult.None
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                Else
                    If DateIsValid(mtbDealFinalDate, False) Then
                        dtDealFinalDate = CDate(mtbDealFinalDate.Text())
                    Else
                        Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату окончания действия договора")
                        DialogResult = Windows.Forms.DialogResult.None
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If
            ' For monthly payment on day 29, 30 or 31, every payment month (start through end,
            ' shifted one month when paid in the following month) must have that day. Example:
            ' day 30 with a February among the payment months is
            ' rejected. CreateNewCurrencyClaimRow builds New Date with this day and would
            ' otherwise throw.
            If cbRegularity.SelectedIndex = 1 Then
                If cmbDateOnContractPay.SelectedItem = "29" OrElse cmbDateOnContractPay.SelectedItem = "30" OrElse _
                   cmbDateOnContractPay.SelectedItem = "31" Then
                    For Each paymentMonth In Util.GetMonthsBetweenTwoDate(dtDealStartDate.AddMonths(If(cmbInfoPayment.SelectedIndex = 0, 1, 0)), dtDealFinalDate.AddMonths(If(cmbInfoPayment.SelectedIndex = 0, 1, 0)))
                        If Date.DaysInMonth(paymentMonth.Year, paymentMonth.Month) < CInt(cmbDateOnContractPay.SelectedItem) Then
                            Alert.Info(Me, "Выбранный вариант даты оплаты " + cmbDateOnContractPay.SelectedItem + " число - не может быть применен ко всему сроку действия договора " + dtDealStartDate.ToShortDateString() + " - " + dtDealFinalDate.ToShortDateString())
                            DialogResult = Windows.Forms.DialogResult.None
                            Cursor = Cursors.Default
                            Exit Sub
                        End If
                    Next
                End If
            End If

            ' The preview counts the claims that will be made: one for a one-time payment, one per
            ' month for monthly, one per calendar quarter touched for quarterly.
            If cbRegularity.SelectedIndex = 0 Then
                infoText = infoText & "1 текущее требование "
            Else
                Dim claimsCount As Integer = Util.GetMonthsBetweenTwoDate(dtDealStartDate, dtDealFinalDate).Count()
                If cbRegularity.SelectedIndex = 2 Then
                    claimsCount = 0
                    ' Quarterly count example: start 15.02.2024, end 10.08.2024 starts at
                    ' 01.01.2024 and counts 01.01, 01.04 and 01.07, stopping at 01.10, so 3
                    ' claims.
                    Dim quarterStartDate As New Date(dtDealStartDate.Year, GetQuarterMonth(dtDealStartDate), 1)
                    While quarterStartDate.CompareTo(dtDealFinalDate) <= 0
                        quarterStartDate = quarterStartDate.AddMonths(3)
                        claimsCount += 1
                    End While
                End If
                If claimsCount = 1 Then
                    infoText = infoText & claimsCount.ToString() & " текущee требованиe"
                End If
                If claimsCount >= 2 AndAlso claimsCount <= 4 Then
                    infoText = infoText & claimsCount.ToString() & " текущих требования"
                End If
                If claimsCount >= 5 Then
                    infoText = infoText & claimsCount.ToString() & " текущих требований "
                End If
            End If

            ' AndAlso binds tighter than OrElse: a one-time payment needs a valid date in
            ' mtbDateOnContractPay, a periodic one needs a day chosen in cmbDateOnContractPay.
            If cbRegularity.SelectedIndex = 0 AndAlso Not DateIsValid(mtbDateOnContractPay, False) OrElse _
               cbRegularity.SelectedIndex <> 0 AndAlso cmbDateOnContractPay.SelectedIndex = -1 Then
                Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату оплаты по договору")
                DialogResult = Windows.Forms.DialogResult.None
                Cursor = Cursors.Default
                Exit Sub
            End If
            If cmbQueueName.SelectedIndex = 0 Then
                infoText = infoText & " первой очереди"
            Else
                If cmbQueueName.SelectedIndex = 1 AndAlso isMonthlyPayment Then
                    infoText = infoText & " четвертой очереди"
                ElseIf cmbQueueName.SelectedIndex = 1 AndAlso Not isMonthlyPayment Then
                    infoText = infoText & " третьей очереди"
                Else
                    infoText = infoText & " четвертой очереди"
                End If
            End If
            infoText = infoText & " об оплате услуг привлеченных специалистов"
            ' Proration is offered only when the term does not start on the first day of its month
            ' (or quarter) or end on its last day. For example a quarterly term from 01.04 to
            ' 30.06 gets a plain OK/Cancel; from 15.04 it asks Yes/No, and closing that dialog
            ' otherwise cancels the save.
            If cbRegularity.SelectedIndex <> 0 Then
                Dim startDateYearMonthBetween As New Date(dtDealStartDate.Year, dtDealStartDate.Month, 1)
                Dim finishDateYearMonthBetween As New Date(dtDealFinalDate.Year, dtDealFinalDate.Month, Date.DaysInMonth(dtDealFinalDate.Year, dtDealFinalDate.Month))
                If cbRegularity.SelectedIndex = 2 Then
                    startDateYearMonthBetween = New Date(dtDealStartDate.Year, GetQuarterMonth(dtDealStartDate), 1)
                    finishDateYearMonthBetween = _
                    New Date(dtDealFinalDate.Year, GetQuarterMonth(dtDealFinalDate), _
                             Date.DaysInMonth(dtDealFinalDate.Year, GetQuarterMonth(dtDealFinalDate)))
                End If
                If dtDealStartDate <> startDateYearMonthBetween OrElse dtDealFinalDate <> finishDateYearMonthBetween Then
                    infoText = infoText & vbCrLf & vbCrLf & "Расчитать оплату услуг пропорционально количеству отработанных дней?"
                    Dim dialogWithIconAndToolTip As New FormDialogWithIconAndTooltip(infoText)
                    dialogWithIconAndToolTip.ShowDialog(Me)
                    Select Case dialogWithIconAndToolTip.DialogWithIconAndTooltipResult
                        Case FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.Yes
                            _isDualPayment = True
                        Case FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.No
                            _isDualPayment = False
                        Case Else
                            DialogResult = Windows.Forms.DialogResult.None
                            Cursor = Cursors.Default
                            Exit Sub
                    End Select
                Else
                    If Not Alert.OkCancel(Me, infoText) Then
                        DialogResult = Windows.Forms.DialogResult.None
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If
        End If
        Try
            Dim manProcTeamRow = _dsManProcTeam.ManagerProcedureTeam(0)
            ' The saved row still holds the stored values here, so any difference from the
            ' controls means existing claims will not match; the user must confirm because they
            ' are not updated automatically.
            If Not IsNew AndAlso manProcTeamRow.is_create_cur_claim Then
                If Not manProcTeamRow.amount = Double.Parse(txtSalary.Text.Trim) OrElse
                    Not manProcTeamRow.doc_kind.Equals(txtKind.Text) OrElse
                    (Not manProcTeamRow.Isdoc_dateNull AndAlso Not manProcTeamRow.doc_date.ToShortDateString.Equals(mtbDealDate.Text)) OrElse
                    (Not manProcTeamRow.Isdoc_numberNull AndAlso Not manProcTeamRow.doc_number.ToString.Equals(txtDealNumber.Text)) OrElse
                    (Not manProcTeamRow.Isstarting_dateNull AndAlso Not manProcTeamRow.starting_date.ToShortDateString.Equals(mtbDealStartDate.Text)) OrElse
                    (Not manProcTeamRow.Isexpiration_descNull AndAlso Not manProcTeamRow.expiration_desc.ToString.Equals(cmbEventDesc.Text)) OrElse
                    (Not manProcTeamRow.Isexpiration_dateNull AndAlso Not manProcTeamRow.expiration_date.ToShortDateString.Equals(mtbDealFinalDate.Text)) OrElse
                        (manProcTeamRow.Isdoc_dateNull AndAlso DateIsValid(mtbDealDate, False)) OrElse
                        (manProcTeamRow.Isdoc_numberNull AndAlso Not String.IsNullOrEmpty(txtDealNumber.Text)) OrElse
                    (manProcTeamRow.Isstarting_dateNull AndAlso DateIsValid(mtbDealStartDate, False)) OrElse
                        (manProcTeamRow.Isexpiration_descNull AndAlso DateIsValid(cmbEventDesc, False)) OrElse
                        (manProcTeamRow.Isexpiration_dateNull AndAlso DateIsValid(mtbDealFinalDate, False)) OrElse
                        (Not manProcTeamRow.Iscontract_payment_dateNull AndAlso mtbDateOnContractPay.Visible AndAlso Not manProcTeamRow.contract_payment_date.ToShortDateString.Equals(mtbDateOnContractPay.Text)) OrElse
                    (cmbDateOnContractPay.Visible AndAlso Not manProcTeamRow.Ispayment_dayNull AndAlso manProcTeamRow.payment_day <> cmbDateOnContractPay.SelectedIndex) OrElse
                    manProcTeamRow.regularity <> cbRegularity.SelectedIndex OrElse
                        (cmbHolidayPay.Visible AndAlso cmbHolidayPay.SelectedIndex <> manProcTeamRow.payment_on_day_off) Then
                    If Not Alert.YesNo(Me, "По привлеченному специалисту созданы связанные текущие требования, внесенные изменения по привлеченному специалисту необходимо будет внести в текущие требования вручную. Продолжить сохранение?") Then
                        DialogResult = Windows.Forms.DialogResult.None
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If

            ' The statistic is sent only when the early-termination flag goes from unset to set in
            ' this save.
            If Not manProcTeamRow.is_terminated AndAlso cbTerminated.Checked Then
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SetCheckboxIsTerminatedEarly, Nothing)
            End If

            Dim newContract1 As String = GetContractValue()
            Dim currentContract As String = DBCommon.StringDBValue(manProcTeamRow, "contract")
            ' Both texts must be non-empty for the prompt; declining leaves the dialog open, and
            ' the Finally block still resets the cursor. On confirmation the stored contract is
            ' cleared.
            If currentContract <> String.Empty And newContract1 <> String.Empty Then
                If MsgBox("" & _
                        "Вы действительно хотите заменить строку" & vbCrLf & """" & currentContract & """" & vbCrLf & _
                        "в отчёте о привлечённых специалистах на" & vbCrLf & """" & newContract1 & """", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
                DBCommon.SetDbValue(manProcTeamRow, "contract", String.Empty)
            End If

            DBCommon.SetDbValue(manProcTeamRow, "doc_kind", txtKind.Text)
            DBCommon.SetDbValue(manProcTeamRow, "doc_number", txtDealNumber.Text)

            ' An invalid deal date is saved as null, while an invalid start date below leaves the
            ' stored start date as it was.
            If DateIsValid(mtbDealDate, False) Then
                DBCommon.SetDbValue(manProcTeamRow, "doc_date", mtbDealDate.Text(), DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(manProcTeamRow, "doc_date", Nothing, DBTypeEnum.Date)
            End If

            If DateIsValid(mtbCourtDate, False) Then
                DBCommon.SetDbValue(manProcTeamRow, "court_date", mtbCourtDate.Text(), DBTypeEnum.Date)
            Else
                manProcTeamRow.Setcourt_dateNull()
            End If

            If DateIsValid(mtbDealStartDate, False) Then
                DBCommon.SetDbValue(manProcTeamRow, "starting_date", mtbDealStartDate.Text(), DBTypeEnum.Date)
            End If

            manProcTeamRow.expiration_type = FuzzyEventEnumByName(cbEventKind.SelectedItem)

            If Not IsExpirationEventStrict Then
                DBCommon.SetDbValue(manProcTeamRow, "expiration_desc", cmbEventDesc.Text)
            End If
            ' The terminated date is copied from the row itself, which
            ' mtbTerminationDate_TextChanged keeps in step with the box; the revoke notice appears
            ' only the first time a valid date is saved for an untermninated member.
            If cbTerminated.Checked Then
                DBCommon.SetDbValue(manProcTeamRow, "termination_agreement", (If(String.IsNullOrEmpty(GetFirstManProcTeamRow.termination_agreement), String.Empty, GetFirstManProcTeamRow.termination_agreement)))
                Dim is_terminated = manProcTeamRow.is_terminated
                DBCommon.SetDbValue(manProcTeamRow, "is_terminated", CStr(cbTerminated.Checked), DBTypeEnum.Boolean)
                If DateIsValid(mtbTerminationDate, False) Then
                    DBCommon.SetDbValue(manProcTeamRow, "terminated_date", CStr(GetFirstManProcTeamRow.terminated_date), DBTypeEnum.Date)
                    If (Not is_terminated) Then SendStatisticRevokeClaim()
                End If
            Else
                DBCommon.SetDbValue(manProcTeamRow, "is_terminated", CStr(False), DBTypeEnum.Boolean)
                DBCommon.SetDbValue(manProcTeamRow, "terminated_date", Nothing, DBTypeEnum.Date)
                DBCommon.SetDbValue(manProcTeamRow, "termination_agreement", Nothing)
            End If
            DBCommon.SetDbValue(manProcTeamRow, "lastname", txtLastname.Text)
            DBCommon.SetDbValue(manProcTeamRow, "firstname", txtFirstname.Text)
            DBCommon.SetDbValue(manProcTeamRow, "middlename", txtMiddlename.Text)
            DBCommon.SetDbValue(manProcTeamRow, "amount", txtSalary.Text(), DBTypeEnum.Currency)
            manProcTeamRow.regularity = ContractRegularityByName(cbRegularity.SelectedItem)
            DBCommon.SetDbValue(manProcTeamRow, "founding_source", cmbSalarySource.Text)

            DBCommon.SetDbValue(manProcTeamRow, "description", txtDescription.Text)
            DBCommon.SetDbValue(manProcTeamRow, "accreditation", txtAccreditation.Text)
            DBCommon.SetDbValue(manProcTeamRow, "is_organization", chOrg.Checked.ToString(), DBTypeEnum.Boolean)
            DBCommon.SetDbValue(manProcTeamRow, "inn", txtINN.Text)
            If DateIsValid(mtbDateOnContractPay, False) Then
                DBCommon.SetDbValue(manProcTeamRow, "contract_payment_date", mtbDateOnContractPay.Text(), DBTypeEnum.Date)
            End If
            DBCommon.SetDbValue(manProcTeamRow, "is_create_cur_claim", chbIsCreateCurClaim.Checked.ToString(), DBTypeEnum.Boolean)
            ' The queue is stored as the combo index, which LoadDataNew later uses as an index
            ' again.
            DBCommon.SetDbValue(manProcTeamRow, "queue", CStr(cmbQueueName.SelectedIndex), DBTypeEnum.Integer)
            If cmbInfoPayment.Visible = True Then
                DBCommon.SetDbValue(manProcTeamRow, "payment_info", CStr(cmbInfoPayment.SelectedIndex), DBTypeEnum.Integer)
            End If
            DBCommon.SetDbValue(manProcTeamRow, "payment_type", CStr(cmbPaymentType.SelectedIndex), DBTypeEnum.Integer)
            DBCommon.SetDbValue(manProcTeamRow, "payment_creditors_name", txtCreditorNames.Text)
            manProcTeamRow.additional_contract = isChangingAdditionalContract
            manProcTeamRow.notes = txtNotes.Text

            ' The payment day is stored as the combo index, -1 when nothing is chosen;
            ' CreateNewCurrencyClaimRow turns index n into day n+1.
            manProcTeamRow.payment_day = cmbDateOnContractPay.SelectedIndex
            manProcTeamRow.payment_on_day_off = PaymentOnDayOf(cmbHolidayPay.Text)

            ' The category id comes from the list entry whose name equals the selected caption; no
            ' selection stores null.
            If cmbCategory.SelectedItem Is Nothing Then
                manProcTeamRow.Setcategory_idNull()
            Else
                For Each cat In listCategoryCurrentDemands
                    If cat.category_name = cmbCategory.SelectedItem.ToString Then
                        DBCommon.SetDbValue(manProcTeamRow, "category_id", cat.category_id.ToString(), DBTypeEnum.Guid)
                    End If
                Next
            End If
            If Not IsNew Then
                BO.ManagerProcedureTeamBO.Update(_dsManProcTeam)
            Else
                BO.ManagerProcedureTeamBO.Create(_dsManProcTeam, Nothing)
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormManagerProcedureTeamCreateNew, Nothing)
            End If
            ' Taken after Create so a new member's claims link to the id the save assigned.
            _manProcTeamId = manProcTeamRow.team_id
            _savedTeamData = _dsManProcTeam
            If chbIsCreateCurClaim.Checked AndAlso chbIsCreateCurClaim.Visible Then
                If cbRegularity.SelectedIndex = 1 Then
                    ' Monthly day counts example: start 10.03, end 20.05 gives 31-10+1 = 22 days
                    ' in March and 20 days in May; start 05.03 and end 20.03 gives 16 days.
                    If dtDealStartDate.Month = dtDealFinalDate.Month AndAlso dtDealStartDate.Year = dtDealFinalDate.Year Then
                        dayPaymentCount = dtDealFinalDate.Day - dtDealStartDate.Day + 1
                    Else
                        dayPaymentCount = Date.DaysInMonth(dtDealStartDate.Year, dtDealStartDate.Month) _
                                          - dtDealStartDate.Day + 1
                        monthsPaymentDayCount = dtDealFinalDate.Day
                    End If
                End If
                ' Claims are created before navigation; the commands then switch to the current
                ' claims section and refresh it so the new claims appear in the grid.
                AddNewCurrencyClaimByManProcTeamId(_manProcTeamId, dtDealFinalDate)
                AMABaseController.Instance.DoCommand("CashOperationsSection")

                AMABaseController.Instance.DoCommand("RegistryClaimCurSection")
                AMAState.CurrentSection = "RegistryClaimCurSection"
                AMABaseController.Instance.DoCommand("Refresh")

                Dim cashOpGrid As Xceed.Grid.GridControl = CType(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid
                cashOpGrid.SelectedRows.Clear()

                ' New claims have no id shown in the grid, so rows are matched by name, sum and
                ' date; the first matching row is selected for each claim.
                For Each debitorRow As CreditorRegistryDS.CreditorClaimRow In _dsCreditorRegistry.CreditorClaim
                    Dim tmp = cashOpGrid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(
                        Function(gridRow) CType(gridRow, Xceed.Grid.CellRow).Cells("_name").Value = debitorRow._name AndAlso
                                          CType(gridRow, Xceed.Grid.CellRow).Cells("claim_sum").Value = debitorRow.claim_sum AndAlso
                                          CType(gridRow, Xceed.Grid.CellRow).Cells("claim_date").Value = debitorRow.claim_date)

                    If Not tmp Is Nothing Then
                        cashOpGrid.SelectedRows.Add(CType(tmp, Xceed.Grid.Row))
                    End If
                Next debitorRow
            End If
        Catch ex As Exception
            ' The dialog stays open after an error so the user can correct the input and retry.
            Alert.ShowErrorBox(ex)
            DialogResult = Windows.Forms.DialogResult.None
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Builds the notice from the deal kind, number and date when present, then the member's last
    ''' name, and always ends with the request to review existing claims.
    ''' </summary>
    Private Sub SendStatisticRevokeClaim()
        Dim message As New StringBuilder()
        If Not String.IsNullOrEmpty(txtKind.Text) Then
            message.Append(txtKind.Text)
        End If
        If Not String.IsNullOrEmpty(txtDealNumber.Text) Then
            message.Append(String.Format(" №{0}", txtDealNumber.Text))
        End If
        If DateIsValid(mtbDealDate, False) Then
            message.Append(String.Format(" от {0}", mtbDealDate.Text))
        End If

        Dim manProcTeamRow = GetFirstManProcTeamRow
        If Not manProcTeamRow Is Nothing AndAlso Not manProcTeamRow.IslastnameNull AndAlso Not String.IsNullOrEmpty(manProcTeamRow.lastname) Then
            message.Append(String.Format(" c {0} досрочно расторгнут. ", manProcTeamRow.lastname))
        End If
        message.Append("Проверьте актуальность созданных текущих требований по данному договору.")
        Alert.Info(Me, message.ToString)
    End Sub

    ' Реквизиты контрагента
    Private Sub chOrg_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chOrg.CheckedChanged
        ' An organization uses the last-name box for its name and clears the first and middle
        ' names.
        If chOrg.Checked Then
            lblLastname.Text = "Наименование:"
            txtFirstname.Enabled = False
            txtFirstname.Clear()
            Label1.Enabled = False
            txtMiddlename.Enabled = False
            txtMiddlename.Clear()
            Label2.Enabled = False
        Else
            lblLastname.Text = "Фамилия:"
            txtFirstname.Enabled = True
            Label1.Enabled = True
            txtMiddlename.Enabled = True
            Label2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the name and INN with the chosen contact; a person contact also fills first and
    ''' middle names and unchecks chOrg, any other type checks it.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _groupProject, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try
        Dim lookupForm As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup))
        If lookupForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim contact As ContactDS.ContactRow = CType(lookupForm.MyState.SelectItem, ContactDS.ContactRow)
            txtLastname.Text = ""
            txtMiddlename.Text = ""
            txtFirstname.Text = ""
            If contact.type_id = GetGuid(ContactType.Person) Then
                chOrg.Checked = False
                txtMiddlename.Text = contact.middlename
                txtFirstname.Text = contact.firstname
            Else
                chOrg.Checked = True
            End If
            txtLastname.Text = contact.lastname
            txtINN.Text = contact.inn
        End If
    End Sub

    Private Sub mtbDealDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDealDate.TextChanged
        ' While a new record's start date has not been tied to a valid payment date, typing the
        ' deal date also fills the start date.
        If IsNew AndAlso Not _isFirstCreated Then
            mtbDealStartDate.Text = mtbDealDate.Text
            _isFirstCreated = False
        End If
        SetContractFieldsInternal()
    End Sub

    Private Sub mtbDateOnContractPay_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDealStartDate.TextChanged
        ' Once a valid payment date exists in a new record, later deal date edits stop overwriting
        ' the start date.
        If IsNew AndAlso DateIsValid(mtbDateOnContractPay, False) Then
            _isFirstCreated = True
        End If
        SetContractFieldsInternal()
    End Sub

    Private Sub RefreshContract_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDealStartDate.TextChanged, mtbDealFinalDate.TextChanged, txtKind.TextChanged, txtDealNumber.TextChanged, cmbEventDesc.TextChanged, mtbCourtDate.TextChanged
        SetContractFieldsInternal()
    End Sub

    ' Логика выбора "Текущие требования"
    Private Sub cmbSalarySource_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSalarySource.TextChanged
        Dim isSourcePayDebtorPaymentTypeCurClaim As Boolean = cmbSalarySource.Text.ToLower.Equals("средства должника") AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма")

        ' A saved member with claims must keep the debtor's funds as its source: the text is set
        ' back and the checkbox stays hidden. Setting Text raises this handler again, which then
        ' passes the check.
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim AndAlso cmbSalarySource.SelectedIndex <> 0 AndAlso Not cmbSalarySource.Text.ToLower.Equals("средства должника") Then
            If Not _isChangingBoxNotifyDisplayed Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения источника оплаты, потребуется удалить привлеченного специалиста и создать повторно с требуемым источником оплаты")
            End If
            cmbSalarySource.Text = "Средства должника"
            _isChangingBoxNotifyDisplayed = True
            chbIsCreateCurClaim.Visible = False
            cmbQueueName.Visible = False
            cmbQueueName.Enabled = chbIsCreateCurClaim.Checked
            lblInfoAboutCurClaim.Visible = True
            cmbCategory.Enabled = True
            Exit Sub
        End If

        ' The checkbox and queue are offered only for the debtor's funds together with a fixed
        ' sum; otherwise the explanatory label is shown.
        chbIsCreateCurClaim.Visible = isSourcePayDebtorPaymentTypeCurClaim
        cmbQueueName.Visible = isSourcePayDebtorPaymentTypeCurClaim
        cmbQueueName.Enabled = chbIsCreateCurClaim.Checked
        lblInfoAboutCurClaim.Visible = Not isSourcePayDebtorPaymentTypeCurClaim

        If cmbSalarySource.Text.ToLower <> "средства должника" AndAlso cmbSalarySource.Text.ToLower <> "средства арбитражного управляющего" AndAlso cmbSalarySource.Text.ToLower <> "средства от реализации объекта залога" AndAlso cmbSalarySource.Text.ToLower() <> "" Then
            txtCreditorNames.Visible = True
            lblCreditorsName.Visible = True
        Else
            txtCreditorNames.Visible = False
            lblCreditorsName.Visible = False
        End If

        ' A category can be chosen only for the debtor's funds paid as a fixed sum.
        If cmbSalarySource.Text.ToLower <> "средства должника" Then
            cmbCategory.Enabled = False
        Else
            cmbCategory.Enabled = (cmbPaymentType.SelectedItem = "Фиксированная сумма")
        End If
    End Sub

    Private Sub mtbDate_Enter(ByVal sender As MaskedTextBox, ByVal e As EventArgs) Handles mtbDealFinalDate.Enter, mtbDealStartDate.Enter, mtbCourtDate.Enter, mtbDealDate.Enter, mtbDateOnContractPay.Enter
        ' An empty date mask shows only its separators; the caret is moved to the start, deferred
        ' with BeginInvoke so it runs after the focus change has finished.
        If sender.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' A fixed sum shows the claim options and the regularity fields. Every other type hides and
    ''' clears them; hourly payment keeps the salary box with a per-hour unit, and the remaining
    ''' types disable and clear the salary.
    ''' </summary>
    Private Sub CheckPaymentType()
        Dim showQueueComboBox As Boolean = cmbPaymentType.Text.ToLower.Equals("фиксированная сумма")

        chbIsCreateCurClaim.Visible = showQueueComboBox

        cmbQueueName.Visible = showQueueComboBox
        cmbQueueName.Enabled = chbIsCreateCurClaim.Checked
        lblInfoAboutCurClaim.Visible = Not showQueueComboBox
        cmbCategory.Enabled = cmbSalarySource.Text.ToLower = "средства должника"
        If Not showQueueComboBox Then
            If cmbPaymentType.Text.ToLower.Equals("почасовая оплата") Then
                txtSalary.Enabled = True
                Label7.Text = "руб./час"
            Else
                txtSalary.Enabled = False
                Label7.Text = "руб."
                txtSalary.Text = String.Empty
            End If
            cbRegularity.Visible = False
            cbRegularity.Text = String.Empty
            mtbDateOnContractPay.Visible = False
            mtbDateOnContractPay.Text = String.Empty
            dtpDateOnContractPay.Visible = False
            dtpDateOnContractPay.Text = String.Empty
            cmbDateOnContractPay.Visible = False
            cmbDateOnContractPay.Text = String.Empty
            lblInfoPayment.Visible = False
            lblInfoPayment.Text = String.Empty
            cmbInfoPayment.Visible = False
            cmbInfoPayment.Text = String.Empty
            cmbHolidayPay.Visible = False
            cmbHolidayPay.Text = String.Empty
            ' Overrides the category setting made above the If, so non-fixed types never allow a
            ' category.
            cmbCategory.Enabled = False
            Label16.Visible = False
            Label18.Visible = False
            lblInfoAboutCurClaim.Text = "Создайте вручную текущее требование на оплату услуг привлеченного специалиста, когда будет известна сумма вознаграждения"
        Else
            Label7.Text = "руб."
            txtSalary.Enabled = True
            cbRegularity.Visible = True
            CheckRegularity()

        End If
        CheckEnablePanelRewardCondition()
    End Sub

    ''' <summary>
    ''' The selected index is parsed as a PaymentType value, so the combo order must match the enum
    ''' numbering; the reward panel is hidden only for FreeOfCharge.
    ''' </summary>
    Private Sub CheckEnablePanelRewardCondition()
        Dim selectedPaymentType As PaymentType
        If (cmbPaymentType IsNot Nothing) AndAlso System.Enum.TryParse(CStr(cmbPaymentType.SelectedIndex), selectedPaymentType) AndAlso (pnlRewardCondition IsNot Nothing) Then
            pnlRewardCondition.Visible = Not selectedPaymentType = PaymentType.FreeOfCharge
        End If
    End Sub
    ''' <summary>
    ''' For a saved member with claims the regularity cannot change: any new index is put back to
    ''' the stored one, except while loading.
    ''' </summary>
    Private Sub cbRegularity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbRegularity.SelectedIndexChanged
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim Then
            If cbRegularity.SelectedIndex <> _dsManProcTeam.ManagerProcedureTeam(0).regularity AndAlso Not isOpened Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения типа оплаты, потребуется удалить привлеченного специалиста и создать повторно с требуемым типом оплаты")
                cbRegularity.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).regularity)
            End If
        End If
    End Sub

    Private Sub mtbDealStartDate_TextChanged(sender As Object, e As EventArgs) Handles mtbDealStartDate.TextChanged
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim Then
            ' Compared as short date text, so only a different date, not a different format of the
            ' same date, is reverted.
            If mtbDealStartDate.Text <> _dsManProcTeam.ManagerProcedureTeam(0).starting_date.ToShortDateString Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить привлеченного специалиста и создать повторно с требуемым сроком действия")
                mtbDealStartDate.Text = _dsManProcTeam.ManagerProcedureTeam(0).starting_date
            End If
        End If
    End Sub

    Private Sub cbEventKind_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbEventKind.SelectedIndexChanged
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim Then
            ' The event kind index is compared with the stored enum value, so combo positions must
            ' follow the enum numbering.
            If cbEventKind.SelectedIndex <> _dsManProcTeam.ManagerProcedureTeam(0).expiration_type AndAlso Not isFuzzyEventOpened Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить привлеченного специалиста и создать повторно с требуемым сроком действия")
                cbEventKind.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).expiration_type)
            End If
        End If
    End Sub

    Private Sub mtbDealFinalDate_TextChanged(sender As Object, e As EventArgs) Handles mtbDealFinalDate.TextChanged
        ' Reverted only when an expiration date is stored; a member with an event-based term has
        ' no date to restore.
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isexpiration_dateNull Then
            If mtbDealFinalDate.Text <> _dsManProcTeam.ManagerProcedureTeam(0).expiration_date.ToShortDateString Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить привлеченного специалиста и создать повторно с требуемым сроком действия")
                mtbDealFinalDate.Text = _dsManProcTeam.ManagerProcedureTeam(0).expiration_date
            End If
        End If
    End Sub
    Private Sub cmbEventDesc_TextChanged(sender As Object, e As EventArgs) Handles cmbEventDesc.TextChanged
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim Then
            If cmbEventDesc.Text <> _dsManProcTeam.ManagerProcedureTeam(0).expiration_desc Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить привлеченного специалиста и создать повторно с требуемым сроком действия")
                cmbEventDesc.Text = _dsManProcTeam.ManagerProcedureTeam(0).expiration_desc
            End If
        End If
    End Sub

    Private Sub cmbInfoPayment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInfoPayment.SelectedIndexChanged
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim Then
            ' A null stored payment_info is treated as index 0, both when comparing and when
            ' reverting.
            If (Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull AndAlso cmbInfoPayment.SelectedIndex <> _dsManProcTeam.ManagerProcedureTeam(0).payment_info) OrElse
              (_dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull AndAlso cmbInfoPayment.SelectedIndex <> 0) Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения способа оплаты, потребуется удалить привлеченного специалиста и создать повторно с требуемым способом оплаты")
                If Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull Then
                    cmbInfoPayment.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).payment_info)
                Else
                    cmbInfoPayment.SelectedIndex = 0
                End If
            End If
        End If
    End Sub
    Private Sub chbIsCreateCurClaim_CheckedChanged(sender As Object, e As EventArgs) Handles chbIsCreateCurClaim.CheckedChanged
        cmbQueueName.Enabled = chbIsCreateCurClaim.Checked
    End Sub
    ''' <summary>
    ''' Changing event kind or regularity changes the contract text, the validation and the payment
    ''' date controls.
    ''' </summary>
    Private Sub EventKindOrRegularity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbEventKind.SelectedIndexChanged, cbRegularity.SelectedIndexChanged
        SetContractFieldsInternal()
        CheckRegularity()
    End Sub
    Private Sub CheckRegularity()
        ' A one-time payment uses one fixed date; other regularities use a day of month plus a
        ' weekend rule.
        If cbRegularity.SelectedIndex = 0 Then
            cmbDateOnContractPay.Visible = False
            cmbInfoPayment.Visible = False
            lblInfoPayment.Visible = False
            Label18.Visible = False
            Label16.Visible = True
            cmbHolidayPay.Visible = False
            mtbDateOnContractPay.Visible = True
            dtpDateOnContractPay.Visible = True
        Else
            mtbDateOnContractPay.Visible = False
            dtpDateOnContractPay.Visible = False
            cmbDateOnContractPay.Visible = True
            ' A periodic payment always has a day selected; index 0 is day 1 unless it is the
            ' last-day item.
            If cmbDateOnContractPay.SelectedIndex = -1 Then cmbDateOnContractPay.SelectedIndex = 0
            If cbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Visible = True
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    lblInfoPayment.Text = "последнего месяца каждого квартала"
                Else
                    lblInfoPayment.Text = "числа последнего месяца каждого квартала"
                End If
                cmbInfoPayment.Visible = False
            Else
                lblInfoPayment.Visible = False
                cmbInfoPayment.Visible = True
                ' Clearing the items resets the selection, so the stored payment_info (or 0) is
                ' selected again after the list is refilled.
                cmbInfoPayment.Items.Clear()
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    cmbInfoPayment.Items.AddRange(_dealStartDateInfoText)
                    If Not IsNew AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull Then
                        cmbInfoPayment.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).payment_info)
                    Else
                        cmbInfoPayment.SelectedIndex = 0
                    End If
                Else
                    cmbInfoPayment.Items.AddRange(_dateOnContractPay)
                    If Not IsNew AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull Then
                        cmbInfoPayment.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).payment_info)
                    Else
                        cmbInfoPayment.SelectedIndex = 0
                    End If
                End If
            End If
            Label16.Visible = True
            Label18.Visible = True
            cmbHolidayPay.Visible = True
            ' With no weekend rule chosen the default index is 2, which CreateNewCurrencyClaimRow
            ' treats as moving the payment to the following day.
            If cmbHolidayPay.SelectedIndex = -1 Then
                cmbHolidayPay.SelectedIndex = 2
            End If
        End If
    End Sub

    Private Sub cmbSalarySource_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbSalarySource.KeyPress
        ' The source combo opens its list on key press, click and focus.
        cmbSalarySource.DroppedDown = True
    End Sub

    Private Sub cmbSalarySource_MouseClick(sender As Object, e As MouseEventArgs) Handles cmbSalarySource.MouseClick
        cmbSalarySource.DroppedDown = True
    End Sub

    Private Sub cmbSalarySource_GotFocus(sender As Object, e As EventArgs) Handles cmbSalarySource.GotFocus
        cmbSalarySource.DroppedDown = True
    End Sub

    Private Sub cmbDateOnContractPay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDateOnContractPay.SelectedIndexChanged
        ' The month wording depends on whether the last day or a numbered day is chosen, so the
        ' list is rebuilt and the stored or first option is selected again; quarterly payments
        ' only update the label.
        cmbInfoPayment.Items.Clear()
        If cmbDateOnContractPay.SelectedItem = "Последний день" Then
            If cbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(_dealStartDateInfoText)
                If Not IsNew AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull Then
                    cmbInfoPayment.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).payment_info)
                Else
                    cmbInfoPayment.SelectedIndex = 0
                End If
            End If
        Else
            If cbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "числа последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(_dateOnContractPay)
                If Not IsNew AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Ispayment_infoNull Then
                    cmbInfoPayment.SelectedIndex = CInt(_dsManProcTeam.ManagerProcedureTeam(0).payment_info)
                Else
                    cmbInfoPayment.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the contract text and the OK button in step after any change to a contract field.
    ''' </summary>
    Private Sub SetContractFieldsInternal()
        SetContract()
        btnOk.Enabled = ValidateData()
    End Sub

    Private Sub AddNewCurrencyClaimByManProcTeamId(ByVal manProcTeamId As Guid, ByVal procedureEndDate As DateTime)
        Dim contactId As Guid = Guid.Empty
        ' The claim name joins last, first and middle names with single spaces, skipping empty
        ' parts, for example "Lastname Firstname".
        Dim claimName1 As String = txtLastname.Text
        If Not String.IsNullOrEmpty(txtFirstname.Text) Then
            claimName1 = claimName1 & " " & txtFirstname.Text
        End If
        If Not String.IsNullOrEmpty(txtMiddlename.Text) Then
            claimName1 = claimName1 & " " & txtMiddlename.Text
        End If
        ' An existing contact with the same name and INN is reused; otherwise a contact is created
        ' from the saved team row.
        Dim dsContact = BO.ContactBO.ExistsByNameINN(claimName1, txtINN.Text)
        If dsContact.Contact.Count = 0 Then
            contactId = BO.ContactBO.CreateContactOnManagerProcedureTeam(_dsManProcTeam.ManagerProcedureTeam(0))
        Else
            contactId = dsContact.Contact.Item(0).contact_id
        End If

        Dim currentKindDate As Date
        Dim currentPayDate As Date
        If DateIsValid(mtbDealStartDate, False) Then
            currentPayDate = Util.ParseDate(mtbDealStartDate.Text)
        Else
            If Not cbRegularity.SelectedItem.Equals(ContractRegularity.OneTime) Then
                Alert.Info(Me, "Необходимо заполнить дату начала действия договора")
                DialogResult = Windows.Forms.DialogResult.None
                Cursor = Cursors.Default
                Exit Sub
            End If
        End If
        ' Every numbering query and the final create use this transaction. It is committed only
        ' when rows were built, rolled back on error, and always disposed.
        Dim cn = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        ' For the event kind at index 1 only the first description has an end date, which the
        ' caller passes in as procedureEndDate.
        If cbEventKind.SelectedIndex = 1 Then
            If cmbEventDesc.SelectedIndex = 0 Then
                currentKindDate = procedureEndDate
            End If
        Else
            If DateIsValid(mtbDealFinalDate, False) Then
                currentKindDate = CDate(mtbDealFinalDate.Text())
            End If
        End If
        Dim dtBeginContractDate As Date
        If DateIsValid(mtbDateOnContractPay, False) Then
            dtBeginContractDate = Util.ParseDate(mtbDealStartDate.Text)
        End If
        Dim creditorNo As Byte = 0
        ' Queue type ids by selected queue: index 0 gives 11, index 1 gives 14 with monthly
        ' payment or 13 without, index 2 (only without monthly payment) gives 14.
        Dim claimQueueTypeId As Integer = 11
        If cmbQueueName.SelectedIndex = 1 AndAlso isMonthlyPayment Then
            claimQueueTypeId = 14
        End If
        If cmbQueueName.SelectedIndex = 1 AndAlso Not isMonthlyPayment Then
            claimQueueTypeId = 13
        End If
        If cmbQueueName.SelectedIndex = 2 AndAlso Not isMonthlyPayment Then
            claimQueueTypeId = 14
        End If
        Try
            ' A one-time payment makes a single claim for the full salary.
            If cbRegularity.SelectedIndex = 0 Then
                CreateNewCurrencyClaimRow(contactId, claimName1, creditorNo,
                    claimQueueTypeId, dtBeginContractDate, currentKindDate, cn, manProcTeamId, Convert.ToDouble(CDec(txtSalary.Text)))
            ElseIf cbRegularity.SelectedIndex = 2 Then
                ' Quarterly periods start on the first day of each calendar quarter from the start
                ' date's quarter, until a quarter begins after the end date.
                Dim startDateYearMonthBetween As New Date(currentPayDate.Year, GetQuarterMonth(currentPayDate), 1)

                While startDateYearMonthBetween.CompareTo(currentKindDate) <= 0
                    Dim startDateNewCurDemands = startDateYearMonthBetween

                    Dim endDateNewCurDemands = startDateYearMonthBetween.AddMonths(3).AddDays(-1)

                    Dim salaryOfQuarter = Convert.ToDouble(CDec(txtSalary.Text))
                    Dim countDayInOherQuartar As Boolean = True
                    Dim dayInQuartalCount As Long = DateAndTime.DateDiff(DateInterval.Day, startDateNewCurDemands, endDateNewCurDemands) + 1

                    If startDateNewCurDemands < currentPayDate Then
                        startDateNewCurDemands = currentPayDate
                        countDayInOherQuartar = False
                    End If
                    If endDateNewCurDemands > currentKindDate Then
                        endDateNewCurDemands = currentKindDate
                        countDayInOherQuartar = False
                    End If
                    ' Proration example: quarter 01.01.2024 to 31.03.2024 has 91 days; a start of
                    ' 15.02.2024 leaves 46 days, so a salary of 91000 becomes 91000 / 91 * 46 =
                    ' 46000.
                    If countDayInOherQuartar = False AndAlso _isDualPayment = True Then
                        salaryOfQuarter = (salaryOfQuarter / dayInQuartalCount) * _
                                          (DateAndTime.DateDiff(DateInterval.Day, startDateNewCurDemands,
                                                                endDateNewCurDemands) + 1)
                    End If

                    ' The claim date argument is the period's last day, clipped to the end date;
                    ' CreateNewCurrencyClaimRow takes its month and places the payment day in it.
                    CreateNewCurrencyClaimRow(contactId, claimName1, creditorNo,
                                              claimQueueTypeId, endDateNewCurDemands, currentKindDate, cn, manProcTeamId, salaryOfQuarter)

                    startDateYearMonthBetween = startDateYearMonthBetween.AddMonths(3)
                End While
            Else
                ' When payment is in the following month every period moves one month later; for
                ' example a term 10.03 to 20.05 pays for April, May and June.
                If cmbInfoPayment.SelectedIndex = 0 Then
                    currentPayDate = currentPayDate.AddMonths(1)
                    currentKindDate = currentKindDate.AddMonths(1)
                End If

                For Each paymentMonth In Util.GetMonthsBetweenTwoDate(currentPayDate, currentKindDate)
                    Dim currentSalary As Double = Convert.ToDouble(CDec(txtSalary.Text))
                    ' Only the first and last payment months are prorated. Example with salary
                    ' 31000 and start 10.03 in a 31-day March: 31000 / 31 * 22 = 22000 for the
                    ' first month.
                    If _isDualPayment = True Then
                        If paymentMonth.Year = currentPayDate.Year AndAlso paymentMonth.Month = currentPayDate.Month Then
                            Dim daysInMonth As Integer = Date.DaysInMonth(CDate(mtbDealStartDate.Text).Year, CDate(mtbDealStartDate.Text).Month)
                            currentSalary = Convert.ToDouble(CDec(txtSalary.Text) / daysInMonth * dayPaymentCount)
                        ElseIf paymentMonth.Year = currentKindDate.Year AndAlso paymentMonth.Month = currentKindDate.Month Then
                            Dim daysInMonth As Integer = 0
                            If DateIsValid(mtbDealFinalDate, False) Then
                                daysInMonth = Date.DaysInMonth(CDate(mtbDealFinalDate.Text).Year, CDate(mtbDealFinalDate.Text).Month)
                            Else
                                daysInMonth = Date.DaysInMonth(procedureEndDate.Year, procedureEndDate.Month)
                            End If
                            currentSalary = Convert.ToDouble(CDec(txtSalary.Text) / daysInMonth * monthsPaymentDayCount)
                        End If
                    End If
                    CreateNewCurrencyClaimRow(contactId, claimName1, creditorNo,
                                              claimQueueTypeId, paymentMonth, currentKindDate, cn, manProcTeamId, currentSalary)
                Next paymentMonth
            End If

            ' Nothing is written unless at least one claim and a registry row were built; the
            ' section is refreshed after the commit.
            If _dsCreditorRegistry.CreditorClaim.Count > 0 AndAlso _dsCreditorRegistry.CreditorRegistry.Count > 0 Then
                BO.CreditorClaimBO.Create(_dsCreditorRegistry, "", cn)
                cn.Commit()
                AMABaseController.Instance.DoCommand("Refresh")
            End If
        Catch ex As Exception
            If cn.Connection IsNot Nothing Then cn.Rollback()
            Alert.Error("Ошибка при создании текущих требований для привлеченного специалиста", ex)
        Finally
            cn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first month of the date's quarter; for example 5 (May) gives 4 and 11 gives 10.
    ''' </summary>
    Private Function GetQuarterMonth(ByVal sentDateTime As DateTime) As Integer
        Select Case sentDateTime.Month
            Case 1, 2, 3
                Return 1
            Case 4, 5, 6
                Return 4
            Case 7, 8, 9
                Return 7
            Case Else
                Return 10
        End Select
    End Function
    ''' <summary>
    ''' Adds one claim row and, when needed, a registry row to _dsCreditorRegistry; nothing is saved
    ''' here. The manProcedureTypeId parameter is the queue type id and hides the field of the same
    ''' name.
    ''' </summary>
    Private Sub CreateNewCurrencyClaimRow(ByVal contactId As Guid, ByVal claimName As String, ByVal creditorNo As Byte, ByVal manProcedureTypeId As Integer, ByVal claimPeriodDate As Date, ByVal dtContractEndDate As Date, ByVal cn As IDbTransaction, ByVal manProcTeamId As Guid, ByVal currentSalary As Double)
        Dim currentPaymentDate As Date
        Dim row As CreditorRegistryDS.CreditorClaimRow = BO.CreditorClaimBO.NewCreditorClaimRow(_dsCreditorRegistry)

        ' A one-time claim is dated from the payment date box; periodic claims get a payment day
        ' inside claimPeriodDate's month.
        If cbRegularity.SelectedIndex = 0 Then
            If DateIsValid(mtbDateOnContractPay, False) Then
                currentPaymentDate = CDate(mtbDateOnContractPay.Text())
            End If
            row.claim_date = currentPaymentDate
            row.claim_sum = currentSalary
        Else
            currentPaymentDate = dtContractEndDate
            Dim calendarManager As New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
            Dim IndexExcClndr = calendarManager.GetCalendarIndexByYear(claimPeriodDate.Year)
            Dim DayPay As Integer = 0
            If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                DayPay = Date.DaysInMonth(claimPeriodDate.Year, claimPeriodDate.Month)
            Else
                DayPay = cmbDateOnContractPay.SelectedIndex + 1
            End If

            ' Without a work calendar for the year the payment day is used as is, with no weekend
            ' shift.
            If IndexExcClndr = -1 Then
                Dim cmpltSt = New Date(claimPeriodDate.Year, claimPeriodDate.Month, DayPay)
                row.claim_date = cmpltSt
            Else
                Dim arrWorkDay = calendarManager.Years(IndexExcClndr).GetHolidaysInMonth(claimPeriodDate.Month)
                Dim dayPayOfContractDate As Date = claimPeriodDate
                Dim daysBeforeOrAfterWeekendOrHoliday As Integer = 0
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    daysBeforeOrAfterWeekendOrHoliday = Date.DaysInMonth(claimPeriodDate.Year, claimPeriodDate.Month)
                    dayPayOfContractDate = _
                    New Date(claimPeriodDate.Year, claimPeriodDate.Month, daysBeforeOrAfterWeekendOrHoliday)
                Else
                    daysBeforeOrAfterWeekendOrHoliday = cmbDateOnContractPay.SelectedIndex + 1
                    dayPayOfContractDate = _
                        New Date(claimPeriodDate.Year, claimPeriodDate.Month, daysBeforeOrAfterWeekendOrHoliday)
                End If
                ' Index 1 moves the payment to the previous day and index 2 to the next, repeated
                ' while the day is in that month's holiday list. For example a day 10 that is a
                ' holiday, followed by a working day 11, gives 11 with index 2; crossing into
                ' another month reloads that month's holidays.
                If cmbHolidayPay.SelectedIndex = 1 OrElse cmbHolidayPay.SelectedIndex = 2 Then
                    While arrWorkDay.Contains(daysBeforeOrAfterWeekendOrHoliday)
                        If cmbHolidayPay.SelectedIndex = 1 Then
                            dayPayOfContractDate = dayPayOfContractDate.AddDays(-1)
                            daysBeforeOrAfterWeekendOrHoliday = dayPayOfContractDate.Day
                        ElseIf cmbHolidayPay.SelectedIndex = 2 Then
                            dayPayOfContractDate = dayPayOfContractDate.AddDays(1)
                            daysBeforeOrAfterWeekendOrHoliday = dayPayOfContractDate.Day
                        End If

                        IndexExcClndr = calendarManager.GetCalendarIndexByYear(dayPayOfContractDate.Year)

                        If Not IndexExcClndr = -1 Then
                            arrWorkDay = _
                                calendarManager.Years(IndexExcClndr).GetHolidaysInMonth(dayPayOfContractDate.Month)
                        Else
                            row.claim_date = New Date(dayPayOfContractDate.Year, dayPayOfContractDate.Month, DayPay)
                            Exit While
                        End If
                    End While
                End If
                Dim cmpltSt = New Date(dayPayOfContractDate.Year, dayPayOfContractDate.Month,
                                       daysBeforeOrAfterWeekendOrHoliday)
                row.claim_date = cmpltSt
            End If
            row.claim_sum = currentSalary
        End If

        row.include = True
        row.manproc_id = _manProcId
        row._part = 1
        row._name = claimName
        ' Line and claim numbers are read through the open transaction, for the queue given by
        ' manProcedureTypeId.
        row.number_line = BO.CreditorClaimBO.GetNextNumberLine(_manProcId, CByte(manProcedureTypeId), 0, Guid.Empty, cn)
        row.claim_no = BO.CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, CByte(manProcedureTypeId), cn)

        If Not cmbCategory.SelectedItem Is Nothing Then
            row.commitment = cmbCategory.SelectedItem.ToString
        End If
        row.man_proc_team_id = manProcTeamId
        Dim numberString As String = String.Empty
        ' The claim text is built from the deal fields, for example "<kind> № 12 от 01.02.2024
        ' г."; missing parts are left out.
        If Not String.IsNullOrEmpty(txtKind.Text) Then
            numberString = txtKind.Text
        End If
        If Not String.IsNullOrEmpty(txtDealNumber.Text) Then
            numberString = numberString & " № " & txtDealNumber.Text
        End If
        If DateIsValid(mtbDealDate, False) Then
            numberString = numberString & " от " & mtbDealDate.Text & " г."
        End If
        row.claim = numberString

        row._contact_id = contactId

        ' Looks up this creditor's registry entry in the same queue and loads it into
        ' _dsCreditorRegistry.
        BO.CreditorRegistryBO.GetByCreditor(_manProcId, CByte(manProcedureTypeId), _
                                      creditorNo, row._contact_id, _dsCreditorRegistry, False, cn)
        ' With no registry entry a new one is created, dated like this claim; otherwise the claim
        ' links to the first registry row in the dataset.
        If _dsCreditorRegistry.CreditorRegistry.Count = 0 Then
            'Новый реестр
            Dim _newReestrRow As CreditorRegistryDS.CreditorRegistryRow = BO.CreditorRegistryBO.NewCreditorRegistryRow(
                _dsCreditorRegistry)
            row.registry_id = _newReestrRow.registry_id
            _newReestrRow.manproc_id = _manProcId
            _newReestrRow.queue = CByte(manProcedureTypeId)
            _newReestrRow.part = creditorNo
            _newReestrRow.creditor_no = BO.CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactId, cn)
            _newReestrRow.number_line = BO.CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(manProcedureTypeId), _
                                                                          creditorNo, Guid.Empty, cn)
            _newReestrRow.contact_id = contactId
            _newReestrRow.date_in = row.claim_date
            _dsCreditorRegistry.CreditorRegistry.AddCreditorRegistryRow(_newReestrRow)
            'Конец реестр
        Else
            row.registry_id = _dsCreditorRegistry.CreditorRegistry.Item(0).registry_id
        End If
        row.Setclaim_ref_idNull()
        ' The claim's queue is copied from the registry row it links to.
        row._queue = _dsCreditorRegistry.CreditorRegistry.Item(0).queue
        _dsCreditorRegistry.CreditorClaim.AddCreditorClaimRow(row)
    End Sub

    Private Sub lnkLblExtendContract_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLblExtendContract.LinkClicked

        ' Extending needs a strict term: the event kind at index 1 and an incomplete start or end
        ' date both stop here.
        If cbEventKind.SelectedIndex = 1 Then
            Alert.Info(Me, "Для продления договора с привлеченным специалистом необходимо указать дату окончания действия договора")
            Return
        End If
        If Not DateIsValid(mtbDealStartDate, False) OrElse Not DateIsValid(mtbDealFinalDate, False) Then
            Alert.Info(Me, "Для продления договора с привлеченным специалистом необходимо указать срок действия договора")
            Return
        End If
        Dim dealNumberString As String = String.Empty

        If Not String.IsNullOrEmpty(txtDealNumber.Text) Then
            dealNumberString = dealNumberString & " № " & txtDealNumber.Text
        End If
        If DateIsValid(mtbDealDate, False) Then
            dealNumberString = dealNumberString & " от " & mtbDealDate.Text
        End If

        Dim contractDateString As String = "с " & mtbDealStartDate.Text & " по " & mtbDealFinalDate.Text
        Dim contractPaymentTypeString As String = String.Empty

        ' Payment type 0 is a fixed sum described per month, per quarter or once; type 1 is
        ' hourly; any other type is described with the percent caption.
        If cmbPaymentType.SelectedIndex.Equals(0) Then
            If cbRegularity.SelectedItem = "ежемесячно" Then
                contractPaymentTypeString = contractPaymentTypeString & txtSalary.Text & " рублей в месяц"
            ElseIf cbRegularity.SelectedItem = "ежеквартально" Then
                contractPaymentTypeString = contractPaymentTypeString & txtSalary.Text & " рублей в квартал"
            Else
                contractPaymentTypeString = contractPaymentTypeString & txtSalary.Text & " рублей"
            End If
        Else
            If cmbPaymentType.SelectedIndex.Equals(1) Then
                contractPaymentTypeString = contractPaymentTypeString & txtSalary.Text & " рублей в час"
            Else
                If cmbPaymentType.SelectedIndex.Equals(2) Then
                    contractPaymentTypeString = contractPaymentTypeString & PaymentTypeName(PaymentType.Percent)
                Else
                    contractPaymentTypeString = contractPaymentTypeString & PaymentTypeName(PaymentType.Percent)
                End If
            End If
        End If

        ' The agreement forms receive the current terms of the contract; date and number stay
        ' empty for the form to fill in.
        Dim contractInfo As New AdditionalContractInfo

        If Not String.IsNullOrEmpty(txtKind.Text) Then
            contractInfo.NameContract = txtKind.Text
        End If
        contractInfo.DateContract = String.Empty
        contractInfo.NumberContract = String.Empty
        contractInfo.Amount = txtSalary.Text
        If cmbPaymentType.Visible Then
            contractInfo.PaymentType = cmbPaymentType.SelectedItem.ToString
        Else
            contractInfo.PaymentType = String.Empty
        End If
        contractInfo.Regularity = cbRegularity.SelectedItem.ToString
        If cmbInfoPayment.Visible Then
            contractInfo.PaymentInfo = cmbInfoPayment.SelectedItem.ToString
        Else
            contractInfo.PaymentInfo = String.Empty
        End If


        If cbRegularity.SelectedIndex <> 0 Then
            contractInfo.DatePay = cmbDateOnContractPay.SelectedItem.ToString
            contractInfo.HolidayPay = cmbHolidayPay.SelectedItem.ToString
        Else
            contractInfo.DatePay = mtbDateOnContractPay.Text
        End If
        If cmbCategory.Visible AndAlso Not cmbCategory.SelectedItem Is Nothing Then
            contractInfo.Category = cmbCategory.SelectedItem.ToString
        End If
        Dim claimName = txtLastname.Text
        If Not String.IsNullOrEmpty(txtFirstname.Text) Then
            claimName = claimName & " " & txtFirstname.Text
        End If
        If Not String.IsNullOrEmpty(txtMiddlename.Text) Then
            claimName = claimName & " " & txtMiddlename.Text
        End If
        ' Without stored agreements the single agreement form opens first; cancelling it aborts,
        ' and OK stores a one-item JSON list.
        If (String.IsNullOrEmpty(isChangingAdditionalContract)) Then
            Dim extendContractForm As New AdditionalAgreementForm(contractInfo, Me.isNewCurrencyClaimCreatedChbxValue, _manProcId, _manProcTeamId, claimName, _dsManProcTeam, Me.manProcedureTypeId, Me.numberCur, True)
            extendContractForm.ShowDialog(Me)
            If (extendContractForm.DialogResult = DialogResult.Cancel) Then Exit Sub
            If (extendContractForm.DialogResult = DialogResult.OK) Then
                Dim listContractDateChange As New List(Of Procedures.AdditionalContractInfo)
                listContractDateChange.Add(extendContractForm._editedContractInfo)
                isChangingAdditionalContract = JsonConvert.SerializeObject(listContractDateChange)
                GetFirstManProcTeamRow.additional_contract = isChangingAdditionalContract
            End If
        End If
        'Новый реестр
        Dim terminationAgreementValueChange As New AdditionalAgreementsForm(_manProcTeamId, dealNumberString, contractDateString, contractPaymentTypeString, contractInfo, Me.isChangingAdditionalContract, claimName, Me.isNewCurrencyClaimCreatedChbxValue, _manProcId, _dsManProcTeam, Me.manProcedureTypeId, Me.numberCur, cbTerminated.Checked)
        ' The list form edits the full agreement list; on OK its JSON replaces the field and the
        ' row value, and the contract text is regenerated from it.
        terminationAgreementValueChange.ShowDialog(Me)
        If terminationAgreementValueChange.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Me.isChangingAdditionalContract = terminationAgreementValueChange._agreementsJson
            GetFirstManProcTeamRow.additional_contract = Me.isChangingAdditionalContract
            txtContract.Text = GetContractValue()
        End If
        ' Agreements or termination may have changed, so the link's visibility is recalculated.
        lnkLblExtendContract.Visible = CheckEnableExtendedContract()
    End Sub
    Private Sub cmbPaymentType_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbPaymentType.SelectionChangeCommitted
        ' A saved member with claims can only have a fixed sum; any other choice goes back to the
        ' last index and CheckPaymentType is skipped.
        If Not IsNew AndAlso lblInfoAboutCurClaim.Visible AndAlso Not _dsManProcTeam.ManagerProcedureTeam(0).Isis_create_cur_claimNull AndAlso _dsManProcTeam.ManagerProcedureTeam(0).is_create_cur_claim AndAlso cmbPaymentType.SelectedIndex <> 0 AndAlso Not cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then

            cmbPaymentType.SelectedIndex = _indChangePaymentType
            Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения типа оплаты, потребуется удалить привлеченного специалиста и создать повторно с требуемым источником оплаты")
            Exit Sub
        End If

        CheckPaymentType()
    End Sub

    Private Sub cmbPaymentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaymentType.SelectedIndexChanged
        _indChangePaymentType = cmbPaymentType.SelectedIndex
    End Sub

    Private Sub CategoryCurrentDemands()
        ' Reads the categories of type "E" once, then finds the eleven current-demand categories
        ' in the same order as the cmbCategory items.
        Dim ds As AccountDS = BO.AccountCategoryBO.GetByType("E")
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Courtexpenses), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Pfr), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Fsr), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Fss), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Vats), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Fms), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Minprirod), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Mchs), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Publication), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Assistant), ds))
        listCategoryCurrentDemands.Add(BO.AccountCategoryBO.GetIdForManProcTeamByCategoryName(CategoryManProcTeamName(ManProcTeamCategoryName.Other), ds))
    End Sub

    Private Sub cbTerminated_CheckedChanged(sender As Object, e As EventArgs) Handles cbTerminated.CheckedChanged
        ' Validation runs after the box is enabled or disabled, so a disabled date is marked
        ' valid; a newly checked box then shows the stored date, or today when none is stored.
        mtbTerminationDate.Enabled = cbTerminated.Checked
        lnkLblTermination.Visible = cbTerminated.Checked
        lnkLblExtendContract.Visible = CheckEnableExtendedContract()
        btnOk.Enabled = ValidateData()
        If cbTerminated.Checked Then mtbTerminationDate.Text = If(GetFirstManProcTeamRow.Isterminated_dateNull, DateTime.Now, GetFirstManProcTeamRow.terminated_date)

    End Sub

    Private Sub mtbTerminationDate_TextChanged(sender As Object, e As EventArgs) Handles mtbTerminationDate.TextChanged
        ' The termination date is kept in the row as it is typed; an invalid text stores null, and
        ' OK reads this row value when saving.
        If (GetFirstManProcTeamRow IsNot Nothing) Then
            If DateIsValid(mtbTerminationDate, False) Then
                GetFirstManProcTeamRow.terminated_date = CDate(mtbTerminationDate.Text)
            Else
                GetFirstManProcTeamRow.Setterminated_dateNull()
            End If

            btnOk.Enabled = ValidateData()
        End If
    End Sub

    Private Sub lnkLblTermination_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLblTermination.LinkClicked
        If GetFirstManProcTeamRow Is Nothing Then Return
        ' A cancelled edit returns Nothing and changes nothing; otherwise the JSON is stored on
        ' the row, an effective date becomes the termination date, and the link text is refreshed.
        Dim info As TerminationAgreementInfo = TerminationAgreementHelper.EditTerminationAgreement(GetFirstManProcTeamRow, NeedChangeCloseDate, Me)
        If info Is Nothing Then Return
        GetFirstManProcTeamRow.termination_agreement = JsonConvert.SerializeObject(info)
        If info.EffectiveDate.HasValue Then mtbTerminationDate.Text = info.EffectiveDate.Value
        lnkLblTermination.Text = TerminationAgreementHelper.GetAgreementDescription(info)
    End Sub
End Class
End Namespace
