' A Windows Forms dialog that edits the payment terms of an additional agreement with a hired
' specialist and, for a fixed-sum agreement, can generate the matching current creditor claims.
' Load copies the incoming _unzip object into the controls. Change handlers then rebuild the
' layout for the payment type and regularity, revalidate to enable OK, and, when an existing
' agreement that already has claims is edited, revert locked fields. OK copies the controls into
' _editedContractInfo and may call CreateCreditorClaim, which confirms with the user and then
' calls CreateRegistryCreditors. That method opens one transaction, lets the one-time, monthly or
' quarterly builder feed the claim-row overload, saves _crDS and commits. In the regularity combo,
' index 0 means a single payment, index 2 quarterly and any other index monthly, and
' _weCalculateOperationsForMonths carries the proration answer into the builders.
Imports OBVEVO.Common
Imports Xceed.Grid
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class AdditionalAgreementForm

#Region " Constructor "

    ''' <summary>
    ''' Reads the workspace state through the controller singleton; DirectCast throws
    ''' InvalidCastException if that singleton is not a MainController, and CreateCreditorClaim uses
    ''' this property to switch the current section.
    ''' </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#Region " Ручное добавление "

    ''' <summary>
    ''' Only fills the regularity and payment-type lists; every other field keeps its initializer,
    ''' so _unzip and _editedContractInfo are empty AdditionalContractInfo objects and _showInfoText
    ''' stays True.
    ''' </summary>
    Sub New()
        InitializeComponent()
        cmbRegularity.DataSource = DBCommon.ContractRegularityNames()
        cmbPaymentType.DataSource = DBCommon.PaymentTypeNames()
    End Sub

#End Region
    ''' <summary>
    ''' partType becomes the queue used for claim numbering and the registry row, and
    ''' numberGroupTitle is appended to the confirmation message. With showInfoText True the form
    ''' creates an agreement: _editedContractInfo stays a fresh object and contractInfo only seeds
    ''' the controls.
    ''' </summary>
    Sub New(contractInfo As AdditionalContractInfo, createCurrentClaims As Boolean, manProcId As Guid, contactId As Guid, contactName As String, registryManagerSpecialistDS As ManagerProcedureTeamDS, partType As Integer, numberGroupTitle As String, Optional showInfoText As Boolean = True)
        InitializeComponent()
        cmbRegularity.DataSource = DBCommon.ContractRegularityNames()
        cmbPaymentType.DataSource = DBCommon.PaymentTypeNames()
        _createCurrentClaims = createCurrentClaims
        _manProcId = manProcId
        _contactId = contactId
        _contactName = contactName
        _registryManagerSpecialistDS = registryManagerSpecialistDS
        _queue = partType
        _numberGroupTitle = numberGroupTitle
        ' _unzip is the baseline that the edit-mode handlers compare against and write back when
        ' they refuse a change.
        _unzip = contractInfo
        _showInfoText = showInfoText
        ' With showInfoText False the same object is both _unzip and _editedContractInfo, so the
        ' writes in btnOK_Click also change the baseline; any comparison with _unzip there has to
        ' run before those writes.
        If showInfoText = False Then
            _editedContractInfo = contractInfo
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Assigning these texts raises the TextChanged handlers, including the contract-date copy into
    ''' the start date, which the start-date assignment right after it then overwrites.
    ''' </summary>
    Private Sub FormAddNewContractForManProcTeam_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The agreement name is loaded only when editing; a new agreement keeps the name field as
        ' the designer left it.
        If Not _showInfoText Then
            txtNameContract.Text = _unzip.NameContract
        End If
        txtNumber.Text = _unzip.NumberContract
        mtbDateContract.Text = _unzip.DateContract
        mtbDateStart.Text = _unzip.DateStart
        mtbDateFinish.Text = _unzip.DateFinish
        cmbPaymentType.SelectedItem = _unzip.PaymentType
        txtSalary.Text = _unzip.Amount
        cmbRegularity.SelectedItem = _unzip.Regularity
        cmbDateOnContractPay.SelectedItem = _unzip.DatePay
        cmbInfoPayment.SelectedItem = _unzip.PaymentInfo
        cmbHolidayPay.SelectedItem = _unzip.HolidayPay
        txtNote.Text = _unzip.Notes

        ' Index 0 is the one-time regularity, whose pay date is a full date typed in the masked
        ' box; periodic regularities keep a day choice in the combo instead.
        If cmbRegularity.SelectedIndex = 0 Then
            mtbDateOnContractPay.Text = _unzip.DatePay
        Else
            cmbDateOnContractPay.SelectedItem = _unzip.DatePay
        End If

        ' Calls the parameterless layout routine, not the event handler, so the edit-mode refusal
        ' check is skipped while loading.
        cmbPaymentType_SelectionChangeCommitted()

        btnOK.Enabled = ValidateData()
    End Sub

#Region "Сохранение "

#Region " Проверка даты и обновление полей "

    ''' <summary>
    ''' Copies the controls into _editedContractInfo and, for a new fixed-sum agreement, either
    ''' generates claims or tells the user to add them by hand. Setting DialogResult to None on
    ''' refusal or error keeps the modal dialog open, and the Finally block always restores the
    ''' cursor.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If _showInfoText = False AndAlso _createCurrentClaims = True Then
                ' Only a changed amount needs confirmation here; for a fixed sum the dates and the
                ' regularity, holiday and info choices are already reverted by their own handlers
                ' when claims exist.
                If Not _unzip.Amount = txtSalary.Text.Trim Then
                    If Not Alert.YesNo(Me, ("Для данного соглашения созданы текущие требования. Внесенные изменения необходимо будет внести в текущие требования вручную. Продолжить сохранение?")) Then
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If
            _editedContractInfo.NameContract = txtNameContract.Text
            _editedContractInfo.NumberContract = txtNumber.Text
            ' A date that fails validation is not written, so the object keeps its previous value
            ' instead of receiving an incomplete mask.
            If ValidationContext.DateIsValid(mtbDateContract, False) Then _editedContractInfo.DateContract = mtbDateContract.Text
            If ValidationContext.DateIsValid(mtbDateStart, False) Then _editedContractInfo.DateStart = mtbDateStart.Text
            If ValidationContext.DateIsValid(mtbDateFinish, False) Then _editedContractInfo.DateFinish = mtbDateFinish.Text
            _editedContractInfo.PaymentType = CType(cmbPaymentType.SelectedItem, String)
            _editedContractInfo.Amount = txtSalary.Text
            _editedContractInfo.Regularity = CType(cmbRegularity.SelectedItem, String)
            ' The visible control decides where the pay date comes from: the day combo for
            ' periodic pay, the masked box for a one-time payment.
            If cmbDateOnContractPay.Visible Then
                _editedContractInfo.DatePay = CType(cmbDateOnContractPay.SelectedItem, String)
            Else
                If ValidationContext.DateIsValid(mtbDateOnContractPay, False) Then
                    _editedContractInfo.DatePay = mtbDateOnContractPay.Text
                End If
            End If
            _editedContractInfo.PaymentInfo = CType(cmbInfoPayment.SelectedItem, String)
            _editedContractInfo.HolidayPay = CType(cmbHolidayPay.SelectedItem, String)
            _editedContractInfo.Notes = (txtNote.Text)

            ' Claims are generated only for a fixed sum while creating an agreement, and only when
            ' the caller asked for current claims; without that request the user is told to create
            ' them by hand.
            If _createCurrentClaims = True AndAlso cmbPaymentType.SelectedItem.ToString.Equals("Фиксированная сумма") AndAlso _showInfoText = True Then
                CreateCreditorClaim()
            ElseIf cmbPaymentType.SelectedItem.ToString.Equals("Фиксированная сумма") AndAlso _showInfoText = True Then
                Alert.Info(Me, "Для данного соглашения необходимо вручную создать текущее требование в разделе """"Денежные операции"""".")
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.DialogResult = Windows.Forms.DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' In edit mode with existing claims, a switch from a stored fixed sum to any other type except
    ''' index 0 is undone by restoring _lastSelectedIndexPaymentType and warning; every other choice
    ''' just reruns the layout.
    ''' </summary>
    Private Sub cmbPaymentType_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbPaymentType.SelectionChangeCommitted
        If _showInfoText = False AndAlso _createCurrentClaims = True AndAlso
            cmbPaymentType.SelectedIndex <> 0 AndAlso
            Not cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") AndAlso
            _editedContractInfo.PaymentType.ToLower.Equals("фиксированная сумма") Then
            cmbPaymentType.SelectedIndex = _lastSelectedIndexPaymentType
            Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения типа оплаты услуг, потребуется удалить запись дополнительного соглашения и создать повторно с требуемым типом оплаты")
        Else
            cmbPaymentType_SelectionChangeCommitted()
        End If
    End Sub

    ''' <summary>
    ''' Records the index that the refusal above restores.
    ''' </summary>
    Private Sub cmbPaymentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaymentType.SelectedIndexChanged
        _lastSelectedIndexPaymentType = cmbPaymentType.SelectedIndex
    End Sub

    ''' <summary>
    ''' In edit mode with claims for a fixed sum, any change of the start date is undone by writing
    ''' the baseline back. That write raises this handler again, but the text then equals the
    ''' baseline, so it does not loop.
    ''' </summary>
    Private Sub mtbDateStart_TextChanged(sender As Object, e As EventArgs) Handles mtbDateStart.TextChanged
        If _showInfoText = False AndAlso _createCurrentClaims = True Then
            If Not mtbDateStart.Text = _unzip.DateStart AndAlso
                cmbPaymentType.Text.ToLower().Equals("фиксированная сумма") Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить запись дополнительного соглашения и создать повторно")
                mtbDateStart.Text = _unzip.DateStart
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same guard as for the start date, applied to the finish date.
    ''' </summary>
    Private Sub mtbDateFinish_TextChanged(sender As Object, e As EventArgs) Handles mtbDateFinish.TextChanged
        If _showInfoText = False AndAlso _createCurrentClaims = True Then
            If Not mtbDateFinish.Text = _unzip.DateFinish AndAlso
                cmbPaymentType.Text.ToLower().Equals("фиксированная сумма") Then
                Alert.Warning(Me, "Данное изменение внести невозможно, при необходимости изменения срока действия, потребуется удалить запись дополнительного соглашения и создать повторно")
                mtbDateFinish.Text = _unzip.DateFinish
            End If
        End If
    End Sub

    ''' <summary>
    ''' Under the same conditions any regularity except index 0 is refused; index 0 passes through
    ''' and only reruns the layout.
    ''' </summary>
    Private Sub cmbRegularity_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbRegularity.SelectionChangeCommitted
        If _showInfoText = False AndAlso _createCurrentClaims = True AndAlso
            cmbRegularity.SelectedIndex <> 0 AndAlso cmbPaymentType.Text.ToLower().Equals("фиксированная сумма") Then
            cmbRegularity.SelectedIndex = _lastRegularityIndex
            Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
        Else
            cmbPaymentType_SelectionChangeCommitted()
        End If
    End Sub

    ''' <summary>
    ''' Only index 0 passes; any other holiday option is reverted to _lastHolidayPayIndex with a
    ''' warning.
    ''' </summary>
    Private Sub cmbHolidayPay_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbHolidayPay.SelectionChangeCommitted
        If _showInfoText = False AndAlso _createCurrentClaims = True AndAlso
            cmbHolidayPay.SelectedIndex <> 0 AndAlso cmbPaymentType.Text.ToLower().Equals("фиксированная сумма") Then
            cmbHolidayPay.SelectedIndex = _lastHolidayPayIndex
            Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
        End If
    End Sub

    Private Sub cmbHolidayPay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHolidayPay.SelectedIndexChanged
        ' The flag is True while a choice other than index 0 is selected. The index is the one
        ' restored when an edit is refused.
        _allReadyHolidayPay = (Not cmbHolidayPay.SelectedIndex = 0)
        _lastHolidayPayIndex = cmbHolidayPay.SelectedIndex
    End Sub

    ''' <summary>
    ''' Same rule for the info choice: only index 0 passes, and any other choice is reverted to
    ''' _lastInfoPaymentIndex.
    ''' </summary>
    Private Sub cmbInfoPayment_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbInfoPayment.SelectionChangeCommitted
        If _showInfoText = False AndAlso _createCurrentClaims = True AndAlso
            Not cmbInfoPayment.SelectedIndex = 0 AndAlso cmbPaymentType.Text.ToLower().Equals("фиксированная сумма") Then
            cmbInfoPayment.SelectedIndex = _lastInfoPaymentIndex
            Alert.Warning(Me, "По соглашению созданы текущие требования, при необходимости изменения периодичности оплаты, потребуется удалить запись дополнительного соглашения и создать повторно")
        End If
    End Sub

    ''' <summary>
    ''' The flag is True for any choice other than index 0; the index is the one the refusal above
    ''' restores.
    ''' </summary>
    Private Sub cmbInfoPayment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInfoPayment.SelectedIndexChanged
        _allReadyInfoPayment = (Not cmbInfoPayment.SelectedIndex = 0)
        _lastInfoPaymentIndex = cmbInfoPayment.SelectedIndex
    End Sub

#End Region

#Region " Текущие требования "

    ''' <summary>
    ''' Public, so code outside the form can read the values copied in btnOK_Click; it starts as an
    ''' empty object unless the constructor reuses the caller's.
    ''' </summary>
    Public _editedContractInfo As AdditionalContractInfo = New AdditionalContractInfo
    Private _createCurrentClaims As Boolean
    Private _manProcId As Guid = Guid.Empty
    Private _contactId As Guid = Guid.Empty
    Private _contactName As String = String.Empty
    ''' <summary>
    ''' Collects the claim rows and the registry row of one generation run; CreateCreditorClaim
    ''' later matches grid rows against its claims.
    ''' </summary>
    Private _crDS As New CreditorRegistryDS
    Private _registryManagerSpecialistDS As New ManagerProcedureTeamDS
    Private _queue As Integer = 11
    Private _numberGroupTitle As String = " первой очереди"
    ''' <summary>
    ''' Set from the proration question. When True, partial first and last periods are paid by days
    ''' worked; it stays False for a one-time payment and for terms that cover whole months.
    ''' </summary>
    Private _weCalculateOperationsForMonths As Boolean = False
    Private _unzip As AdditionalContractInfo = New AdditionalContractInfo
    Private _showInfoText As Boolean = True
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AdditionalAgreementForm))

    ''' <summary>
    ''' Checks that enough data exists, builds and shows the confirmation text, then generates
    ''' claims through CreateRegistryCreditors and selects the new rows in the current-claims grid.
    ''' Every refusal after the first check sets DialogResult to None so the dialog stays open; the
    ''' first check leaves DialogResult unchanged.
    ''' </summary>
    Private Sub CreateCreditorClaim()
        ' A one-time payment needs a new amount and a new valid pay date, because values equal to
        ' the baseline are not used for generation. Periodic pay needs an amount and both term
        ' dates.
        If cmbRegularity.SelectedIndex = 0 AndAlso
        (String.IsNullOrEmpty(txtSalary.Text) OrElse txtSalary.Text = _unzip.Amount OrElse
        Not ValidationContext.DateIsValid(mtbDateOnContractPay, False) OrElse
        mtbDateOnContractPay.Text = _unzip.DatePay) OrElse
        cmbRegularity.SelectedIndex <> 0 AndAlso
        (String.IsNullOrEmpty(txtSalary.Text) OrElse
        Not ValidationContext.DateIsValid(mtbDateStart, False) OrElse
        Not ValidationContext.DateIsValid(mtbDateFinish, False)) Then
            Alert.Info(Me, "При необходимости создайте вручную текущие требования или внесите изменения в  раннее созданные.")
            Exit Sub
        End If
        Dim message As String = String.Empty
        message += "Будет создано "
        Dim dateStart As DateTime

        ' The start date is required for every regularity, since both the one-time check below and
        ' the periodic builders read it.
        If ValidationContext.DateIsValid(mtbDateStart, False) Then
            DateTime.TryParse(mtbDateStart.Text, dateStart)
        Else
            Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату начала действия договора")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Dim dateFinish As DateTime

        ' The finish date is parsed only for periodic claims; for a one-time payment dateFinish
        ' keeps DateTime's default value.
        If Not cmbRegularity.SelectedIndex = 0 Then
            If ValidationContext.DateIsValid(mtbDateFinish, False) Then
                DateTime.TryParse(mtbDateFinish.Text, dateFinish)
            Else
                Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату окончания действия договора")
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        End If

        ' A payment on day 29–31 is refused if any month that gets a claim is shorter than that
        ' day: each month of the term, moved one month forward for monthly pay in the following
        ' month, and the quarter-end and finish months for quarterly pay. Building that claim's
        ' date would throw. Example: day 31 with a term that touches April.
        If (cmbRegularity.SelectedIndex = 1 OrElse cmbRegularity.SelectedIndex = 2) AndAlso
        (cmbDateOnContractPay.SelectedItem = "29" OrElse
        cmbDateOnContractPay.SelectedItem = "30" OrElse
        cmbDateOnContractPay.SelectedItem = "31") Then
            ' Shifts by one month for monthly pay when the info choice is index 0, the
            ' following-month option, matching the shift in CreateCreditorClaimWithMonthTime.
            ' Quarterly pay is checked on its own months without a shift.
            Dim monthShift As Integer = If(cmbRegularity.SelectedIndex = 1 AndAlso cmbInfoPayment.SelectedIndex = 0, 1, 0)
            For Each curentDate In Util.GetMonthsBetweenTwoDate(dateStart.AddMonths(monthShift), dateFinish.AddMonths(monthShift))
                If (cmbRegularity.SelectedIndex = 1 OrElse curentDate.Month Mod 3 = 0 OrElse (curentDate.Year = dateFinish.Year AndAlso curentDate.Month = dateFinish.Month)) AndAlso
                Date.DaysInMonth(curentDate.Year, curentDate.Month) < CType(cmbDateOnContractPay.SelectedItem, Integer) Then
                    Alert.Info(Me, "Выбранный вариант даты оплаты " & cmbDateOnContractPay.SelectedItem & " число - не может быть применен ко всему сроку действия договора " & dateStart.ToShortDateString & " - " & dateFinish.ToShortDateString)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            Next
        End If

        ' A one-time payment always makes one claim; periodic pay counts the months of the term,
        ' or the quarters when index 2 is chosen.
        If cmbRegularity.SelectedIndex = 0 Then
            message += "1 текущее требование "
        Else
            Dim count As Integer = Util.GetMonthsBetweenTwoDate(dateStart, dateFinish).Count

            ' Counts calendar quarters from the one holding dateStart until a quarter starts after
            ' dateFinish. Example: 15 Feb to 10 Aug starts at 1 Jan and counts 1 Jan, 1 Apr and 1
            ' Jul, giving 3; 1 Oct is past the finish.
            If cmbRegularity.SelectedIndex = 2 AndAlso cmbRegularity.SelectedIndex = 2 Then
                count = 0
                Dim startCurrentDate As DateTime = New DateTime(dateStart.Year, GetStartMonthByDate(dateStart), 1)
                While startCurrentDate.CompareTo(dateFinish) <= 0
                    Dim endCurrentDate As DateTime = startCurrentDate.AddMonths(3)
                    endCurrentDate.AddDays(-1)
                    startCurrentDate = startCurrentDate.AddMonths(3)
                    count += 1
                End While
            End If

            ' Russian noun forms: 1 takes the singular, 2 to 4 the paucal form, 5 and more the
            ' genitive plural; a count of 0 adds no number at all.
            If count = 1 Then
                message += count.ToString & " текущee требованиe"
            End If
            If count >= 2 AndAlso count <= 4 Then
                message += count.ToString & " текущих требования"
            End If
            If count >= 5 Then
                message += count.ToString & " текущих требований "
            End If
        End If

        ' A one-time payment needs a valid full date in the masked box; periodic pay needs a
        ' chosen day in the combo.
        If (cmbRegularity.SelectedIndex = 0 AndAlso Not ValidationContext.DateIsValid(mtbDateOnContractPay, False)) OrElse
        (Not cmbRegularity.SelectedIndex = 0 AndAlso cmbDateOnContractPay.SelectedIndex = -1) Then
            Alert.Info(Me, "Для создания текущих требований необходимо заполнить дату оплаты по договору")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        message += _numberGroupTitle
        message += " об оплате услуг привлеченных специалистов"

        ' A periodic term that starts on day 1 and ends on the last day of its month covers whole
        ' months, so only OK/Cancel is asked. Otherwise a three-way dialog decides on proration,
        ' and any answer other than Yes or No cancels. Example: 1 Mar to 31 May asks OK/Cancel,
        ' while 10 Mar to 31 May asks about proration. A one-time payment gets no confirmation.
        If Not cmbRegularity.SelectedIndex = 0 Then
            If Not dateStart = New DateTime(dateStart.Year, dateStart.Month, 1) OrElse
                Not dateFinish = New DateTime(dateFinish.Year, dateFinish.Month, DateTime.DaysInMonth(dateFinish.Year, dateFinish.Month)) Then
                message += vbCrLf & vbCrLf & "Расчитать оплату услуг пропорционально количеству отработанных дней?"

                Dim dialogWithIconAndTooltip As New FormDialogWithIconAndTooltip(message)
                dialogWithIconAndTooltip.ShowDialog(Me)

                Select Case dialogWithIconAndTooltip.DialogWithIconAndTooltipResult
                    Case FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.Yes
                        _weCalculateOperationsForMonths = True
                    Case FormDialogWithIconAndTooltip.DialogWithIconAndTooltipResults.No
                        _weCalculateOperationsForMonths = False
                    Case Else
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Me.Cursor = Cursors.Default
                        Exit Sub
                End Select
            Else
                If Not Alert.OkCancel(Me, message) Then
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        End If

        ' Builds and saves the claims. Errors are reported inside that method and not rethrown, so
        ' the navigation below also runs after a failed save.
        CreateRegistryCreditors(_contactId, dateFinish)

        ' Opens the current-claims section and refreshes it, so the grid read below shows the
        ' saved rows.
        AMABaseController.Instance.DoCommand("CashOperationsSection")
        AMABaseController.Instance.DoCommand("RegistryClaimCurSection")
        AMAState.CurrentSection = "RegistryClaimCurSection"
        AMABaseController.Instance.DoCommand("Refresh")

        ' Each generated claim is matched to a grid row by name, sum and date, and the first match
        ' is selected; a claim with no matching row is skipped, and claims equal in all three
        ' fields select the same row.
        Dim grid As GridControl = DirectCast(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        For Each currentClaim In _crDS.CreditorClaim
            Dim rowSelect As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(
                Function(itm) CBool(CType(itm, Xceed.Grid.CellRow).Cells("_name").Value = currentClaim._name AndAlso
                                    CType(itm, Xceed.Grid.CellRow).Cells("claim_sum").Value = currentClaim.claim_sum AndAlso
                                    CType(itm, Xceed.Grid.CellRow).Cells("claim_date").Value = currentClaim.claim_date))
            If rowSelect IsNot Nothing Then
                grid.SelectedRows.Add(rowSelect)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves the creditor contact and fills a ClaimPostingData shared by all claims of this run.
    ''' Inside one ReadCommitted transaction on the shared connection it builds the claims for the
    ''' chosen regularity and saves them, committing only when both claim and registry rows exist.
    ''' </summary>
    Private Sub CreateRegistryCreditors(contactId As Guid, finishDate As DateTime)
        Dim claimInfo As New ClaimPostingData
        ' Uses the first team row. Item(0) is outside the Try, so an empty team table raises an
        ' error that reaches btnOK_Click's handler.
        Dim manProcTeam As ManagerProcedureTeamDS.ManagerProcedureTeamRow = _registryManagerSpecialistDS.ManagerProcedureTeam.Item(0)
        claimInfo.team_id = manProcTeam.team_id

        Dim inn As String = String.Empty
        If Not manProcTeam.IsinnNull Then inn = manProcTeam.inn

        ' Looks the contact up by name and the team row's INN, which is empty when null; if none
        ' exists, a contact is created from the team row, otherwise the first match is used.
        Dim contactDS As ContactDS = ContactBO.ExistsByNameINN(_contactName, inn, Guid.Empty)

        If contactDS.Contact.Count = 0 Then
            claimInfo.contact_id = ContactBO.CreateContactOnManagerProcedureTeam(_registryManagerSpecialistDS.ManagerProcedureTeam.Item(0), Nothing)
        Else
            claimInfo.contact_id = contactDS.Contact.Item(0).contact_id
        End If

        claimInfo.contactName = _contactName

        Dim dateStart As DateTime
        Dim dateFinish As DateTime

        ' When the start date is invalid, dateStart keeps DateTime's default value; only the
        ' one-time regularity may go on without it.
        If ValidationContext.DateIsValid(mtbDateStart, False) Then
            dateStart = Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard)
        Else
            If Not cmbRegularity.SelectedItem.Equals(DBCommon.ContractRegularity.OneTime) Then
                Alert.Info(Me, "Необходимо заполнить дату начала действия договора")
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        End If

        If ValidationContext.DateIsValid(mtbDateFinish, False) Then
            DateTime.TryParse(mtbDateFinish.Text, dateFinish)
        End If

        ' month receives the start date here. The periodic builders overwrite it for each claim,
        ' and a one-time claim takes its date from the pay-date box instead.
        If ValidationContext.DateIsValid(mtbDateOnContractPay, False) Then _
            claimInfo.month = Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard)

        ' Part 0 is the registry part used to look up and create the registry row; the claim rows
        ' themselves get _part 1 in the row builder.
        claimInfo.Part = 0
        claimInfo.Queue = _queue
        claimInfo.category = _unzip.Category

        Try
            ' The numbering lookups and the final save all run through this transaction, so a
            ' failure rolls back the whole run.
            claimInfo.transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

            ' Index 0 produces one claim for the whole amount, index 2 one claim per quarter, and
            ' any other index one claim per month.
            If cmbRegularity.SelectedIndex = 0 Then
                ' CDec parses the amount text; text that is not a number throws and ends in the
                ' Catch block.
                claimInfo.sumPay = Convert.ToDouble(CDec(txtSalary.Text))
                CreateCreditorClaim(claimInfo)
            Else
                If cmbRegularity.SelectedIndex = 2 Then
                    CreateCreditorClaimWithQuarterTime(dateStart, dateFinish, claimInfo)
                Else
                    CreateCreditorClaimWithMonthTime(dateStart, dateFinish, claimInfo)
                End If
            End If

            ' Nothing is written unless the builders added rows; an empty run is rolled back.
            If _crDS.CreditorClaim.Count > 0 AndAlso _crDS.CreditorRegistry.Count > 0 Then
                CreditorClaimBO.Create(_crDS, "", claimInfo.transaction)
                claimInfo.transaction.Commit()
                AMABaseController.Instance.DoCommand("Refresh")
            Else
                claimInfo.transaction.Rollback()
            End If
        Catch ex As Exception
            ' After Commit or Rollback an ADO.NET transaction no longer reports a connection, so
            ' this check skips a second rollback when the error came after completion, for example
            ' from the Refresh command.
            If claimInfo.transaction IsNot Nothing AndAlso claimInfo.transaction.Connection IsNot Nothing Then
                claimInfo.transaction.Rollback()
            End If
            _log.Error("Ошибка при создании текущих требований для дополнительного соглашения к договору привлеченного специалиста", ex)
            Alert.Error("Ошибка при создании текущих требований для дополнительного соглашения к договору привлеченного специалиста", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks calendar quarters from the one holding dateStart while the quarter start is on or
    ''' before dateFinish. Each pass makes one claim, clipped to the term and prorated by days only
    ''' when clipped and proration was chosen.
    ''' </summary>
    Private Sub CreateCreditorClaimWithQuarterTime(dateStart As DateTime, dateFinish As DateTime, ByRef claimInfo As ClaimPostingData)
        Dim quarterStartDate As DateTime = New DateTime(dateStart.Year, GetStartMonthByDate(dateStart), 1)
        While quarterStartDate.CompareTo(dateFinish) <= 0
            Dim startCurrentDate As DateTime = quarterStartDate
            ' The quarter end is the day before the next quarter starts; for example, 1 Apr gives
            ' 30 Jun.
            Dim endCurrentDate As DateTime = quarterStartDate.AddMonths(3).AddDays(-1)

            Dim sumInFormSave As Double = Convert.ToDouble(CType(txtSalary.Text, Decimal))
            Dim alreadySetStartDate = True
            Dim alreadySetFinishDate = True

            ' daysInPeriod is the full length of the quarter, taken before clipping, and serves as
            ' the proration divisor. Example: Apr to Jun is 91 days; a term starting 16 May covers
            ' 46 of them, so 9100 becomes 9100 / 91 * 46 = 4600.
            Dim daysInPeriod As Long = DateDiff(DateInterval.Day, startCurrentDate, endCurrentDate) + 1

            If startCurrentDate < dateStart Then
                startCurrentDate = dateStart
                alreadySetStartDate = False
            End If

            If endCurrentDate > dateFinish Then
                endCurrentDate = dateFinish
                alreadySetFinishDate = False
            End If

            ' Only a quarter clipped at either end is prorated, and only if the user chose
            ' proration; every other quarter carries the full amount.
            If Not alreadySetStartDate OrElse Not alreadySetFinishDate Then
                If _weCalculateOperationsForMonths Then
                    sumInFormSave = (sumInFormSave / daysInPeriod) * (DateDiff(DateInterval.Day, startCurrentDate, endCurrentDate) + 1)
                End If
            End If
            claimInfo.sumPay = sumInFormSave
            ' The clipped quarter end supplies the year and month of the claim date; the day
            ' itself is chosen in CreateCreditorClaim.
            claimInfo.month = endCurrentDate
            claimInfo.finalDate = dateFinish

            CreateCreditorClaim(claimInfo)

            quarterStartDate = quarterStartDate.AddMonths(3)
        End While
    End Sub

    ''' <summary>
    ''' Makes one claim per month of the term, optionally moved to the following month and prorated
    ''' in the first and last months.
    ''' </summary>
    Private Sub CreateCreditorClaimWithMonthTime(dateStart As DateTime, dateFinish As DateTime, ByRef claimInfo As ClaimPostingData)
        Dim dayStart As Integer = 0
        Dim dayFinish As Integer

        ' dayStart is the inclusive count of days worked in the first month. For 10 Jan to 31 Mar
        ' it is 31 - 10 + 1 = 22; within a single month it is the finish day minus the start day
        ' plus 1.
        If dateStart.Month = dateFinish.Month AndAlso dateStart.Year = dateFinish.Year Then
            dayStart = dateFinish.Day - dateStart.Day + 1
        Else
            dayStart = Date.DaysInMonth(Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard).Year, Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard).Month) - Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard).Day + 1
        End If

        ' Index 0 of the info choice is the following-month option, so both ends move one month
        ' and each claim falls in the month after the service month. The day counts refer to the
        ' service months, since they come from the unshifted text boxes.
        If cmbInfoPayment.SelectedIndex = 0 Then
            dateStart = dateStart.AddMonths(1)
            dateFinish = dateFinish.AddMonths(1)
        End If

        ' dayFinish is the number of days worked in the last month, counted from day 1.
        dayFinish = Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.Standard).Day

        For Each currentDate In Util.GetMonthsBetweenTwoDate(dateStart, dateFinish)
            Dim sumInFormsSave As Double = Convert.ToDouble(CType(txtSalary.Text, Decimal))

            ' With proration the first month pays the amount / days in the start month * dayStart,
            ' and the last month pays the amount / days in the finish month * dayFinish; the
            ' months between pay in full. Example: 31000 from 10 Jan gives 31000 / 31 * 22 =
            ' 22000. When start and finish share a month, only the first branch applies.
            If _weCalculateOperationsForMonths Then
                If currentDate.Year = dateStart.Year AndAlso currentDate.Month = dateStart.Month Then
                    sumInFormsSave = Convert.ToDouble((CType(txtSalary.Text, Decimal) / Date.DaysInMonth(Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard).Year, Util.ParseDate(mtbDateStart.Text, Util.DateFormat.Standard).Month)) * dayStart)
                ElseIf currentDate.Year = dateFinish.Year AndAlso currentDate.Month = dateFinish.Month Then
                    sumInFormsSave = Convert.ToDouble((CType(txtSalary.Text, Decimal) / Date.DaysInMonth(Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.Standard).Year, Util.ParseDate(mtbDateFinish.Text, Util.DateFormat.Standard).Month)) * dayFinish)
                End If
            End If

            claimInfo.sumPay = sumInFormsSave
            claimInfo.month = currentDate
            claimInfo.finalDate = dateFinish
            CreateCreditorClaim(claimInfo)
        Next
    End Sub

    ''' <summary>
    ''' Returns the first month of the calendar quarter holding the date; for example, August gives
    ''' 7 and November gives 10.
    ''' </summary>
    Private Function GetStartMonthByDate(dateValue As Date) As Integer
        Dim startMonth As Integer
        Select Case dateValue.Month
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
    ''' Works out the claim date and the claim text, then passes them to the four-argument overload.
    ''' A one-time payment takes its date from the pay-date box, and a failed parse leaves
    ''' Date.MinValue.
    ''' </summary>
    Private Sub CreateCreditorClaim(claimInfo As ClaimPostingData)
        Dim creditorClaimDate As Date
        Dim sumClaim As Double = claimInfo.sumPay
        Dim numberContractGroupTitle As String
        If cmbRegularity.SelectedIndex = 0 Then
            DateTime.TryParse(mtbDateOnContractPay.Text, creditorClaimDate)
        Else
            creditorClaimDate = claimInfo.finalDate
            Dim calendarManager As New OBVEVO.SharpUtils.Actions.WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
            'Индекс производственного календаря
            Dim calendarIndex As Integer = calendarManager.GetCalendarIndexByYear(claimInfo.month.Year)
            Dim dayNumber As Integer = 0
            ' Combo position i stands for day i + 1. The last-day entry takes the month's length
            ' instead, so February with that choice gives 28 or 29.
            If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                dayNumber = Date.DaysInMonth(claimInfo.month.Year, claimInfo.month.Month)
            Else
                dayNumber = cmbDateOnContractPay.SelectedIndex + 1
            End If
            ' Without a production calendar for that year, the nominal day is used unchanged.
            If calendarIndex = -1 Then
                creditorClaimDate = New Date(claimInfo.month.Year, claimInfo.month.Month, dayNumber)
            Else
                Dim monthCalendar As Integer() = calendarManager.Years(calendarIndex).GetHolidaysInMonth(claimInfo.month.Month)
                Dim daynumberClaim = 0
                Dim dateOut As Date = claimInfo.month
                If cmbDateOnContractPay.SelectedItem = "Последний день" Then
                    daynumberClaim = Date.DaysInMonth(claimInfo.month.Year, claimInfo.month.Month)
                    dateOut = New Date(claimInfo.month.Year, claimInfo.month.Month, daynumberClaim)
                Else
                    daynumberClaim = cmbDateOnContractPay.SelectedIndex + 1
                    dateOut = New Date(claimInfo.month.Year, claimInfo.month.Month, daynumberClaim)
                End If
                ' Holiday option 1 moves the date back and option 2 moves it forward, one day at a
                ' time, while the day is in the month's holiday list; other options keep the
                ' nominal day. Example: day 1 with days 1 and 2 listed and option 2 gives day 3.
                ' Crossing into another month reloads that month's list, and a year with no
                ' calendar stops the walk.
                If cmbHolidayPay.SelectedIndex = 1 OrElse cmbHolidayPay.SelectedIndex = 2 Then
                    Do While monthCalendar.Contains(daynumberClaim)
                        Select Case (cmbHolidayPay.SelectedIndex)
                            Case 1
                                dateOut = dateOut.AddDays(-1)
                                daynumberClaim = dateOut.Day
                            Case 2
                                dateOut = dateOut.AddDays(1)
                                daynumberClaim = dateOut.Day
                        End Select
                        calendarIndex = calendarManager.GetCalendarIndexByYear(dateOut.Year)
                        If calendarIndex = -1 Then
                            creditorClaimDate = New Date(dateOut.Year, dateOut.Month, dayNumber)
                            Exit Do
                        End If
                        monthCalendar = calendarManager.Years(calendarIndex).GetHolidaysInMonth(dateOut.Month)
                    Loop
                End If
                ' The date reached by the walk is the one the claim gets.
                creditorClaimDate = New Date(dateOut.Year, dateOut.Month, daynumberClaim)
            End If
            sumClaim = claimInfo.sumPay
        End If
        ' Builds the claim text from the name, a "№ number" part and an "от date г." part, each
        ' added only when filled; with no name the text starts with a space, as in " № 5".
        numberContractGroupTitle = String.Empty
        If Not String.IsNullOrEmpty(txtNameContract.Text) Then
            numberContractGroupTitle = txtNameContract.Text
        End If
        If Not String.IsNullOrEmpty(txtNumber.Text) Then
            numberContractGroupTitle = numberContractGroupTitle & " " & "№ " & txtNumber.Text
        End If
        If Not String.IsNullOrEmpty(mtbDateContract.Text) Then
            numberContractGroupTitle = numberContractGroupTitle & " " & "от " & mtbDateContract.Text & " г."
        End If
        CreateCreditorClaim(claimInfo, creditorClaimDate, sumClaim, numberContractGroupTitle)
    End Sub

    ''' <summary>
    ''' Creates one claim row in _crDS and ties it to the creditor's registry row, creating that row
    ''' when the table has none. Numbers come from the database through the run's transaction, and
    ''' the row is added to its table only after registry_id and _queue are set.
    ''' </summary>
    Private Sub CreateCreditorClaim(claimInfo As ClaimPostingData, creditorClaimDate As Date, sumClaim As Double, claim As String)
        Dim creRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(_crDS)
        creRow.claim_date = creditorClaimDate
        creRow.claim_sum = CDec(sumClaim)
        creRow.include = True
        creRow.manproc_id = _manProcId
        creRow._part = 1
        creRow._name = claimInfo.contactName
        creRow.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, CByte(claimInfo.Queue), 0, Guid.Empty, claimInfo.transaction)
        creRow.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, CByte(claimInfo.Queue), claimInfo.transaction)
        creRow.man_proc_team_id = claimInfo.team_id
        creRow.claim = claim
        creRow._contact_id = claimInfo.contact_id
        creRow.commitment = claimInfo.category

        ' Brings the creditor's existing registry entry for this queue and part into _crDS if
        ' there is one; the table's count below then decides between reusing it and creating a new
        ' one.
        CreditorRegistryBO.GetByCreditor(_manProcId, CByte(claimInfo.Queue), claimInfo.Part, creRow._contact_id, _crDS, False, claimInfo.transaction)

        Dim registry As CreditorRegistryDS.CreditorRegistryRow
        ' Once a registry row exists, later claims reuse row 0, so all claims of a run share one
        ' registry row and date_in is the date of the first claim.
        If _crDS.CreditorRegistry.Count = 0 Then
            registry = CreditorRegistryBO.NewCreditorRegistryRow(_crDS)
            creRow.registry_id = registry.registry_id
            registry.manproc_id = _manProcId
            registry.queue = CByte(claimInfo.Queue)
            registry.part = claimInfo.Part
            registry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, claimInfo.contact_id, claimInfo.transaction)
            registry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(claimInfo.Queue), claimInfo.Part, Guid.Empty, claimInfo.transaction)
            registry.contact_id = claimInfo.contact_id
            registry.date_in = creRow.claim_date
            _crDS.CreditorRegistry.AddCreditorRegistryRow(registry)
        Else
            creRow.registry_id = _crDS.CreditorRegistry(0).registry_id
        End If

        creRow.Setclaim_ref_idNull()
        ' The claim's queue is taken from the registry row it is tied to.
        creRow._queue = _crDS.CreditorRegistry(0).queue
        _crDS.CreditorClaim.AddCreditorClaimRow(creRow)
    End Sub

    ''' <summary>
    ''' Carries values shared across the claims of one run. The builders overwrite sumPay, month and
    ''' finalDate before each CreateCreditorClaim call, which reads them at once, so one instance
    ''' serves every claim.
    ''' </summary>
    Private NotInheritable Class ClaimPostingData
        Public Property contact_id As Guid
        Public Property contactName As String
        Public Property Part As Byte
        Public Property Queue As Integer
        Public Property month As DateTime
        Public Property finalDate As DateTime
        Public Property transaction As IDbTransaction
        Public Property team_id As Guid
        Public Property sumPay As Double
        Public Property category As String
    End Class

#End Region

#End Region

#Region " Подстановка полей, связанных с выбором ТИПА ОПЛАТЫ "

    ''' <summary>
    ''' Hourly pay keeps the amount enabled as a rate per hour, while other non-fixed types disable
    ''' and clear it; both hide and clear the regularity and pay-date controls. A fixed sum shows
    ''' the pay-date control that matches the regularity. Comparisons use lowercased text, and
    ''' cmbRegularity_Visible runs last and may hide the amount again.
    ''' </summary>
    Private Sub cmbPaymentType_SelectionChangeCommitted()

        If Not cmbPaymentType.Text.ToLower.Equals("фиксированная сумма") Then
            If cmbPaymentType.Text.ToLower.Equals("почасовая оплата") Then
                txtSalary.Enabled = True
                lblAmountRub.Text = "руб./час"
            Else
                txtSalary.Enabled = False
                lblAmountRub.Text = "руб."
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
            mtbDateOnContractPay.Visible = (cmbRegularity.SelectedIndex = 0)
            dpDateOnContractPay.Visible = (cmbRegularity.SelectedIndex = 0)
            cmbDateOnContractPay.Visible = Not (cmbRegularity.SelectedIndex = 0)
            lblInfoPayment.Enabled = True
            cmbInfoPayment.Enabled = True
            cmbHolidayPay.Enabled = True
            lblInfoAboutHolidayPay.Enabled = True
            cmbRegularity.Enabled = True
            cmbRegularity.Visible = True
        End If

        cmbRegularity_Visible()

    End Sub

    ''' <summary>
    ''' Converts the payment-type index to DBCommon.PaymentType through its numeric text, so the
    ''' list order must match the enum values. FromCompletedWork hides the amount controls, and the
    ''' regularity combo is shown only for a fixed sum.
    ''' </summary>
    Private Sub cmbRegularity_Visible()
        Dim contractPayType As DBCommon.PaymentType
        If cmbPaymentType Is Nothing Then Return
        If [Enum].TryParse(cmbPaymentType.SelectedIndex, contractPayType) Then
            Dim isVisible = (contractPayType <> DBCommon.PaymentType.FromCompletedWork)
            lblAmount.Visible = isVisible
            txtSalary.Visible = isVisible
            lblAmountRub.Visible = isVisible
            cmbRegularity.Visible = isVisible AndAlso cmbPaymentType.Text.ToLower.Equals("фиксированная сумма")
        End If
    End Sub

    ''' <summary>
    ''' Reruns the layout on any text change, including those made on Load and by the refusal
    ''' handlers, without the edit-mode check.
    ''' </summary>
    Private Sub cmbPaymentType_TextChanged(sender As Object, e As EventArgs) Handles cmbPaymentType.TextChanged
        cmbPaymentType_SelectionChangeCommitted()
    End Sub

#End Region

#Region " Валидация данных "

    ''' <summary>
    ''' Revalidates whenever one of the text fields that ValidateData reads is edited.
    ''' </summary>
    Private Sub SomeTextChanged(sender As Object, e As EventArgs) Handles mtbDateContract.TextChanged,
                                                                     txtNumber.TextChanged, mtbDateFinish.TextChanged,
                                                                     mtbDateStart.TextChanged, cmbPaymentType.TextChanged,
                                                                     mtbDateOnContractPay.TextChanged, txtSalary.TextChanged
        btnOK.Enabled = ValidateData()
    End Sub

    ''' <summary>
    ''' Runs all checks in one ValidationContext tied to tipValidation and returns whether every
    ''' check passed; the OK button is enabled from this result.
    ''' </summary>
    Private Function ValidateData() As Boolean
        Dim ctx As New ValidationContext(tipValidation)

        ctx.ValidateRequired(txtNumber, -1, False)
        ctx.ValidateRequired(mtbDateContract)

        ctx.ValidateCurrency(txtSalary, 0.01, Double.MaxValue)

        ctx.ValidateDate(mtbDateContract, False)
        ctx.ValidateDate(mtbDateStart, False)
        ctx.ValidateDate(mtbDateFinish, False)

        ' The amount is required only for fixed and hourly pay. Both SelectedItem and the
        ' lowercased text are checked, so a typed value counts too.
        If cmbPaymentType.SelectedItem = "Фиксированная сумма" OrElse
            cmbPaymentType.Text.ToLower = "фиксированная сумма" OrElse
            cmbPaymentType.SelectedItem = "Почасовая оплата" OrElse
            cmbPaymentType.Text.ToLower = "почасовая оплата" Then
            ctx.ValidateRequired(txtSalary, -1, False)
        End If

        If cmbPaymentType.SelectedItem = "Фиксированная сумма" OrElse
            cmbPaymentType.Text.ToLower = "фиксированная сумма" Then
            ' Going by the messages, a one-time agreement accepts equal start and finish dates,
            ' while periodic ones need the start before the finish.
            If cmbRegularity.SelectedIndex = 0 Then
                ctx.ValidateDateRangeGT(mtbDateStart, mtbDateFinish, "Начальная дата должна быть не больше чем Конечная.",
                                "Конечная дата должна быть не меньше чем Начальная.")
            Else
                ctx.ValidateDateRange(mtbDateStart, mtbDateFinish, "Начальная дата должна быть меньше чем Конечная.",
                                "Конечная дата должна быть больше чем Начальная.")
            End If
        End If

        Return ctx.Validated
    End Function

#End Region

#Region " Информация о планируемых платежах "

    ''' <summary>
    ''' Wired to the pay-day combo's index change. It refills the info choices in the wording that
    ''' fits a numbered day or the last day and resets the choice to index 0, the following-month
    ''' option; for quarterly pay only the label text changes.
    ''' </summary>
    Private Sub cmbExspence_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbDateOnContractPay.SelectedIndexChanged
        cmbInfoPayment.Items.Clear()
        If cmbDateOnContractPay.SelectedItem = "Последний день" Then
            If cmbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(__OfferListEndOfMonth)
                cmbInfoPayment.SelectedIndex = 0
            End If
        Else
            If cmbRegularity.SelectedIndex = 2 Then
                lblInfoPayment.Text = "числа последнего месяца каждого квартала"
            Else
                cmbInfoPayment.Items.AddRange(__OfferList)
                cmbInfoPayment.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches between the full-date box for a one-time payment and the day combo for periodic
    ''' pay. When nothing is chosen, the day defaults to index 0 and the holiday option to index 2.
    ''' Quarterly pay shows a fixed label, while monthly pay refills the info choices and selects
    ''' index 0. Validation reruns because the date-range rule depends on the regularity.
    ''' </summary>
    Private Sub cmbRegularity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRegularity.SelectedIndexChanged
        _allReadyRegularity = CType(cmbRegularity.SelectedIndex <> 0, Boolean)
        _lastRegularityIndex = cmbRegularity.SelectedIndex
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
            If cmbDateOnContractPay.SelectedIndex = -1 Then _
                cmbDateOnContractPay.SelectedIndex = 0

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
                    cmbInfoPayment.Items.AddRange(__OfferListEndOfMonth)
                Else
                    cmbInfoPayment.Items.AddRange(__OfferList)
                End If
                cmbInfoPayment.SelectedIndex = 0
            End If

            lblInfoAboutHolidayPay.Visible = True
            cmbHolidayPay.Visible = True
            If cmbHolidayPay.SelectedIndex = -1 Then _
                cmbHolidayPay.SelectedIndex = 2
        End If

        btnOK.Enabled = ValidateData()
    End Sub
    Private _allReadyRegularity As Boolean = False
    Private _allReadyInfoPayment As Boolean = False
    Private _allReadyHolidayPay As Boolean = False
    ''' <summary>
    ''' The -1 defaults remain until the first SelectedIndexChanged of each combo records a real
    ''' index.
    ''' </summary>
    Private _lastRegularityIndex As Integer = -1
    Private _lastInfoPaymentIndex As Integer = -1
    Private _lastHolidayPayIndex As Integer = -1
    Private _lastSelectedIndexPaymentType As Integer = -1

    ''' <summary>
    ''' While an agreement is being created, the contract date is copied into the start date until a
    ''' valid start date is set elsewhere. The copy itself raises mtbDateStart's TextChanged
    ''' handler, which may set _didSetStartDate, and resetting it right after keeps copying enabled.
    ''' </summary>
    Private Sub mtbDateContract_TextChanged(sender As Object, e As EventArgs) Handles mtbDateContract.TextChanged
        If _showInfoText AndAlso Not _didSetStartDate Then
            mtbDateStart.Text = mtbDateContract.Text
            _didSetStartDate = False
        End If
        btnOK.Enabled = ValidateData()
    End Sub

    Private _didSetStartDate As Boolean = False

    ''' <summary>
    ''' Wired to TextChanged despite its name: a valid start date, whether typed or loaded, stops
    ''' the contract-date copy.
    ''' </summary>
    Private Sub mtbDateStart_Enter(sender As Object, e As EventArgs) Handles mtbDateStart.TextChanged
        If _showInfoText AndAlso ValidationContext.DateIsValid(mtbDateStart, False) Then _
            _didSetStartDate = True
        btnOK.Enabled = ValidateData()
    End Sub

    ''' <summary>
    ''' The order matters: index 0 is the following-month option, which makes the monthly builder
    ''' and the check for days 29 to 31 shift by one month.
    ''' </summary>
    Private __OfferList As Object() = {"число месяца, следующего за месяцем оказания услуг",
                                         "число месяца оказания услуг"}

    Private __OfferListEndOfMonth As Object() = {"месяца, следующего за месяцем оказания услуг",
                                                   "месяца оказания услуг"}

    ''' <summary>
    ''' When the masked box is still blank, showing only the mask's literal dots, the caret is moved
    ''' to the start; BeginInvoke queues this so it runs after the Enter event has been handled.
    ''' </summary>
    Private Sub SetTextByMaskedTextBox(sender As System.Object, e As System.EventArgs) Handles mtbDateFinish.Enter, mtbDateContract.Enter, mtbDateStart.Enter, mtbDateOnContractPay.Enter
        Dim mtb As MaskedTextBox = DirectCast(sender, MaskedTextBox)
        If mtb.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() mtb.[Select](0, 0)))
        End If
    End Sub

#End Region

End Class
End Namespace
