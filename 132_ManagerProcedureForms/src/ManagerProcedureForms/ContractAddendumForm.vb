' A dialog that edits an addendum to a hired specialist's contract and, for a new fixed-sum
' addendum, creates the matching current claims. Load copies _sourceContract into the controls,
' and change handlers keep the payment controls and the OK button in step. For an existing
' addendum that already has claims, the handlers block changes to payment type, regularity, term
' dates and pay options. On OK, btnOK_Click writes the controls into _editedContract and may call
' CreateCurrentClaims. That method confirms with the user, sets _proportionalPay, then calls
' RegisterClaims, which stages rows in the shared _creditorRegistryDS through the monthly,
' quarterly and per-claim builders and saves them in one transaction.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class ContractAddendumForm
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ContractAddendumForm))

    ''' <summary>
    ''' Receives the control values in btnOK_Click. For a new addendum it starts as a fresh object.
    ''' Otherwise it is the contractInfo given to the constructor, so its PaymentType and Amount
    ''' also serve as the values before editing.
    ''' </summary>
    Public _editedContract As New AdditionalContractInfo
    ''' <summary>
    ''' Items for cmbInfoPayment when a numbered pay day is chosen. Index 0 is the following-month
    ''' option, which CreateMonthlyClaims and CreateCurrentClaims treat as a one-month shift of
    ''' every claim.
    ''' </summary>
    Dim _payDayInfoItems As Object() = New Object() {"число месяца, следующего за месяцем оказания услуг", "число месяца оказания услуг"}
    ''' <summary>
    ''' The same two options, worded for the last-day pay choice and kept in the same order, so
    ''' index 0 still means the following month.
    ''' </summary>
    Dim _lastDayInfoItems As Object() = New Object() {"месяца, следующего за месяцем оказания услуг", "месяца оказания услуг"}
    ''' <summary>
    ''' Gates claim creation on OK and every edit lock in the change handlers; when False, an
    ''' existing addendum can be edited freely.
    ''' </summary>
    Dim _withClaims As Boolean = False
    ''' <summary>
    ''' Staging area for claim and registry rows. AddClaimRow appends to it on each CreateClaim
    ''' call, RegisterClaims saves it only when both tables have rows, and CreateCurrentClaims later
    ''' matches grid rows against its claims.
    ''' </summary>
    Dim _creditorRegistryDS As New CreditorRegistryDS
    ''' <summary>
    ''' Written as manproc_id on every claim and registry row and passed to every numbering call.
    ''' </summary>
    Dim _manprocId As Guid = Guid.Empty
    Dim _relatedId As Guid = Guid.Empty
    ''' <summary>
    ''' Looked up together with the team's INN to find or create the contact, and written as each
    ''' claim's _name.
    ''' </summary>
    Dim _contactName As String = String.Empty
    ''' <summary>
    ''' Only the first ManagerProcedureTeam row is used; it supplies team_id, the INN and, when no
    ''' contact matches, the data for a new contact.
    ''' </summary>
    Dim _teamDS As New ManagerProcedureTeamDS
    ''' <summary>
    ''' Queue number for the claims and their registry row. The parameterless constructor leaves it
    ''' at this default.
    ''' </summary>
    Dim _queue As Integer = 11
    ''' <summary>
    ''' Appended to the confirmation message after the claim count.
    ''' </summary>
    Dim _queueText As String = " первой очереди"
    ''' <summary>
    ''' Set by the proration question in CreateCurrentClaims before RegisterClaims runs. The monthly
    ''' and quarterly builders read it to prorate partial periods; a whole-month term leaves it at
    ''' its current value.
    ''' </summary>
    Dim _proportionalPay As Boolean = False
    ''' <summary>
    ''' Supplies the values shown on load. The date-lock handlers restore these dates, and
    ''' CreateCurrentClaims compares the amount and pay date against it.
    ''' </summary>
    Dim _sourceContract As New AdditionalContractInfo
    Dim _isNew As Boolean = True
    ''' <summary>
    ''' Index recorded by SelectedIndexChanged; the commit handler puts the combo back to it when a
    ''' change is refused.
    ''' </summary>
    Dim _lastPaymentTypeIndex As Integer = -1
    Dim _regularityChanged As Boolean = False
    Dim _holidayPaySet As Boolean = False
    Dim _infoPaymentSet As Boolean = False
    ''' <summary>
    ''' Index restored by cmbRegularity_SelectionChangeCommitted when a regularity change is
    ''' refused.
    ''' </summary>
    Dim _lastRegularityIndex As Integer = -1
    ''' <summary>
    ''' Index restored by cmbHolidayPay_SelectionChangeCommitted.
    ''' </summary>
    Dim _lastHolidayPayIndex As Integer = -1
    ''' <summary>
    ''' Index restored by cmbInfoPayment_SelectionChangeCommitted.
    ''' </summary>
    Dim _lastInfoPaymentIndex As Integer = -1
    ''' <summary>
    ''' On a new addendum, once this is True, contract-date edits are no longer copied into the
    ''' start date.
    ''' </summary>
    Dim _startDateEdited As Boolean = False

    ''' <summary>
    ''' Leaves every field at its default: a new addendum, an empty source contract, no claims and
    ''' the default queue.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The lists are bound before Load runs, because Load selects items by value and needs them
        ' in place. Later code tells the regularity cases apart only by index: 0 is a single
        ' claim, 2 is quarterly, anything else monthly.
        cmbRegularity.DataSource = OBVEVO.Data.DBCommon.ContractRegularityNames()
        cmbPaymentType.DataSource = OBVEVO.Data.DBCommon.PaymentTypeNames()
    End Sub

    ''' <summary>
    ''' Casts the controller singleton to MainController, so it throws InvalidCastException when the
    ''' instance is of another type.
    ''' </summary>
    Protected ReadOnly Property AMAState() As Global.CreditorClaims.WorkspaceState
        Get
            Return (CType(AMABaseController.Instance, MainController)).AMAState
        End Get
    End Property

    ''' <summary>
    ''' When isNew is False, _editedContract becomes contractInfo itself, and OK writes straight
    ''' into the object the caller passed. For a new addendum, Load leaves the name box empty.
    ''' </summary>
    Public Sub New(ByVal contractInfo As AdditionalContractInfo, ByVal withClaims As Boolean, ByVal manprocId As Guid, ByVal relatedId As Guid, ByVal contactName As String, ByVal teamDS As ManagerProcedureTeamDS, ByVal queue As Integer, ByVal queueText As String, Optional ByVal isNew As Boolean = True)
        InitializeComponent()
        cmbRegularity.DataSource = OBVEVO.Data.DBCommon.ContractRegularityNames()
        cmbPaymentType.DataSource = OBVEVO.Data.DBCommon.PaymentTypeNames()
        _withClaims = withClaims
        _manprocId = manprocId
        _relatedId = relatedId
        _contactName = contactName
        _teamDS = teamDS
        _queue = queue
        _queueText = queueText
        _sourceContract = contractInfo
        _isNew = isNew
        If Not isNew Then
            _editedContract = contractInfo
        End If
    End Sub

    ''' <summary>
    ''' Copies the source contract into the controls before any visibility update, so that
    ''' UpdatePaymentTypeControls and ValidateForm see the loaded payment type, regularity and
    ''' amount.
    ''' </summary>
    Private Sub ContractAddendumForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Not _isNew Then
            txtNameContract.Text = _sourceContract.NameContract
        End If
        txtNumber.Text = _sourceContract.NumberContract
        mtbDateContract.Text = _sourceContract.DateContract
        mtbDateStart.Text = _sourceContract.DateStart
        mtbDateFinish.Text = _sourceContract.DateFinish
        cmbPaymentType.SelectedItem = _sourceContract.PaymentType
        txtSalary.Text = _sourceContract.Amount
        cmbRegularity.SelectedItem = _sourceContract.Regularity
        cmbDateOnContractPay.SelectedItem = _sourceContract.DatePay
        cmbInfoPayment.SelectedItem = _sourceContract.PaymentInfo
        cmbHolidayPay.SelectedItem = _sourceContract.HolidayPay
        txtNote.Text = _sourceContract.Notes
        ' With regularity index 0 the pay date is a free date, so it goes into the masked box;
        ' otherwise it is one of the listed day choices.
        If cmbRegularity.SelectedIndex = 0 Then
            mtbDateOnContractPay.Text = _sourceContract.DatePay
        Else
            cmbDateOnContractPay.SelectedItem = _sourceContract.DatePay
        End If
        ' Runs after every value is set, so the visible pay-date control matches the loaded
        ' regularity; OK stays disabled until the loaded values validate.
        UpdatePaymentTypeControls()
        btnOK.Enabled = ValidateForm()

    End Sub

    ''' <summary>
    ''' Setting DialogResult to None on any refusal keeps the dialog open. Claims are generated only
    ''' after every field has been copied into _editedContract.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try

            ' Existing claims are not updated automatically. Changing the amount of an existing
            ' addendum that has claims therefore asks first, and declining writes nothing.
            If Not _isNew AndAlso _withClaims AndAlso Not _editedContract.Amount = txtSalary.Text.Trim Then
                If Not Alert.YesNo(Me, "Для данного соглашения созданы текущие требования. Внесенные изменения необходимо будет внести в текущие требования вручную. Продолжить сохранение?") Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Cursor = Cursors.Default
                    Return
                End If
            End If
            _editedContract.NameContract = txtNameContract.Text
            _editedContract.NumberContract = txtNumber.Text

            ' Dates are copied only when the masked text is a valid date. An empty or partial date
            ' leaves the earlier value in _editedContract: the old date for an existing addendum,
            ' the default for a new one.
            If ValidationContext.DateIsValid(mtbDateContract, False) Then
                _editedContract.DateContract = mtbDateContract.Text
            End If
            If ValidationContext.DateIsValid(mtbDateStart, False) Then
                _editedContract.DateStart = mtbDateStart.Text
            End If
            If ValidationContext.DateIsValid(mtbDateFinish, False) Then
                _editedContract.DateFinish = mtbDateFinish.Text
            End If
            _editedContract.PaymentType = cmbPaymentType.SelectedItem
            _editedContract.Amount = txtSalary.Text
            _editedContract.Regularity = cmbRegularity.SelectedItem
            ' The pay date comes from whichever control is visible: the day list for periodic
            ' regularity, the masked date for a single payment.
            If cmbDateOnContractPay.Visible Then
                _editedContract.DatePay = cmbDateOnContractPay.SelectedItem
            Else
                If ValidationContext.DateIsValid(mtbDateOnContractPay, False) Then
                    _editedContract.DatePay = mtbDateOnContractPay.Text
                End If
            End If
            _editedContract.PaymentInfo = cmbInfoPayment.SelectedItem
            _editedContract.HolidayPay = cmbHolidayPay.SelectedItem
            _editedContract.Notes = txtNote.Text
            ' Claims are generated only for a new fixed-sum addendum when _withClaims is set. A
            ' new fixed-sum addendum without it only gets a reminder, and existing addenda never
            ' create claims here.
            If _withClaims AndAlso cmbPaymentType.SelectedItem.ToString.Equals("Фиксированная сумма") AndAlso _isNew Then
                CreateCurrentClaims()
            Else
                If cmbPaymentType.SelectedItem.ToString.Equals("Фиксированная сумма") AndAlso _isNew Then
                    Alert.Info(Me, "Для данного соглашения необходимо вручную создать текущее требование в разделе """"Денежные операции"""".")
                End If
            End If
        Catch ex As Exception
            ' Any exception is reported and keeps the dialog open. Finally resets the cursor on
            ' every path, including the early Return.
            Alert.ShowErrorBox(ex, Nothing)
            DialogResult = Windows.Forms.DialogResult.None
            Return
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Once an existing fixed-sum addendum has claims, switching to another non-zero, non-fixed
    ''' payment type is undone with a warning; every other change refreshes the dependent controls.
    ''' </summary>
    Private Sub cmbPaymentType_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPaymentType.SelectionChangeCommitted
        If Not _isNew Then
            If _withClaims AndAlso cmbPaymentType.SelectedIndex <> 0 AndAlso Not cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") AndAlso _editedContract.PaymentType.ToLower.Equals("фиксированная сумма") Then
                cmbPaymentType.SelectedIndex = _lastPaymentTypeIndex
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения типа оплаты услуг, потребуется удалить запись дополнительного соглашения и создать повторно с требуемым типом оплаты")
            Else
                UpdatePaymentTypeControls()
            End If

        Else
            UpdatePaymentTypeControls()
        End If
    End Sub

    Private Sub cmbPaymentType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPaymentType.SelectedIndexChanged
        ' Runs on every index change, programmatic ones included, so the value restored on refusal
        ' is the last index recorded here.
        _lastPaymentTypeIndex = cmbPaymentType.SelectedIndex
    End Sub

    ''' <summary>
    ''' Restoring the source date raises TextChanged again, but the text then equals the source, so
    ''' the warning is not repeated.
    ''' </summary>
    Private Sub mtbDateStart_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateStart.TextChanged
        If Not _isNew Then
            If _withClaims AndAlso Not mtbDateStart.Text = _sourceContract.DateStart AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить запись дополнительного соглашения и создать повторно")
                mtbDateStart.Text = _sourceContract.DateStart
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same lock as for the start date, applied to the finish date.
    ''' </summary>
    Private Sub mtbDateFinish_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateFinish.TextChanged
        If Not _isNew Then
            If _withClaims AndAlso Not mtbDateFinish.Text = _sourceContract.DateFinish AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить запись дополнительного соглашения и создать повторно")
                mtbDateFinish.Text = _sourceContract.DateFinish
            End If
        End If
    End Sub

    ''' <summary>
    ''' For an existing fixed-sum addendum with claims, any non-zero regularity is reverted to the
    ''' recorded index with a warning.
    ''' </summary>
    Private Sub cmbRegularity_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRegularity.SelectionChangeCommitted
        If Not _isNew Then
            If _withClaims AndAlso Not cmbRegularity.SelectedIndex = 0 AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
                cmbRegularity.SelectedIndex = _lastRegularityIndex
                Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
            Else
                UpdatePaymentTypeControls()
            End If
        Else
            UpdatePaymentTypeControls()
        End If
    End Sub

    ''' <summary>
    ''' Same lock for the holiday option. This handler does not refresh the other controls, since
    ''' the holiday choice does not change their visibility.
    ''' </summary>
    Private Sub cmbHolidayPay_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbHolidayPay.SelectionChangeCommitted
        If Not _isNew Then
            If _withClaims AndAlso Not cmbHolidayPay.SelectedIndex = 0 AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
                cmbHolidayPay.SelectedIndex = _lastHolidayPayIndex
                Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
            End If
        End If
    End Sub

    Private Sub cmbHolidayPay_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbHolidayPay.SelectedIndexChanged
        ' A holiday index other than 0 shifts the pay date in CreateClaim.
        _holidayPaySet = cmbHolidayPay.SelectedIndex <> 0
        _lastHolidayPayIndex = cmbHolidayPay.SelectedIndex
    End Sub

    Private Sub cmbInfoPayment_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbInfoPayment.SelectionChangeCommitted
        If Not _isNew Then
            If _withClaims AndAlso Not cmbInfoPayment.SelectedIndex = 0 AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
                cmbInfoPayment.SelectedIndex = _lastInfoPaymentIndex
                Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
            End If
        End If
    End Sub

    Private Sub cmbInfoPayment_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbInfoPayment.SelectedIndexChanged
        ' Index 0 of this list is the following-month option that shifts monthly claims.
        _infoPaymentSet = cmbInfoPayment.SelectedIndex <> 0
        _lastInfoPaymentIndex = cmbInfoPayment.SelectedIndex
    End Sub

    ''' <summary>
    ''' Returns early at every failed check, and most of these also reset DialogResult so the dialog
    ''' stays open. The first check does not reset it, so the dialog closes after its message.
    ''' </summary>
    Private Sub CreateCurrentClaims()
        ' Single payment: it stops when the amount is empty or unchanged from the source, or the
        ' pay date is invalid or unchanged. Periodic: it stops when the amount or either term date
        ' is missing.
        If cmbRegularity.SelectedIndex = 0 AndAlso (String.IsNullOrEmpty(txtSalary.Text) OrElse txtSalary.Text = _sourceContract.Amount OrElse Not ValidationContext.DateIsValid(mtbDateOnContractPay, False) OrElse mtbDateOnContractPay.Text = _sourceContract.DatePay) OrElse Not cmbRegularity.SelectedIndex = 0 AndAlso (String.IsNullOrEmpty(txtSalary.Text) OrElse Not ValidationContext.DateIsValid(mtbDateStart, False) OrElse Not ValidationContext.DateIsValid(mtbDateFinish, False)) Then
            Alert.Info(Me, "При необходимости создайте вручную текущие требования или внесите изменения в  раннее созданные.")
            Return
        End If

        ' Built up to "will be created N claims of <queue> …" and shown in the confirmation
        ' dialog.
        Dim MessageTexta As String = String.Empty
        MessageTexta = MessageTexta + "Будет создано "

        Dim MonthStart As Date
        Dim MonthFinish As Date
        ' Every regularity needs a start date, but only periodic ones parse a finish date. For a
        ' single payment MonthFinish stays at Date's default.
        If ValidationContext.DateIsValid(mtbDateStart, False) Then
            Date.TryParse(mtbDateStart.Text, MonthStart)
        Else
            Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату начала действия договора")
            DialogResult = Windows.Forms.DialogResult.None
            Cursor = Cursors.Default
            Return
        End If
        If Not cmbRegularity.SelectedIndex = 0 Then
            If ValidationContext.DateIsValid(mtbDateFinish, False) Then
                Date.TryParse(mtbDateFinish.Text, MonthFinish)
            Else
                Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату окончания действия договора")
                DialogResult = Windows.Forms.DialogResult.None
                Cursor = Cursors.Default
                Return
            End If

        End If
        ' Pay days 29–31 are checked against every month that gets a claim: one month ahead of the
        ' term for monthly pay in the following month, and the quarter-end and finish months for
        ' quarterly pay. A shorter month would make CreateClaim build a date that does not exist,
        ' which throws.
        If (cmbRegularity.SelectedIndex = 1 OrElse cmbRegularity.SelectedIndex = 2) AndAlso (cmbDateOnContractPay.SelectedItem = "29" OrElse cmbDateOnContractPay.SelectedItem = "30" OrElse cmbDateOnContractPay.SelectedItem = "31") Then
            ' Example: monthly, following month, term 15.01 to 15.03, pay day 31. The months
            ' checked are February to April, and February is shorter than 31 days, so the term is
            ' rejected.
            Dim monthShift As Integer = If(cmbRegularity.SelectedIndex = 1 AndAlso cmbInfoPayment.SelectedIndex = 0, 1, 0)
            For Each item In Util.GetMonthsBetweenTwoDate(MonthStart.AddMonths(monthShift), MonthFinish.AddMonths(monthShift))
                ' Example: quarterly, term 10.01 to 20.04, pay day 31. March passes with 31 days,
                ' but April is the finish month with 30 days, so the term is rejected.
                If (cmbRegularity.SelectedIndex = 1 OrElse item.Month Mod 3 = 0 OrElse (item.Year = MonthFinish.Year AndAlso item.Month = MonthFinish.Month)) AndAlso Date.DaysInMonth(item.Year, item.Month) < CInt(cmbDateOnContractPay.SelectedItem) Then
                    Alert.Info(Me, "Выбранный вариант даты оплаты " + cmbDateOnContractPay.SelectedItem + " число - не может быть применен ко всему сроку действия договора " + MonthStart.ToShortDateString + " - " + MonthFinish.ToShortDateString)
                    DialogResult = Windows.Forms.DialogResult.None
                    Cursor = Cursors.Default
                    Return
                End If
            Next
        End If


        ' The count is for the message only. It follows the same walk as the builders: quarterly
        ' counts quarter starts, from the quarter containing MonthStart, that do not pass
        ' MonthFinish. Example: 15.02 to 10.07 gives 01.01, 01.04 and 01.07, so 3.
        If (cmbRegularity.SelectedIndex = 0) Then
            MessageTexta = MessageTexta + "1 текущее требование "
        Else
            Dim MonthCount = Util.GetMonthsBetweenTwoDate(MonthStart, MonthFinish).Count()
            If (cmbRegularity.SelectedIndex = 2) AndAlso (cmbRegularity.SelectedIndex = 2) Then
                MonthCount = 0
                Dim _quartDate = New Date(MonthStart.Year, GetQuarterStartMonth(MonthStart), 1)

                While (_quartDate.CompareTo(MonthFinish) <= 0)
                    Dim _quartEndDate = _quartDate.AddMonths(3)
                    _quartEndDate.AddDays(-1)

                    _quartDate = _quartDate.AddMonths(3)
                    MonthCount = MonthCount + 1
                End While
            End If

            ' Russian plural forms: 1 takes the singular, 2 to 4 one plural form, 5 and above the
            ' other. A count of 0 adds no count text.
            If (MonthCount = 1) Then
                MessageTexta = MessageTexta + MonthCount.ToString() & " текущee требованиe"
            End If

            If (MonthCount >= 2 AndAlso MonthCount <= 4) Then
                MessageTexta = MessageTexta + MonthCount.ToString() & " текущих требования"
            End If

            If (MonthCount >= 5) Then
                MessageTexta = MessageTexta + MonthCount.ToString() & " текущих требований "
            End If
        End If
        ' A single payment needs a valid masked pay date; periodic regularity needs a day chosen
        ' in the list.
        If (cmbRegularity.SelectedIndex = 0) AndAlso (Not ValidationContext.DateIsValid(mtbDateOnContractPay, False)) OrElse (Not (cmbRegularity.SelectedIndex = 0) AndAlso cmbDateOnContractPay.SelectedIndex = -1) Then
            Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату оплаты по договору")
            DialogResult = Windows.Forms.DialogResult.None
            Cursor = Cursors.Default
            Return
        End If
        MessageTexta = MessageTexta + _queueText
        MessageTexta += " об оплате услуг привлеченных специалистов"
        ' A periodic term that does not run from a month's first day to its last asks whether to
        ' prorate, and any answer other than Yes or No cancels. Example: 01.03 to 31.05 gets a
        ' plain OK/Cancel, while 10.03 to 31.05 gets the proration question. A single payment asks
        ' nothing.
        If Not (cmbRegularity.SelectedIndex = 0) Then
            If Not MonthStart = New Date(MonthStart.Year, MonthStart.Month, 1) OrElse Not MonthFinish = New Date(MonthFinish.Year, MonthFinish.Month, Date.DaysInMonth(MonthFinish.Year, MonthFinish.Month)) Then
                MessageTexta = MessageTexta + vbCrLf + vbCrLf + "Расчитать оплату услуг пропорционально количеству отработанных дней?"
                Dim formDialogWithIconAndTooltip As New OBVEVO.Common.FormDialogWithIconAndTooltip(MessageTexta)
                formDialogWithIconAndTooltip.ShowDialog(Me)


                Select Case formDialogWithIconAndTooltip.DialogWithIconAndTooltipResult

                    Case OBVEVO.Common.FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.Yes
                        _proportionalPay = True
                    Case OBVEVO.Common.FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.No
                        _proportionalPay = False
                    Case Else
                        DialogResult = Windows.Forms.DialogResult.None
                        Cursor = Cursors.Default
                        Return
                End Select

            Else
                If Not Alert.OkCancel(Me, MessageTexta) Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Cursor = Cursors.Default
                    Return
                End If

            End If

        End If

        ' RegisterClaims catches its own errors, so navigation still runs after a failed save. The
        ' commands switch to the current-claims registry and refresh it so that the new rows are
        ' in the grid.
        RegisterClaims(_relatedId, MonthFinish)
        AMABaseController.Instance.DoCommand("CashOperationsSection")
        AMABaseController.Instance.DoCommand("RegistryClaimCurSection")
        AMAState.CurrentSection = "RegistryClaimCurSection"
        AMABaseController.Instance.DoCommand("Refresh")
        ' The cast throws if the content view's grid is not a grid control of this type.
        Dim grid = DirectCast(DirectCast(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid, Xceed.Grid.GridControl)
        grid.SelectedRows.Clear()


        ' Rows are matched by name, sum and date. Claims with equal values all resolve to the
        ' first matching row.
        For Each item In _creditorRegistryDS.CreditorClaim
            Dim selRow As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(gridRow) gridRow.Cells("_name").Value = item._name AndAlso gridRow.Cells("claim_sum").Value = item.claim_sum AndAlso gridRow.Cells("claim_date").Value = item.claim_date)


            If (Not selRow Is Nothing) Then
                grid.SelectedRows.Add(selRow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves the contact from the first team row, so an empty team dataset throws here, before
    ''' any transaction exists. A contact is searched by name and INN and created from the team row
    ''' only when none matches.
    ''' </summary>
    Private Sub RegisterClaims(ByVal relatedId As Guid, ByVal finishDate As Date)
        Dim claimParams As New ClaimParameters()
        Dim row = _teamDS.ManagerProcedureTeam(0)
        claimParams.team_id = row.team_id

        Dim inn As String = String.Empty
        If Not row.IsinnNull Then
            inn = row.inn
        End If
        Dim _contactDS = ContactBO.ExistsByNameINN(_contactName, inn, Guid.Empty)
        If _contactDS.Contact.Count = 0 Then
            claimParams.contact_id = ContactBO.CreateContactOnManagerProcedureTeam(_teamDS.ManagerProcedureTeam(0), Nothing)
        Else
            claimParams.contact_id = _contactDS.Contact(0).contact_id
        End If
        claimParams.contactName = _contactName


        Dim startDate As Date
        Dim endDate As Date

        ' An invalid start date is accepted only when the selected regularity equals the Monthly
        ' item; in that case startDate keeps Date's default.
        If ValidationContext.DateIsValid(mtbDateStart, False) Then
            startDate = Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots)
        Else
            If Not cmbRegularity.SelectedItem.Equals(DBCommon.ContractRegularity.Monthly) Then
                Alert.Info(Me, "Необходимо заполнить дату начала действия договора")
                DialogResult = Windows.Forms.DialogResult.None
                Cursor = Cursors.Default
                Return
            End If
        End If
        If ValidationContext.DateIsValid(mtbDateFinish, False) Then
            Date.TryParse(mtbDateFinish.Text, endDate)
        End If

        If ValidationContext.DateIsValid(mtbDateOnContractPay, False) Then
            claimParams.month = Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots)
        End If
        ' Part 0 selects or creates the registry row, while AddClaimRow writes _part 1 on each
        ' claim.
        claimParams.Part = 0
        claimParams.Queue = _queue
        claimParams.category = _sourceContract.Category
        Try
            ' The builders only stage rows in _creditorRegistryDS. The numbering and registry
            ' lookups they trigger run inside this transaction, and the rows are saved once, at
            ' the end.
            claimParams.transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            If (cmbRegularity.SelectedIndex = 0) Then
                claimParams.sumPay = CDec(txtSalary.Text)
                CreateClaim(claimParams)
            ElseIf (cmbRegularity.SelectedIndex = 2) Then
                CreateQuarterlyClaims(startDate, endDate, claimParams)
            Else
                CreateMonthlyClaims(startDate, endDate, claimParams)
            End If
            ' Commits only when at least one claim and one registry row were staged; otherwise the
            ' transaction is rolled back and nothing is saved.
            If _creditorRegistryDS.CreditorClaim.Count > 0 AndAlso _creditorRegistryDS.CreditorRegistry.Count > 0 Then
                CreditorClaimBO.Create(_creditorRegistryDS, "", claimParams.transaction)
                claimParams.transaction.Commit()
                AMABaseController.Instance.DoCommand("Refresh")
            Else
                claimParams.transaction.Rollback()
            End If
        Catch ex As Exception
            If Not claimParams.transaction Is Nothing AndAlso Not claimParams.transaction.Connection Is Nothing Then
                claimParams.transaction.Rollback()
            End If
            _log.Error("Ошибка при создании текущих требований для дополнительного соглашения к договору привлеченного специалиста", ex)
            Alert.Error("Ошибка при создании текущих требований для дополнительного соглашения к договору привлеченного специалиста", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Walks calendar quarters from the one containing startDate while the quarter start is not
    ''' after finishDate, and stages one claim per quarter. The claim's month is the quarter's last
    ''' month, or the finish month for a clipped final quarter.
    ''' </summary>
    Private Sub CreateQuarterlyClaims(ByVal startDate As Date, ByVal finishDate As Date, ByRef claimParams As ClaimParameters)

        Dim _quartDate = New Date(startDate.Year, GetQuarterStartMonth(startDate), 1)

        While (_quartDate.CompareTo(finishDate) <= 0)
            Dim periodStart = _quartDate
            Dim periodEnd = _quartDate.AddMonths(3).AddDays(-1)
            Dim sum As Double = CDec(txtSalary.Text)
            Dim fullPeriod As Boolean = True
            ' Counts the full quarter, both ends included, before any clipping, so it serves as
            ' the denominator for proration.
            Dim _daysCount = DateDiff(DateInterval.Day, periodStart, periodEnd) + 1
            If (periodStart < startDate) Then
                periodStart = startDate
                fullPeriod = False
            End If

            If (periodEnd > finishDate) Then
                periodEnd = finishDate
                fullPeriod = False
            End If
            If Not fullPeriod AndAlso _proportionalPay Then
                ' Example: amount 90000, term starting 15.02.2024. Q1 2024 has 91 days and the
                ' clipped period 15.02 to 31.03 has 46, so the sum is 90000 / 91 × 46 ≈ 45494.51.
                ' Without proration the full 90000 is kept.
                sum = sum / _daysCount * (DateDiff(DateInterval.Day, periodStart, periodEnd) + 1)
            End If
            claimParams.sumPay = sum
            ' CreateClaim takes the pay date's year and month from this value. Example: a finish
            ' date of 20.05 puts the last claim in May, not June.
            claimParams.month = periodEnd
            claimParams.finalDate = finishDate

            CreateClaim(claimParams)

            _quartDate = _quartDate.AddMonths(3)
        End While
    End Sub


    ''' <summary>
    ''' startDay is the number of days worked in the first month, counting the start day: same month
    ''' 10.03 to 25.03 gives 16, while a start of 10.03 running past March gives 31 − 10 + 1 = 22.
    ''' daysCount is the finish date's day.
    ''' </summary>
    Private Sub CreateMonthlyClaims(ByVal startDate As Date, ByVal finishDate As Date, ByRef claimParams As ClaimParameters)
        Dim startDay = 0
        Dim daysCount As Integer
        If startDate.Month = finishDate.Month AndAlso startDate.Year = finishDate.Year Then
            startDay = finishDate.Day - startDate.Day + 1
        Else
            startDay = Date.DaysInMonth(Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots).Year, Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots).Month) - Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots).Day + 1
        End If


        ' With the following-month option both ends move one month on, so each claim falls in the
        ' month after the service. The first/last month tests below compare against these shifted
        ' dates.
        If (cmbInfoPayment.SelectedIndex = 0) Then
            startDate = startDate.AddMonths(1)
            finishDate = finishDate.AddMonths(1)
        End If
        daysCount = Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.DD_MM_YYYY_dots).Day
        For Each item In Util.GetMonthsBetweenTwoDate(startDate, finishDate)
            Dim sum As Double = CDec(txtSalary.Text)
            ' Only the first and last months are prorated, using the day count of the unshifted
            ' start or finish month. Example: 31000 with a start of 10.03 gives 31000 / 31 × 22 =
            ' 22000. When start and finish share a month, only the first branch applies.
            If _proportionalPay Then
                If item.Year = startDate.Year AndAlso item.Month = startDate.Month Then
                    Dim monthDays = Date.DaysInMonth(Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots).Year, Util.ParseDate(mtbDateStart.Text, Util.DateFormat.DD_MM_YYYY_dots).Month)
                    sum = Decimal.Divide(CDec(txtSalary.Text), monthDays) * startDay

                ElseIf item.Year = finishDate.Year AndAlso item.Month = finishDate.Month Then
                    Dim monthDays = Date.DaysInMonth(Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.DD_MM_YYYY_dots).Year, Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.DD_MM_YYYY_dots).Month)
                    sum = Decimal.Divide(CDec(txtSalary.Text), monthDays) * daysCount

                End If
            End If
            ' The same claimParams object is reused for every month. AddClaimRow copies these
            ' values into the new row, so later overwrites do not change rows already staged.
            claimParams.sumPay = sum
            claimParams.month = item
            claimParams.finalDate = finishDate
            CreateClaim(claimParams)
        Next

    End Sub

    ''' <summary>
    ''' Maps a month to the first month of its quarter, for example May to 4.
    ''' </summary>
    Private Function GetQuarterStartMonth(ByVal value As Date) As Integer
        Dim startMonth As Integer
        Select Case value.Month
            Case 1, 2, 3
                startMonth = 1
            Case 4, 5, 6
                startMonth = 4
            Case 7, 8, 9
                startMonth = 7
            Case Else
                startMonth = 10
        End Select

        Return startMonth
    End Function

    ''' <summary>
    ''' A single payment takes its date straight from the masked box; TryParse leaves Date's default
    ''' when that fails. A periodic claim builds the date in claimParams.month from the chosen pay
    ''' day, shifted past holidays when the year has a work calendar.
    ''' </summary>
    Private Sub CreateClaim(ByVal claimParams As ClaimParameters)

        Dim claimDate As Date
        Dim sum As Double = claimParams.sumPay

        If cmbRegularity.SelectedIndex = 0 Then
            Date.TryParse(mtbDateOnContractPay.Text, claimDate)
        Else
            'Получаем дату платежа
            claimDate = claimParams.finalDate
            Dim _calendarManager As New WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
            Dim _calendarIndex As Integer = _calendarManager.GetCalendarIndexByYear(claimParams.month.Year)
            Dim payDay As Integer = 0
            ' A numbered day is read from its list position, so position 0 must be day 1. The
            ' last-day item uses the month's own length.
            If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                payDay = Date.DaysInMonth(claimParams.month.Year, claimParams.month.Month)
            Else
                payDay = cmbDateOnContractPay.SelectedIndex + 1
            End If

            ' A year without a work calendar (index -1) gets the pay day with no holiday shift.
            If (_calendarIndex = -1) Then
                claimDate = New Date(claimParams.month.Year, claimParams.month.Month, payDay)
            Else
                Dim _holidays As Integer() = _calendarManager.Years(_calendarIndex).GetHolidaysInMonth(claimParams.month.Month)
                Dim _currentMonthDay = 0
                Dim _currentDate = claimParams.month

                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    _currentMonthDay = Date.DaysInMonth(claimParams.month.Year, claimParams.month.Month)
                    _currentDate = New Date(claimParams.month.Year, claimParams.month.Month, _currentMonthDay)
                Else
                    _currentMonthDay = cmbDateOnContractPay.SelectedIndex + 1
                    _currentDate = New Date(claimParams.month.Year, claimParams.month.Month, _currentMonthDay)
                End If
                ' Holiday index 1 steps back a day at a time and index 2 steps forward, until the
                ' day is not in that month's holiday list. The list is reloaded for the new date's
                ' month at each step, so a step into another month is checked against that month.
                ' Index 0 keeps the pay day as is.
                If (cmbHolidayPay.SelectedIndex = 1 OrElse cmbHolidayPay.SelectedIndex = 2) Then
                    While _holidays.Contains(_currentMonthDay)
                        If cmbHolidayPay.SelectedIndex = 1 Then
                            _currentDate = _currentDate.AddDays(-1)
                            _currentMonthDay = _currentDate.Day
                        ElseIf cmbHolidayPay.SelectedIndex = 2 Then
                            _currentDate = _currentDate.AddDays(1)
                            _currentMonthDay = _currentDate.Day
                        End If
                        _calendarIndex = _calendarManager.GetCalendarIndexByYear(_currentDate.Year)
                        If (_calendarIndex = -1) Then
                            claimDate = New Date(_currentDate.Year, _currentDate.Month, payDay)
                            Exit While
                        Else
                            _holidays = _calendarManager.Years(_calendarIndex).GetHolidaysInMonth(_currentDate.Month)
                        End If
                    End While
                End If
                claimDate = New Date(_currentDate.Year, _currentDate.Month, _currentMonthDay)
            End If
            sum = claimParams.sumPay
        End If
        ' Builds text such as "<name> № <number> от <date> г.", adding each part only when its box
        ' is not empty.
        Dim claimText As String = String.Empty
        If Not String.IsNullOrEmpty(txtNameContract.Text) Then
            claimText = txtNameContract.Text
        End If
        If Not String.IsNullOrEmpty(txtNumber.Text) Then
            claimText &= " № " + txtNumber.Text
        End If
        If Not String.IsNullOrEmpty(mtbDateContract.Text) Then
            claimText &= " от " + mtbDateContract.Text + " г."
        End If

        'Записываем требование
        AddClaimRow(claimParams, claimDate, sum, claimText)
    End Sub

    ''' <summary>
    ''' Stages one claim row. Its line and claim numbers are fetched with the shared transaction.
    ''' The registry row for this contact, queue and part is loaded into the dataset or, if none is
    ''' found, created and dated at this claim's date.
    ''' </summary>
    Private Sub AddClaimRow(ByVal claimParams As ClaimParameters, ByVal claimDate As Date, ByVal sum As Double, ByVal claimText As String)
        Dim _oreditorClaim = CreditorClaimBO.NewCreditorClaimRow(_creditorRegistryDS)
        _oreditorClaim.claim_date = claimDate
        _oreditorClaim.claim_sum = sum
        _oreditorClaim.include = True
        _oreditorClaim.manproc_id = _manprocId
        _oreditorClaim._part = 1
        _oreditorClaim._name = claimParams.contactName
        _oreditorClaim.number_line = CreditorClaimBO.GetNextNumberLine(_manprocId, claimParams.Queue, 0, Guid.Empty, claimParams.transaction)
        _oreditorClaim.claim_no = CreditorClaimBO.GetNextNumber(_manprocId, Guid.Empty, claimParams.Queue, claimParams.transaction)
        _oreditorClaim.man_proc_team_id = claimParams.team_id

        _oreditorClaim.claim = claimText
        _oreditorClaim._contact_id = claimParams.contact_id
        _oreditorClaim.commitment = claimParams.category

        CreditorRegistryBO.GetByCreditor(_manprocId, claimParams.Queue, claimParams.Part, _oreditorClaim._contact_id, _creditorRegistryDS, False, claimParams.transaction)

        ' When the lookup leaves the registry table empty, a new registry row is built; otherwise
        ' the claim points to the first registry row in the dataset.
        If _creditorRegistryDS.CreditorRegistry.Count = 0 Then
            Dim _oCreditorRegistry = CreditorRegistryBO.NewCreditorRegistryRow(_creditorRegistryDS)
            _oreditorClaim.registry_id = _oCreditorRegistry.registry_id
            _oCreditorRegistry.manproc_id = _manprocId
            _oCreditorRegistry.queue = claimParams.Queue
            _oCreditorRegistry.part = claimParams.Part
            _oCreditorRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manprocId, claimParams.contact_id, claimParams.transaction)
            _oCreditorRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_manprocId, claimParams.Queue, claimParams.Part, Guid.Empty, claimParams.transaction)
            _oCreditorRegistry.contact_id = claimParams.contact_id
            _oCreditorRegistry.date_in = _oreditorClaim.claim_date
            _creditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(_oCreditorRegistry)
        Else
            _oreditorClaim.registry_id = _creditorRegistryDS.CreditorRegistry(0).registry_id
        End If

        _oreditorClaim.Setclaim_ref_idNull()
        ' The claim takes its queue from the first registry row, which by this point always
        ' exists.
        _oreditorClaim._queue = _creditorRegistryDS.CreditorRegistry(0).queue
        _creditorRegistryDS.CreditorClaim.AddCreditorClaimRow(_oreditorClaim)
    End Sub

    ''' <summary>
    ''' Hourly pay keeps the amount editable with a per-hour unit. Every other non-fixed type
    ''' disables and clears the amount, and all pay-schedule controls are hidden and cleared. Fixed
    ''' sum shows the regularity and picks the masked date or the day list by regularity index 0.
    ''' This also runs on every text change of cmbPaymentType.
    ''' </summary>
    Private Sub UpdatePaymentTypeControls()
        If Not cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
            If (cmbPaymentType.Text.ToLower.Equals("почасовая оплата")) Then
                txtSalary.Enabled = True
                lblAmountRub.Text = "руб./час"
            Else
                txtSalary.Enabled = False
                lblAmountRub.Text = "руб."
                ' Clearing the amount raises its TextChanged, which revalidates the form.
                txtSalary.Text = String.Empty
            End If
            cmbRegularity.Visible = False
            cmbRegularity.Text = String.Empty
            lblDatePay.Visible = False
            mtbDateOnContractPay.Visible = False
            mtbDateOnContractPay.Text = String.Empty
            dpDateOnContractPay.Visible = False
            dpDateOnContractPay.Text = String.Empty
            cmbDateOnContractPay.Visible = False
            cmbDateOnContractPay.Text = String.Empty
            lblInfoPayment.Enabled = False
            lblInfoPayment.Text = String.Empty
            cmbInfoPayment.Enabled = False
            cmbInfoPayment.Text = String.Empty
            cmbHolidayPay.Enabled = False
            cmbHolidayPay.Text = String.Empty
            lblInfoAboutHolidayPay.Visible = False
            cmbHolidayPay.Visible = False
        Else
            lblAmountRub.Text = "руб."
            txtSalary.Enabled = True

            lblDatePay.Visible = True
            cmbRegularity.Enabled = True
            mtbDateOnContractPay.Visible = cmbRegularity.SelectedIndex = 0
            dpDateOnContractPay.Visible = cmbRegularity.SelectedIndex = 0
            cmbDateOnContractPay.Visible = Not cmbRegularity.SelectedIndex = 0

            lblInfoPayment.Enabled = True
            cmbInfoPayment.Enabled = True
            cmbHolidayPay.Enabled = True
            lblInfoAboutHolidayPay.Enabled = True
            cmbRegularity.Enabled = True
            cmbRegularity.Visible = True
        End If

        DataGridDataPayVisible()
    End Sub

    ''' <summary>
    ''' Treats the selected index as the numeric value of PaymentType, so the enum's order must
    ''' follow the list's order. Enum.TryParse accepts any integer string, so -1 with nothing
    ''' selected also takes this branch.
    ''' </summary>
    Private Sub DataGridDataPayVisible()
        Dim _paymentType As DBCommon.PaymentType
        If Not cmbPaymentType Is Nothing AndAlso System.Enum.TryParse(CStr(cmbPaymentType.SelectedIndex), _paymentType) Then
            ' Amount controls are hidden only for FromCompletedWork; regularity stays visible only
            ' for the fixed-sum type.
            Dim toVisible As Boolean = (Not _paymentType = DBCommon.PaymentType.FromCompletedWork)
            lblAmount.Visible = toVisible
            txtSalary.Visible = toVisible
            lblAmountRub.Visible = toVisible
            cmbRegularity.Visible = toVisible AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма")
        End If
    End Sub

    Private Sub cmbPaymentType_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPaymentType.TextChanged
        UpdatePaymentTypeControls()
    End Sub

    Private Sub tb_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPaymentType.TextChanged, txtSalary.TextChanged, mtbDateStart.TextChanged, mtbDateFinish.TextChanged, txtNumber.TextChanged, mtbDateContract.TextChanged, mtbDateOnContractPay.TextChanged
        ' Shared by the edited text controls, so OK is enabled only while ValidateForm passes.
        btnOK.Enabled = ValidateForm()
    End Sub

    Private Sub cmbRegularity_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRegularity.SelectedIndexChanged
        ' This records whether a periodic regularity is selected, and the index that
        ' cmbRegularity_SelectionChangeCommitted reverts to.
        _regularityChanged = Not (cmbRegularity.SelectedIndex = 0)
        _lastRegularityIndex = cmbRegularity.SelectedIndex
        ' Regularity 0 shows the free pay date and hides every periodic option. Periodic
        ' regularity shows the day list and defaults it to its first entry when nothing is chosen.
        If cmbRegularity.SelectedIndex = 0 Then
            cmbDateOnContractPay.Visible = False
            cmbInfoPayment.Visible = False
            lblInfoPayment.Visible = False
            lblInfoAboutHolidayPay.Visible = False
            cmbHolidayPay.Visible = False
            mtbDateOnContractPay.Visible = True
            dpDateOnContractPay.Visible = True
        Else
            mtbDateOnContractPay.Visible = False
            dpDateOnContractPay.Visible = False
            cmbDateOnContractPay.Visible = True
            If cmbDateOnContractPay.SelectedIndex = -1 Then
                cmbDateOnContractPay.SelectedIndex = 0
            End If

            ' Quarterly shows a fixed label instead of the month choice, worded for the last day
            ' or a numbered day. Monthly refills the month choice with the matching item set and
            ' selects the following-month option.
            If cmbRegularity.SelectedIndex = 2 Then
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
                cmbInfoPayment.Items.Clear()
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    cmbInfoPayment.Items.AddRange(_lastDayInfoItems)
                Else
                    cmbInfoPayment.Items.AddRange(_payDayInfoItems)
                End If
                cmbInfoPayment.SelectedIndex = 0
            End If
            lblInfoAboutHolidayPay.Visible = True
            cmbHolidayPay.Visible = True
            ' Defaults the holiday option to index 2, which CreateClaim treats as moving the pay
            ' date later.
            If cmbHolidayPay.SelectedIndex = -1 Then
                cmbHolidayPay.SelectedIndex = 2
            End If
        End If
        btnOK.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' A new context is built on every call, so Validated covers only the checks made in this call.
    ''' The amount must be a currency value of at least 0.01.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim _validationContext As New ValidationContext(tipValidation)
        _validationContext.ValidateRequired(txtNumber, -1, False)
        _validationContext.ValidateRequired(mtbDateContract)

        _validationContext.ValidateCurrency(txtSalary, 0.01, Double.MaxValue)
        _validationContext.ValidateDate(mtbDateContract, False)
        _validationContext.ValidateDate(mtbDateStart, False)
        _validationContext.ValidateDate(mtbDateFinish, False)


        ' The amount is required only for the fixed-sum and hourly types, matched either by the
        ' selected item or by the typed text.
        If cmbPaymentType.SelectedItem = "Фиксированная сумма" OrElse cmbPaymentType.Text.ToLower = "фиксированная сумма" OrElse (cmbPaymentType.SelectedItem = "Почасовая оплата" OrElse cmbPaymentType.Text.ToLower = "почасовая оплата") Then
            _validationContext.ValidateRequired(txtSalary, -1, False)
        End If
        If cmbPaymentType.SelectedItem = "Фиксированная сумма" OrElse cmbPaymentType.Text.ToLower = "фиксированная сумма" Then
            ' For a fixed sum, a single payment and periodic regularity use different range
            ' checks, each with its own pair of messages for the start and finish boxes.
            If cmbRegularity.SelectedIndex = 0 Then
                _validationContext.ValidateDateRangeGT(mtbDateStart, mtbDateFinish, "Начальная дата должна быть не больше чем Конечная.", "Конечная дата должна быть не меньше чем Начальная.")
            Else
                _validationContext.ValidateDateRange(mtbDateStart, mtbDateFinish, "Начальная дата должна быть меньше чем Конечная.", "Конечная дата должна быть больше чем Начальная.")
            End If
        End If

        Return _validationContext.Validated
    End Function

    Private Sub cmbDateOnContractPay_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDateOnContractPay.SelectedIndexChanged
        ' Rebuilds the month choice so its wording matches the pay day and resets it to the
        ' following-month option. Any earlier same-month choice is lost when the pay day changes.
        cmbInfoPayment.Items.Clear()
        If cmbDateOnContractPay.SelectedItem = "Последний день" Then
            If cmbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(_lastDayInfoItems)
                cmbInfoPayment.SelectedIndex = 0
            End If
        Else
            If cmbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "числа последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(_payDayInfoItems)
                cmbInfoPayment.SelectedIndex = 0
            End If
        End If

    End Sub

    Private Sub mtbDateContract_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateContract.TextChanged
        ' On a new addendum, each contract-date change is copied into the start date while
        ' _startDateEdited is False.
        If _isNew AndAlso Not _startDateEdited Then
            mtbDateStart.Text = mtbDateContract.Text
            _startDateEdited = False
        End If
        btnOK.Enabled = ValidateForm()

    End Sub

    Private Sub mtbDateStart_TrackEdit(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateStart.TextChanged
        ' Any valid start date on a new addendum sets the flag, whether it was typed or copied in
        ' by mtbDateContract_TextChanged.
        If _isNew AndAlso ValidationContext.DateIsValid(mtbDateStart, False) Then
            _startDateEdited = True
        End If
        btnOK.Enabled = ValidateForm()
    End Sub

    Private Sub MaskedDate_Enter(ByVal box As MaskedTextBox, ByVal e As EventArgs) Handles mtbDateStart.Enter, mtbDateOnContractPay.Enter, mtbDateFinish.Enter, mtbDateContract.Enter
        ' When a date box holds only its mask separators, the caret is moved to the start.
        ' BeginInvoke defers the move until the Enter processing has finished.
        If box.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() box.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' One instance is made per RegisterClaims call. The builders overwrite sumPay, month and
    ''' finalDate before each CreateClaim, while contact, team, queue, part, category and the
    ''' transaction stay fixed for all claims.
    ''' </summary>
    Private NotInheritable Class ClaimParameters
        Public Property contact_id As Guid
        Public Property contactName As String
        Public Property Part As Byte
        Public Property Queue As Integer
        Public Property month As Date
        Public Property finalDate As Date
        Public Property transaction As Data.IDbTransaction
        Public Property team_id As Guid
        Public Property sumPay As Double
        Public Property category As String
    End Class
End Class
End Namespace
