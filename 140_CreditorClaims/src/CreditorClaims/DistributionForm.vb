' Distributes one payment sum across the included creditor claims of a registry queue, in
' proportion to each claim's remaining debt. It previews each claim's share and, on OK, records
' the distribution and can also record matching outgoing account transactions. The parameterized
' constructor receives the claims, the queue identifiers, the procedure id and two datasets owned
' by the caller. Load fills the defaults and the account list, and every edit of the paid date,
' entry date or sum runs IsValidate and then UpdatePreview, which refreshes claimsForAssign and
' the _sum limit. btnOk_Click passes claimsForAssign to CreditorClaimBO.DistributeClaim, then
' writes the results into the caller's datasets and into the history-to-transaction map.
Imports OBVEVO.Domain.Declension
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics
Imports OBVEVO.Common.Util
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Enums
Imports OBVEVO.Common.Validation
Imports Interop.Datamart
Imports log4net
Imports System.Text
Imports System.Linq

Namespace CreditorClaims
Public Class DistributionForm

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(DistributionForm))

    ''' <summary>
    ''' Queue number passed in as create; it picks the queue name in the title and messages, the
    ''' history check and the transaction category in CreateOutcome.
    ''' </summary>
    Private queried As Byte
    Private EFRSBtype As Byte
    ''' <summary>
    ''' When set, queue 3 transactions get the fourth-queue category text instead of the third-queue
    ''' one.
    ''' </summary>
    Private reestrClass As Boolean
    Private id1 As Guid
    Private allowedClaims As List(Of ClaimInfo)
    ''' <summary>
    ''' Subset of allowedClaims rebuilt on each preview or paid-date change: only included claims
    ''' whose DateIn is on or before the paid date. DistributeClaim, CreateOutcome and the
    ''' confirmation total all read this list.
    ''' </summary>
    Private claimsForAssign As List(Of ClaimInfo)
    ''' <summary>
    ''' Filled only by CreateOutcome, keyed by history record id. Add throws if the same hist_id
    ''' comes up twice.
    ''' </summary>
    Private ReadOnly mHistIdWithAccountTransactionId As New Dictionary(Of Guid, Guid)
    ''' <summary>
    ''' Upper limit for the entered sum in IsValidate. It starts as the caller's total and is
    ''' replaced by the remaining debt of claimsForAssign whenever the paid date changes the
    ''' eligible set.
    ''' </summary>
    Private _sum As Double = 0D
    ''' <summary>
    ''' Holds ValidationContext.Validated right after the paid-date checks, so true means the date
    ''' parsed even if a later check failed.
    ''' </summary>
    Private wasIncorrectDates As Boolean = False
    ''' <summary>
    ''' Format with the distributed amount as {0} and the undistributed remainder as {1};
    ''' UpdatePreview fills it after its rounding loop.
    ''' </summary>
    Private RestDistrMessage As String = "Внимание! Распределилась сумма в размере {0} руб." & vbCrLf & "Остался не распределённым остаток в размере {1} руб."
    Private tolTip As New ToolTip()
    ''' <summary>
    ''' Last preview subitem whose tag was shown as a tooltip, so mouse moves inside the same cell
    ''' don't reset it.
    ''' </summary>
    Private pReviousItem As ListViewItem.ListViewSubItem = Nothing

    ''' <summary>
    ''' Caller's dataset; CreateOutcome appends new account transaction rows to it.
    ''' </summary>
    Private ManagerProcedureDS As AccountDS
    ''' <summary>
    ''' Caller's dataset; AddFromCreditorRegistryDS appends copies of the newly created history rows
    ''' to it.
    ''' </summary>
    Private CreditorRegistryDS As CreditorRegistryDS


    ''' <summary>
    ''' Конструктор по умолчанию
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Соответствие идентификаторов записей истории и созданных транзакций
    ''' </summary>
    Public ReadOnly Property GetHistIdWithAccountTransactionId As Dictionary(Of Guid, Guid)
        Get
            ' Returns the live dictionary rather than a copy, so the caller sees entries added by
            ' CreateOutcome after the dialog closes.
            Return mHistIdWithAccountTransactionId
        End Get
    End Property

    ''' <summary>
    ''' Переназначенный конструктор
    ''' </summary>
    ''' <param name="claims"></param>
    ''' <param name="totalRestSum"></param>
    ''' <param name="mBoolean"></param>
    ''' <param name="create"></param>
    ''' <param name="manProcId"></param>
    ''' <param name="tt"></param>
    ''' <param name="cr"></param>
    ''' <remarks></remarks>
	Public Sub New(ByRef claims As List(Of ClaimInfo), ByRef totalRestSum As DECIMAL, ByRef mBoolean As Boolean, ByVal create As Byte, ByVal id As Byte, ByVal manProcId As System.Guid, ByVal tt As OBVEVO.Data.AccountDS, ByVal cr As OBVEVO.Data.CreditorRegistryDS)
        ' Chains to the default constructor so the designer controls exist before the fields below
        ' are set. The lists and datasets are kept by reference, not copied.
        Me.New()

        Me.queried = create
        Me.EFRSBtype = id
        Me.allowedClaims = claims
        Me._sum = Convert.ToDouble(totalRestSum)
        Me.reestrClass = mBoolean
        Me.id1 = manProcId
        Me.ManagerProcedureDS = tt
        Me.CreditorRegistryDS = cr

    End Sub

    ''' <summary>
    ''' Обработчик загрузки формы
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormCreditorAssign_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Appends the queue name in the genitive case to the title, built from the queue
            ' number, the id value and the class flag.
            Me.Text = Me.Text & " " & StringUtils.CreditorQueueName2(Me.queried, Me.EFRSBtype, Me.reestrClass, OBVEVO.Domain.Declension.Padezh.Genitive) '"первой очереди"
            'Предопределенные условия
            If Me.allowedClaims.Count = 0 Then
                Alert.Info(Me, "Требований включенных в реестр по " & StringUtils.CreditorQueueName2(Me.queried, Me.EFRSBtype, Me.reestrClass, OBVEVO.Domain.Declension.Padezh.Genitive) & " не найдено. В распределении участвуют только ""Включенные в реестр"" требования.")
                btnOk.Enabled = False
            ElseIf CDec(Me._sum) = 0 Then
                Alert.Info(Me, "Общая сумма требований по " & StringUtils.CreditorQueueName2(Me.queried, Me.EFRSBtype, Me.reestrClass, OBVEVO.Domain.Declension.Padezh.Genitive) & " равна нулю.")
                btnOk.Enabled = False
            Else
                ' Setting these texts raises the TextChanged handlers, so validation and a preview
                ' already run during Load.
                mtbDatePaid.Text = GetDate(DateTime.Now)
                mtbDateIn.Text = GetDate(DateTime.Now)
                ' A zero sum is below the 0.01 minimum that IsValidate enforces, so OK stays
                ' disabled until a positive amount is typed.
                txtSum.Text = Util.FormatCurrency(0.0)
            End If

            lblLimitNote.Text = Util.FormatCurrency(Me._sum)
            ' The account list is loaded even when OK is disabled; its first entry becomes the
            ' default choice for CreateOutcome.
            cmbDebtorAccount.DataSource = prepareAccounts()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Any failure while loading closes the dialog after the error is shown.
            Me.Close()
        End Try

    End Sub


    ' Предварительный просмотр
    ''' <summary>
    ''' Вызывает получение списка требований для распределения
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdatePreview()
        ' Rebuilds the preview from scratch. It first recomputes the eligible claims and their
        ' remaining-debt total, then finds the largest amount whose rounded per-claim shares don't
        ' add up to more than the entered sum.
        ctlPreview.Items.Clear()
        Dim b As Double = ParseCurrency(txtSum.Text)
        Dim paid As DateTime = ParseDate(mtbDatePaid.Text)
        claimsForAssign = allowedClaims.Where(Function(fId As ClaimInfo) fId.Status = ClaimStatus.Included AndAlso fId.DateIn <= paid).ToList()
        ' The limit now follows the paid date, which is why the date handler validates a second
        ' time after this call.
        _sum = System.Convert.ToDouble(claimsForAssign.Sum(Function(s) s.RestSum))
        lblLimitNote.Text = Util.FormatCurrency(Me._sum)
        Dim krr As ClaimInfo
        Dim c As Integer = 0
        Dim l As Decimal = 0
        Dim i As Boolean = False

        'Рассчитывает долю каждого требования в общей сумме требований
        CreditorClaimBO.CalculateForCreditorRegistry(claimsForAssign, _sum)
        ' Starts one cent above the entered sum so the While loop always runs at least one pass.
        Dim summ As New Decimal(b + 0.01)
        Dim result As New List(Of CalibrationGroup)
        Dim total As New Decimal(b)
        Dim rest As Double = 0
        Dim sRound As Decimal
        Dim compT As Double
        ' Each pass distributes total, adds up the rounded shares and, if they exceed the entered
        ' sum, lowers total by a cent and tries again. For example, with b = 100 and rounded
        ' shares adding to 100.01, the next pass distributes 99.99.
        While summ > b
            result.Clear()
            summ = 0
            c = 0
            l = 0
            i = False
            ' The filter repeats the one used to build claimsForAssign, so every claim in the list
            ' takes part.
            For Each krr In claimsForAssign
                If krr.Status = ClaimStatus.Included AndAlso krr.DateIn <= paid Then
                    Dim cRound As Double = krr.DistributeValue(total) 'создаем переменную (cRound) округленного распределенного значения
                    krr.SumToPaid = cRound 'Присваеваем переменной «Можно выплатить» распределенное значение
                    ' The share paid on this claim as a percentage of its remaining debt; the
                    ' epsilon keeps the divisor nonzero for a claim with no remaining debt.
                    sRound = cRound / (krr.RestSum + Double.Epsilon) * 100 'присваеваем переменной (sRound) долю выплаты в процентах от суммы требования
                    Dim sRoundND As Decimal = Math.Round(sRound, 2)  'присваеваем переменной (sRoundND) значение sRound до второго знака после запятой
                    Dim newRecord As CalibrationGroup = New CalibrationGroup(krr.Name, krr.Percent, krr.PercentRound, cRound, sRound, sRoundND) 'создаем строку распределения
                    result.Add(newRecord)
                    summ += cRound 'за каждый проход цикла складывает плучившиеся ОКРУГЛЕНИЕ для проверки суммы выплат
                    ' The first claim's rounded percentage becomes the reference. Any later claim
                    ' that differs sets i, which shows the unequal-payment label and colours the
                    ' last column blue instead of green.
                    If c = 0 Then
                        l = sRoundND 'sRoundND присваиваетася переменной l только один раз в начале 
                    Else
                        If sRoundND <> l Then
                            i = True
                        End If
                    End If
                    c += 1
                End If
            Next

            ' Reflects the last pass only, since the flag is reset at the start of every pass.
            lblDifferentPaid.Visible = i
            rest = 0
            compT = summ
            ' The remainder is the part of the entered sum left over after rounding, such as 0.01
            ' when the shares add to 99.99 for b = 100.
            If compT < b Then
                rest = b - summ
            End If
            total -= 0.01
        End While

        ' rest comes from the final pass, whose total satisfied the loop condition, so the message
        ' reports what was really distributed.
        If rest > 0 Then
            lblDifferentPaid.Visible = True
            lblDifferentPaid.Text = String.Format(RestDistrMessage, Util.FormatCurrency(b - rest), Util.FormatCurrency(rest))
        End If
        'список строк распределения
        For Each rec In result
            Dim li As ListViewItem = ctlPreview.Items.Add(rec.Title)
            ' The subitem tags hold unrounded values to ten decimals; OnPreviewMouseMove shows
            ' them as tooltips.
            li.SubItems.Add(rec.Coefficient & "%").Tag = Math.Round(CDbl(rec.Amount), 10)
            li.SubItems.Add(Util.FormatCurrency(rec.Minimum))
            li.SubItems.Add(rec.Scale & "%").Tag = Math.Round(CDbl(rec.Maximum), 10)
        Next
        'политика представления
        For Each item As ListViewItem In ctlPreview.Items
            ' Needed so the per-subitem colour below is applied instead of the row style.
            item.UseItemStyleForSubItems = False
            item.SubItems(3).ForeColor = IIf(i, Drawing.Color.Blue, Drawing.Color.Green)
        Next
        ' Warns when history records dated after the paid date already exist for this procedure
        ' and queue.
        Dim wa As Boolean = CreditorClaimHistoryBO.HasHistoryAfterDateByQueue(id1, queried, EFRSBtype, paid)
        lblHasLateClaims.Visible = wa
    End Sub


    Public Sub OnPreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlPreview.MouseMove
        ' Shows the hovered cell's tag as a tooltip and clears it over cells without a tag. The
        ' tooltip is set again only when the pointer enters a different cell.
        Dim chit As ListViewHitTestInfo = ctlPreview.HitTest(e.X, e.Y)

        If Not chit.SubItem Is Nothing AndAlso Not chit.SubItem.Tag Is Nothing Then
            If Not chit.SubItem Is pReviousItem Then
                tolTip.SetToolTip(ctlPreview, chit.SubItem.Tag.ToString() & "... %")
            End If
            pReviousItem = chit.SubItem
        Else
            tolTip.SetToolTip(ctlPreview, "")
            pReviousItem = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Проверка корректности вводимой информации
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidate() As Boolean

        ' Checks run in order: paid date, sum between 0.01 and the current _sum limit, then entry
        ' date. The entry date is compared with the claims only if everything before it passed.
        Dim validationContext As New ValidationContext(tipValidation)

        ' Дата погашения
        validationContext.ValidateRequired(Me.mtbDatePaid)
        validationContext.ValidateDate(Me.mtbDatePaid)
        ' Captured before the sum checks, so it tells the date handler whether the paid date alone
        ' was usable.
        wasIncorrectDates = validationContext.Validated

        ' Сумма
        validationContext.ValidateRequired(Me.txtSum)
        validationContext.ValidateCurrency(Me.txtSum, 0.01, _sum)

        validationContext.ValidateRequired(mtbDateIn)
        validationContext.ValidateDate(mtbDateIn)
        If validationContext.Validated Then
            ' The entry date must be on or after the latest DateIn of any included claim, not just
            ' of those eligible at the paid date.
            Dim dateInMax = allowedClaims.Where(Function(fId As ClaimInfo) fId.Status = ClaimStatus.Included).Max(Function(m As ClaimInfo) m.DateIn)
            Dim dateIn = ParseDate(mtbDateIn.Text)
            If dateInMax <= dateIn Then
                validationContext.MarkValid(mtbDateIn)
            Else
                validationContext.MarkError(mtbDateIn, "Дата внесения в реестр должна быть не ранее даты включения в реест кредиторов")
            End If
        End If

        Return validationContext.Validated
    End Function

    ' Дата погашения TextChanged
    ''' <summary>
    ''' Обработчик события изменения даты погашения
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
	Private Sub mtbSelected_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDatePaid.TextChanged
        Try

            ' The first validation uses the old _sum limit; UpdatePreview then recomputes the
            ' limit for the new date.
            btnOk.Enabled = IsValidate()
            If btnOk.Enabled Then
                UpdatePreview()
                ' Validates again against the recomputed limit and clears the preview if the
                ' entered sum now exceeds it.
                btnOk.Enabled = IsValidate()
                If Not btnOk.Enabled Then
                    ctlPreview.Items.Clear()
                End If
            Else
                ctlPreview.Items.Clear()
                ' When the date is valid but another check failed, the eligible claims and the
                ' displayed limit are still refreshed, so the user sees the cap that applies to
                ' the new date.
                If wasIncorrectDates Then
                    Dim paid As DateTime = ParseDate(mtbDatePaid.Text)
                    claimsForAssign = allowedClaims.Where(Function(fId As ClaimInfo) fId.Status = ClaimStatus.Included AndAlso fId.DateIn <= paid).ToList()
                    _sum = System.Convert.ToDouble(claimsForAssign.Sum(Function(s) s.RestSum))
                    lblLimitNote.Text = Util.FormatCurrency(Me._sum)
                End If
            End If
        Catch exc As Exception
            ' Errors are only logged here, so an unexpected failure while typing leaves the form
            ' open without a message.
            log.Error("Error", exc)
        End Try
    End Sub

    Private Sub mtbDateIn_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateIn.TextChanged
        ' Same validate-then-preview flow as the sum handler, but without its error handling, so
        ' exceptions here propagate.
        btnOk.Enabled = IsValidate()
        If btnOk.Enabled Then
            UpdatePreview()
        Else
            ctlPreview.Items.Clear()
        End If
    End Sub


    ' Сумма TextChanged
    ''' <summary>
    ''' Обработчик события изменения суммы
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
	Private Sub txtSum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSum.TextChanged
        Try
            ' The preview is rebuilt only when every field is valid; otherwise it is cleared, so
            ' an invalid state never shows stale shares.
            btnOk.Enabled = IsValidate()
            If btnOk.Enabled Then
                UpdatePreview()
            Else
                ctlPreview.Items.Clear()
            End If
        Catch exc As Exception
            log.Error("Error", exc)
            ctlPreview.Items.Clear()
        End Try
    End Sub

     
    ''' <summary>
    ''' Обработчик события нажатия кнопки OK
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Try
            Cursor = Cursors.WaitCursor
            Try
                Dim sum As Double = ParseCurrency(Me.txtSum.Text)
                Dim dateIn As DateTime = ParseDate(mtbDateIn.Text)
                Dim paid As DateTime = ParseDate(mtbDatePaid.Text)


                Dim message As String = String.Empty 'текст сообщения
                ' A paid date later than the entry date only triggers a warning, which the user
                ' can accept to go on.
                If dateIn < paid Then
                    message += "Дата погашения больше, чем дата внесения записи." & vbCrLf
                End If

                If (message.Length > 0) AndAlso Not Alert.OkCancel(Me, message & "Продолжить распределение суммы?") Then
                    ' Setting DialogResult to None keeps the dialog open after the user cancels.
                    Me.DialogResult = DialogResult.None
                    Return
                End If


                ' Performs the distribution on claimsForAssign as built by the last preview; the
                ' history rows it returns are used below.
                Dim ds As CreditorRegistryDS = CreditorClaimBO.DistributeClaim(False, claimsForAssign, sum, dateIn, paid, Me.txtComment.Text)


                ' With no history rows, nothing is copied and no transactions are created.
                If ds.CreditorClaimHistory.Count > 0 Then

                    If cbCreateOutcome.Checked Then
                        ' Cancelling the transaction confirmation aborts the whole OK action, so
                        ' the history rows are not copied either.
                        If Not Alert.OkCancel(Me, GetOutcomeConfirmationMessage()) Then
                            Me.DialogResult = DialogResult.None
                            Return
                        End If

                        ' Runs before the history rows are copied, because it reads hist_id from
                        ' the returned dataset to fill the transaction map. The paid date is
                        ' passed as the transaction date.
                        CreateOutcome(ds, paid, sum)
                        ChangeStatisticFoundProcedureFirstQueueCreateOutcomeCheck()
                    End If

                    AddFromCreditorRegistryDS(ds)
                End If

            Finally
                Cursor = Cursors.Default
            End Try

        Catch ex As Exception
            ' Any failure keeps the dialog open and shows the error.
            Me.DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Отправляет статистику в Datamart о создании записей расходов
    ''' </summary>
    Private Sub ChangeStatisticFoundProcedureFirstQueueCreateOutcomeCheck()
        Dim selectedDebtorAccount = CType(cmbDebtorAccount.SelectedItem, AccountChoice)

        ' Sends the statistic only when the selected account is the cash desk (no debtor account)
        ' or a debtor account whose type is not 1, which AccountChoice labels as the main account.
        If selectedDebtorAccount.DebtorAccount Is Nothing OrElse selectedDebtorAccount.DebtorAccount.account_type <> 1 Then
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ClaimDistributeNotMainAccount, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Добавить записи в реестр 
    ''' </summary>   
    ''' <param name="CreditorRegistry"></param>
    ''' <remarks></remarks>
    Private Sub AddFromCreditorRegistryDS(ByVal CreditorRegistry As CreditorRegistryDS)
        ' Copies values through ItemArray into new rows of the form's dataset, because a DataRow
        ' can belong to only one DataTable.
        For Each item In CreditorRegistry.CreditorClaimHistory
            'Создаёт структуру записей
            Dim crItem = CreditorRegistryDS.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            crItem.ItemArray = item.ItemArray
            CreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(crItem)
        Next

    End Sub


    ''' <summary>
    ''' Создает записи расходов на вывод средств с расчетного счета
    ''' </summary>    
    ''' <param name="ds"></param>
    ''' <param name="dateIn"></param>
    ''' <remarks></remarks>
    Private Sub CreateOutcome(ds As CreditorRegistryDS, dateIn As date, sum As Double)

        Dim debtorAccount = CType(cmbDebtorAccount.SelectedItem, AccountChoice)

        Dim processManager As String = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(Me.id1).ManagerProcedure(0).manager_id, False, Nothing, False, Nothing)

        
        ' Builds one outgoing transaction per claim with a nonzero SumToPaid, each with a fresh
        ' id, and records it against that claim's history record.
        For Each claim In claimsForAssign
            If Not claim.SumToPaid = New Decimal(0) Then 'если выплачивается какая - то сумма
                ' Loads the claim row into ds so the lookup below can read its transaction_id.
                CreditorClaimBO.GetById(claim.ClaimID, ds, Nothing)

                Dim creditorClaimItem As CreditorRegistryDS.CreditorClaimRow = ds.CreditorClaim.FirstOrDefault(Function(c) c.claim_id = claim.ClaimID)


                Dim accountTransactionRow As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(ManagerProcedureDS) ' транзакция 
                ' The amount is written as a negative currency string, so each record is an
                ' outflow equal to the claim's payment.
                DBCommon.SetDbValue(accountTransactionRow, "amount", "-" & Util.FormatCurrency(claim.SumToPaid), DBCommon.DBTypeEnum.Currency)
                accountTransactionRow.notes = Me.txtComment.Text
                accountTransactionRow.payment_date = dateIn
                accountTransactionRow.transaction_date = dateIn
                accountTransactionRow.is_outcome_on_procedure = False
                'Либо транзакция (контрагент)не задана, либо не задана банковская запись(платежное поручение)
                If creditorClaimItem.Istransaction_idNull OrElse creditorClaimItem.transaction_id.Equals(Guid.Empty) Then
                    accountTransactionRow.transaction_type = 2
                    accountTransactionRow.payer = claim.CreditorName 'Кредитор
                    accountTransactionRow.account_id = debtorAccount.Account.account_id
                    If Not debtorAccount.DebtorAccount Is Nothing Then
                        accountTransactionRow.deptor_account_id = debtorAccount.DebtorAccount.deptor_account_id
                    End If

                End If
                accountTransactionRow.transaction_id = System.Guid.NewGuid

                ' The category text follows the queue number; queue 3 switches on reestrClass, and
                ' an unlisted queue gets an empty category.
                Select Case Me.queried
                    Case 1 ' первая оч
                        accountTransactionRow.category = "Погашение первой очереди реестра требований кредиторов"
                    Case 3 ' третья оч
                        If Me.reestrClass Then
                            accountTransactionRow.category = "Погашение четвертой очереди реестра требований кредиторов"
                        Else
                            accountTransactionRow.category = "Погашение третьей очереди реестра требований кредиторов"

                        End If
                    Case 2
                        accountTransactionRow.category = "Погашение второй очереди реестра требований кредиторов"
                    Case 10
                        accountTransactionRow.category = "Погашение третьей очереди реестра требований кредиторов"
                    Case 41, 42, 43, 44
                        accountTransactionRow.category = "Погашение требований, подлежащих удовлетворению после погашения реестра требований кредиторов"
                    Case 50
                        accountTransactionRow.category = "Погашение требований, подлежащих удовлетворению перед распределением ликвидационной квоты"
                    Case Else
                        accountTransactionRow.category = String.Empty
                End Select
                AccessInspector.SetRowAuthor(accountTransactionRow, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)

                accountTransactionRow.cur_claim_id = claim.ClaimID
                Me.ManagerProcedureDS.AccountTransaction.AddAccountTransactionRow(accountTransactionRow)
                Dim creditorClaim As CreditorRegistryDS.CreditorClaimHistoryRow = ds.CreditorClaimHistory.FirstOrDefault(Function(c) c.claim_id = claim.ClaimID)

                ' A claim without a matching history row in ds still gets its transaction, but no
                ' entry in the map.
                If Not creditorClaim Is Nothing Then
                    GetHistIdWithAccountTransactionId.Add(creditorClaim.hist_id, accountTransactionRow.transaction_id)
                End If


            End If
        Next

    End Sub


    Private Sub cbCreateOutcome_CheckedChanged(sender As Object, e As EventArgs) Handles cbCreateOutcome.CheckedChanged
        ' The account choice matters only when transactions are to be created.
        cmbDebtorAccount.Enabled = cbCreateOutcome.Checked        
    End Sub

    ''' <summary>
    ''' Формирует текст подтверждения
    ''' </summary>    
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOutcomeConfirmationMessage() As String

        Dim confirmationMessage As New StringBuilder()

        ' Shows the total of SumToPaid over claimsForAssign, the same amounts CreateOutcome turns
        ' into transactions.
        confirmationMessage.AppendFormat("Будут созданы записи расходов в подразделе Движение средств на общую сумму {0:#,#.00} рублей", claimsForAssign.Sum(Function(c) c.SumToPaid))
        confirmationMessage.Append(vbCrLf)
        confirmationMessage.Append("Все расходы не подтверждены платежным документом!")

        Return confirmationMessage.ToString
    End Function

    ''' <summary>
    ''' формируем список видов счетов
    ''' </summary>    
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function prepareAccounts() As List(Of AccountChoice)
        ' Builds the combo list in a fixed order: account group 1 with type 1 debtor accounts,
        ' group 3 with type 3, group 4 with type 2, then the cash desk from group 2.
        Dim result As New List(Of AccountChoice)
        Dim accounts As List(Of AccountDS.AccountRow) = AccountBO.GetAll(Me.id1, Nothing).Account.ToList()
        Dim debtorAccounts As List(Of DeptorAccountDS.DeptorAccountRow) = DeptorAccountBO.GetByManprocIdWithContactInfo(Me.id1).DeptorAccount.ToList()

        addAccountOrAssigment(result, accounts, debtorAccounts, 1)
        addAccountOrAssigment(result, accounts, debtorAccounts, 3)
        addAccountOrAssigment(result, accounts, debtorAccounts, 4)
        addAccountOrAssigment(result, accounts, debtorAccounts, 2)

        Return result
    End Function


    ''' <summary>
    ''' Pairs a ledger account row with an optional debtor bank account; ToString provides the combo
    ''' box text.
    ''' </summary>
    Private Class AccountChoice
        Property DebtorAccount As DeptorAccountDS.DeptorAccountRow
        Property Account As AccountDS.AccountRow

        Public Sub New(debtorAccount As DeptorAccountDS.DeptorAccountRow, account As AccountDS.AccountRow)
            Me.DebtorAccount = debtorAccount
            Me.Account = account
        End Sub

        Public Overrides Function ToString() As String
            ' No debtor account means the cash-desk choice.
            If Me.DebtorAccount Is Nothing Then
                Return "Касса"
            Else
                Dim formatString As String = String.Empty

                ' An account_type other than 1, 2 or 3 leaves the format empty, so the text
                ' becomes just ")".
                Select Case DebtorAccount.account_type
                    Case 1
                        formatString = "{0} {1} (Основной"
                    Case 2
                        formatString = "{0} {1} (Задатки"
                    Case 3
                        formatString = "{0} {1} (Залоговый"
                End Select

                ' Closed takes precedence over blocked when both flags are set.
                If Not Me.DebtorAccount.Isis_closeNull AndAlso Me.DebtorAccount.is_close Then
                    formatString += ", закрыт)"
                ElseIf Not Me.DebtorAccount.Isis_blockedNull AndAlso Me.DebtorAccount.is_blocked Then
                    formatString += ", заблокирован)"
                Else
                    formatString += ")"
                End If

                Return String.Format(formatString, Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account)
            End If
        End Function
    End Class

    Private Sub addAccountOrAssigment(result As List(Of AccountChoice), accounts As List(Of AccountDS.AccountRow), debtorAccounts As List(Of DeptorAccountDS.DeptorAccountRow), accountNumber As Long)
        ' Takes the first account whose group matches. If none exists, the group adds nothing,
        ' even when matching debtor accounts are present.
        Dim account As AccountDS.AccountRow = accounts.FirstOrDefault(Function(a) Not a.Isaccount_groupNull AndAlso a.account_group = accountNumber)

        If account Is Nothing Then
            Return
        End If
        ' Group 2 always gives a single cash-desk entry; the other groups give one entry per
        ' debtor account of the matching type, all sharing the same ledger account.
        Select Case accountNumber
            Case 2
                result.Add(New AccountChoice(Nothing, account))
            Case 1
                For Each debtorAccount In debtorAccounts.Where(Function(da) da.account_type = 1)
                    result.Add(New AccountChoice(debtorAccount, account))
                Next
            Case 4
                For Each debtorAccount In debtorAccounts.Where(Function(da) da.account_type = 2)
                    result.Add(New AccountChoice(debtorAccount, account))
                Next
            Case 3
                For Each debtorAccount In debtorAccounts.Where(Function(da) da.account_type = 3)
                    result.Add(New AccountChoice(debtorAccount, account))
                Next
        End Select

    End Sub


   
End Class
End Namespace
