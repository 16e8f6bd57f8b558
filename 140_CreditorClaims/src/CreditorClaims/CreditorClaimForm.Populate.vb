' Loads or creates the creditor claim row shown by this form and fills its controls from that row.
' PopulateClaimForm puts one claim row into _creditorRegistryData: a blank new row, a copy of the
' stored claim ClaimId when a save is requested, or the stored claim itself. It also derives
' FormMode, Part and the flags _hasFinalClaim, _isDirty, _commitmentEnabled and the exclusion
' values. RefreshClaimView then reads CreditorClaim(0) and those flags to choose tab pages, fill
' fields and set what may be edited. SplitReasonAndDate and ParseClaimDocument break stored free
' text into separate type, number and date fields.
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataUtils
Imports OBVEVO.Domain.Declension
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Common
Imports System.Text.RegularExpressions
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm
        Inherits Form
        Implements IExternalCreditor

        ''' <summary>
        ''' Each of the three branches ends with exactly one claim row in _creditorRegistryData, the
        ''' row that RefreshClaimView later reads as CreditorClaim(0).
        ''' </summary>
        Private Sub PopulateClaimForm()
            Dim currentCreditorClaim As CreditorRegistryDS.CreditorClaimRow = Nothing
            ' _isNewClaim is assigned only when the debtor lookup returns rows; otherwise it keeps
            ' whatever value it already had.
            If DeptorBO.GetById(ProcedureRow.deptor_id).Deptor.Any() Then
                _isNewClaim = IsSpecialProcedure(ProcedureRow.procedure_id)
            End If
            ' The list is cleared before refilling, so repeated calls do not duplicate entries;
            ' the extra document type is appended only when FormMode is 2 or 42.
            cmbClaimDocumentType.Items.Clear()
            cmbClaimDocumentType.Items.AddRange(DBCommon.ClaimDocumentTypes)
            If FormMode = 2 OrElse FormMode = 42 Then
                cmbClaimDocumentType.Items.Add("Трудовой договор")
            End If
            If IsNew OrElse IsSaveRequested Then
                ' New and save-requested claims both start from a fresh row; the save-requested
                ' path then overwrites that row with values from the stored claim.
                currentCreditorClaim = CreditorClaimBO.NewCreditorClaimRow(_creditorRegistryData)
                If IsSaveRequested Then
                    Dim targetDS As New CreditorRegistryDS()
                    CreditorClaimBO.GetById(ClaimId, targetDS, Nothing)
                    ' Index 0 expects GetById to have returned the stored claim; an empty result
                    ' makes this line fail.
                    Dim targetClaim As CreditorRegistryDS.CreditorClaimRow = targetDS.CreditorClaim(0)
                    CreditorClaimBO.CloneFieldValue(targetClaim, currentCreditorClaim)
                    ' After the generic field copy, the registry, contact, name, sum and denial
                    ' fields are set explicitly from the source claim.
                    currentCreditorClaim.registry_id = targetClaim.registry_id
                    currentCreditorClaim._contact_id = targetClaim._contact_id
                    currentCreditorClaim._name = targetClaim._name
                    currentCreditorClaim.claim_sum = targetClaim.claim_sum
                    ' number_line is cleared, so the copy does not carry the source claim's line
                    ' number.
                    currentCreditorClaim.Setnumber_lineNull()
                    currentCreditorClaim.is_denied = targetClaim.is_denied

                    ' The copy inherits the source claim's queue and part, so every later FormMode
                    ' and Part check follows the source claim.
                    FormMode = currentCreditorClaim._queue
                    Part = currentCreditorClaim._part
                Else
                    ' A brand-new claim is dated now and starts as neither included nor denied.
                    currentCreditorClaim.date_in = Date.Now
                    currentCreditorClaim.include = False
                    currentCreditorClaim.is_denied = False
                End If
                ' The row has to be in the table before RefreshClaimView reads CreditorClaim(0).
                _creditorRegistryData.CreditorClaim.AddCreditorClaimRow(currentCreditorClaim)
                ' With no preset contact the pages are rebuilt: a save-requested copy shows the
                ' general page first, a new claim shows the creditor page first, and the comment
                ' page always comes last.
                If ContactId = Guid.Empty Then
                    tabMain.Controls.Clear()
                    If IsSaveRequested Then
                        tabMain.Controls.Add(tbpGeneral)
                        tabMain.Controls.Add(tbpCreditor)
                    Else
                        tabMain.Controls.Add(tbpCreditor)
                        tabMain.Controls.Add(tbpGeneral)
                    End If
                    tabMain.Controls.Add(tbpComment)
                    tbpCreditor.TabIndex = 0
                    tbpCreditor.Text = "Создание кредитора"
                    tbpGeneral.TabIndex = 1
                End If

                ' Both links and the comment are reset for new and copied rows alike.
                linkMakingChanges.Visible = False
                linkExclusionOfRequirement.Visible = False
                txtComment.Text = String.Empty
            Else
                'заполнение историй
                CreditorClaimBO.GetById(ClaimId, OriginalRegistry, Nothing)
                ' The claim is read twice: OriginalRegistry receives one copy and
                ' _creditorRegistryData receives the working copy that the form edits.
                CreditorClaimBO.GetById(ClaimId, _creditorRegistryData, Nothing)
                currentCreditorClaim = _creditorRegistryData.CreditorClaim(0)
                FormMode = currentCreditorClaim._queue
                Part = currentCreditorClaim._part

                ' The change-mark checkbox is shown only for a root record (claim_id equals
                ' root_id) that is included and not archived; a non-root row or an archived root
                ' hides it.
                _changeMark.ОтображатьЧекБокс = (currentCreditorClaim.claim_id = currentCreditorClaim.root_id) AndAlso currentCreditorClaim.include AndAlso Not currentCreditorClaim.is_archive
                ' The creditor link stays usable when the checkbox is shown or the claim is not
                ' included, and only while _isInitialized is false.
                linkCreditor.Enabled = (_changeMark.ОтображатьЧекБокс OrElse Not currentCreditorClaim.include) AndAlso Not _isInitialized

                _canVote = currentCreditorClaim.canvote
                cbIsDenied.Checked = currentCreditorClaim.is_denied
                ' Transactions are loaded for this claim, and all accounts of the procedure's
                ' manproc_id are merged into GetAccountDS.
                _accountDataSet = AccountTransactionBO.GetByCurrentClaimId(ClaimId, Nothing)
                GetAccountDS.Account.Merge(AccountBO.GetAll(ProcedureRow.manproc_id, Nothing).Account)
            End If
            ' DefineParentId returning Guid.Empty means there is no parent, and the procedure type
            ' itself is used instead; ShouldShowPercentCalc resolves the type the same way.
            Dim parentManProcId As Guid = ManagerProcedureBO.DefineParentId(ManagerProcedureType)
            If parentManProcId = Guid.Empty Then
                parentManProcId = ManagerProcedureType
            End If

            ' The not-vote checkbox appears only for the DebtRestructuring family with FormMode 3
            ' and Part 1 or 2; only that case sets ShowVoteWarning.
            If parentManProcId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso FormMode = 3 Then
                If Part = 1 OrElse Part = 2 Then
                    chbClaimIsNotVote.Visible = True
                    chbClaimIsNotVote.Checked = currentCreditorClaim.claim_is_note_vote
                    ShowVoteWarning = True
                Else
                    chbClaimIsNotVote.Visible = False
                End If
            Else
                chbClaimIsNotVote.Visible = False
            End If

            ' This group of five FormMode values enables the commitment list only for Part 1, and
            ' it also governs the penalties button further down.
            Dim isFirstQueueProcedureControlStaff3_1or3_2_1 As Boolean = FormMode = 3 OrElse
                                                FormMode = 10 OrElse
                                                FormMode = 43 OrElse
                                                FormMode = 44 OrElse
                                                FormMode = 50
            _commitmentEnabled = isFirstQueueProcedureControlStaff3_1or3_2_1 AndAlso Part = 1
            ' The bounds are inclusive, so FormMode 41 through 44 lock the commitment, while 45 or
            ' 40 leave it unlocked.
            _commitmentLocked = FormMode >= 41 AndAlso FormMode <= 44

            ' The queue name in the genitive case forms the window caption; only FormMode 50
            ' lowercases it.
            Dim nameInRod As String = StringUtils.CreditorQueueName2(FormMode, Part, IsFourthPriority, Padezh.Genitive)
            If FormMode = 50 Then nameInRod = nameInRod.ToLower
            Text = String.Format("Требование {0}", nameInRod)
            If Settings.Instance.ASaveLog Then
                ' The Contains check stops the caption from being appended to _actionText again
                ' when the form is populated more than once.
                If Not _actionText.Contains(Text) Then
                    _actionText = _actionText & Text
                End If
            End If

            ' This only ever makes the button visible; no branch here hides it.
            If isFirstQueueProcedureControlStaff3_1or3_2_1 AndAlso Not Session.FormSettingFlags.HasFlag(FormSetting.HideMultiplyAddButton) Then
                btnPenaltiesForm.Visible = True
            End If
            If Not IsNew AndAlso Not IsSaveRequested Then
                ' A stored row that is not its own root, or that is archived, is treated as a
                ' final claim and its exclusion data comes from another record.
                If currentCreditorClaim.root_id <> currentCreditorClaim.claim_id OrElse currentCreditorClaim.is_archive Then
                    _hasFinalClaim = True
                    If currentCreditorClaim.is_archive AndAlso Not currentCreditorClaim.Isclaim_group_idNull Then
                        ' An archived row with a group id reads exclusion data from the previous
                        ' group and sets _isDirty, which keeps the co-owners page in
                        ' RefreshClaimView; other final claims read it from the root claim.
                        _isDirty = True
                        LoadPreviousGroupExclusion(currentCreditorClaim.claim_group_id)
                    Else
                        LoadExclusionDetails(currentCreditorClaim.root_id)
                    End If
                    Text = Text & " (архивная запись — отметка о внесении изменений)"
                End If
            End If
            UpdateReviewText(currentCreditorClaim)
            ' CaseBookId is set only when the row has a casebook document; otherwise it keeps its
            ' current value.
            If Not currentCreditorClaim.Iscasebook_doc_idNull Then
                CaseBookId = currentCreditorClaim.casebook_doc_id
            End If
        End Sub

        ''' <summary>
        ''' Reads the root claim and stores its exclusion state in fields that RefreshClaimView
        ''' copies into _exclusion when _hasFinalClaim is set. A null date_in becomes Date.MaxValue.
        ''' _reviewComment receives the exclude_date formatted as a date string, and _objectionText
        ''' receives the exclude_reason text.
        ''' </summary>
        Private Sub LoadExclusionDetails(ByVal rootClaimId As Guid)
            Dim dS As New CreditorRegistryDS
            CreditorClaimBO.GetById(rootClaimId, dS, Nothing)
            Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = dS.CreditorClaim(0)
            If creditorClaimRow.Isdate_inNull Then
                _finalClaimDate = Date.MaxValue
            Else
                _finalClaimDate = creditorClaimRow.date_in
            End If
            _isExcluded = Not creditorClaimRow.Isexclude_dateNull
            _reviewComment = DBCommon.StringDBValue(creditorClaimRow, "exclude_date", DBCommon.DBTypeEnum.Date)
            _objectionText = DBCommon.StringDBValue(creditorClaimRow, "exclude_reason", DBCommon.DBTypeEnum.String)
        End Sub

        ''' <summary>
        ''' Fills the same exclusion fields as LoadExclusionDetails and follows the same null rules,
        ''' but reads the row returned for ClaimId2 and the previous group of groupId; index 0
        ''' expects that lookup to return a row.
        ''' </summary>
        Private Sub LoadPreviousGroupExclusion(ByVal groupId As Guid)
            Dim dS As CreditorRegistryDS = CreditorClaimBO.GetByPrevGroupId(ClaimId2, groupId, Nothing)
            Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = dS.CreditorClaim(0)
            If creditorClaimRow.Isdate_inNull Then
                _finalClaimDate = Date.MaxValue
            Else
                _finalClaimDate = creditorClaimRow.date_in
            End If
            _isExcluded = Not creditorClaimRow.Isexclude_dateNull
            _reviewComment = DBCommon.StringDBValue(creditorClaimRow, "exclude_date", DBCommon.DBTypeEnum.Date)
            _objectionText = DBCommon.StringDBValue(creditorClaimRow, "exclude_reason", DBCommon.DBTypeEnum.String)
        End Sub

        ''' <summary>
        ''' RefreshClaimView sets lblPercRate.Visible to IsCoOwnerEdit just before calling this, so
        ''' the result is true only in co-owner editing outside the PropertyRealization and
        ''' DeceasedDebtor procedure families, parent types included.
        ''' </summary>
        Private Function ShouldShowPercentCalc() As Boolean
            Dim parentManProcId As Guid = ManagerProcedureBO.DefineParentId(ManagerProcedureType)
            If parentManProcId = Guid.Empty Then
                parentManProcId = ManagerProcedureType
            End If
            Return lblPercRate.Visible AndAlso
                parentManProcId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso
                parentManProcId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
        End Function

        ''' <summary>
        ''' Builds the visible form from CreditorClaim(0) and the flags PopulateClaimForm left
        ''' behind. It removes tab pages, fills the creditor selector and the fields, and sets what
        ''' may be edited. Read-only mode is applied near the end so that it overrides the enabling
        ''' done earlier.
        ''' </summary>
        Private Sub RefreshClaimView()
            Try
                pbClaimDateHelp.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                'The image may not be found; such an error should not prevent the form from loading
            End Try
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = _creditorRegistryData.CreditorClaim(0)
            ' Co-owner editing applies when the creditor was changed, when the current queue is
            ' any of the five "_3" queues, or when the row references another claim through
            ' claim_ref_id.
            IsCoOwnerEdit = _isCreditorChanged OrElse
                (CurrentQueue = ProcessingQueue.Queue3_3 Or CurrentQueue = ProcessingQueue.Queue10_3 Or CurrentQueue = ProcessingQueue.Queue43_3 Or CurrentQueue = ProcessingQueue.Queue44_3 Or CurrentQueue = ProcessingQueue.Queue50_3) OrElse
                Not claimRow.Isclaim_ref_idNull

            ' New, copied and final claims lose the history and pawn pages, and keep the co-owners
            ' page only when _isDirty is set. The pages are only ever removed here, never added
            ' back.
            If IsNew OrElse IsSaveRequested OrElse _hasFinalClaim Then
                tabMain.TabPages.Remove(tbpHistory)
                tabMain.TabPages.Remove(tbpPawn)
                If Not _isDirty Then
                    tabMain.TabPages.Remove(tbpCoOwners)
                End If
            ElseIf Not (CurrentQueue = ProcessingQueue.Queue3_1 Or CurrentQueue = ProcessingQueue.Queue10_1 Or CurrentQueue = ProcessingQueue.Queue43_1 Or CurrentQueue = ProcessingQueue.Queue44_1 Or CurrentQueue = ProcessingQueue.Queue50_1) Then
                tabMain.TabPages.Remove(tbpPawn)
                If (IsCoOwnerEdit OrElse (Not claimRow.IsstatusNull AndAlso claimRow.status = 1)) Then
                    tabMain.TabPages.Remove(tbpCoOwners)
                End If
            Else
                If (Not claimRow.IsstatusNull AndAlso claimRow.status = 1) Then
                    tabMain.TabPages.Remove(tbpCoOwners)
                End If
            End If
            If IsCoOwnerEdit OrElse IsLocked Then
                tabMain.TabPages.Remove(tbpCreditor)
            End If
            ' The creditor page is selected only for a new claim with no preset contact outside
            ' co-owner editing; every other case selects the general page.
            tabMain.SelectedTab = IIf(Not IsCoOwnerEdit AndAlso IsNew AndAlso ContactId = Guid.Empty, _
                                      tbpCreditor, tbpGeneral)
            UpdateArchiveControls()

            Dim claimDataTable As CreditorRegistryDS.CreditorClaimDataTable = _creditorRegistryData.CreditorClaim
            If IsCoOwnerEdit Then
                lblCreditor.Text = "Требование:"
                ' The rate uses the percent format, so a stored 0.12 appears as twelve percent
                ' with two decimals in the current culture's notation.
                txtPercRate.Text = String.Format("{0:P}", claimRow.perc_rate)
                txtPercPeriod.Text = claimRow.perc_period
            End If
            lblPercRate.Visible = IsCoOwnerEdit
            txtPercRate.Visible = lblPercRate.Visible
            lblPercPeriod.Visible = lblPercRate.Visible
            txtPercPeriod.Visible = lblPercRate.Visible
            lblDay.Visible = lblPercRate.Visible
            btnPercCalculate.Visible = ShouldShowPercentCalc()
            ' Example: with the button visible, the claim included and date_in set, a stored root
            ' row that is not archived enables it, while an archived row or a non-root row
            ' disables it. A zero ClaimId always disables it.
            btnPercCalculate.Enabled = btnPercCalculate.Visible AndAlso
                                          cbInclude.Checked AndAlso Not claimRow.Isdate_inNull AndAlso
                                          ClaimId <> Guid.Empty AndAlso
                                          (IsNew OrElse IsSaveRequested OrElse (claimRow.claim_id = claimRow.root_id AndAlso Not claimRow.is_archive))

            ' _isSaved starts false and becomes true only on paths with no percent-claim combo; it
            ' decides linkCreditor's visibility near the end.
            linkCreditor.Init(New LookupSettings("Выбор кредитора", LSuiteFilters.CC, TypeLookup.Lookup), True)
            _isSaved = False
            'выбор кредиторов 2 и 3-й очереди
            pvCreditor.Visible = True
            cmbCreditorPercent.Visible = True

            ' The queue decides which claims fill the combo; queue 2 fills it only in co-owner
            ' editing, and every other queue hides the combo and its view.
            If CurrentQueue = ProcessingQueue.Queue3_3 Then
                'отображение поля выбора кредиторов 3 очереди
                FillCreditorClaimCombo(cmbCreditorPercent, ClaimId2, 3, 3, IsFourthPriority, True)
            ElseIf CurrentQueue = ProcessingQueue.Queue10_3 Then
                FillCreditorClaimComboForBuilderPercent(cmbCreditorPercent, ClaimId2)
            ElseIf CurrentQueue = ProcessingQueue.Queue43_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ClaimId2, 43, 3, False, True)
            ElseIf CurrentQueue = ProcessingQueue.Queue44_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ClaimId2, 44, 3, False, True)
            ElseIf CurrentQueue = ProcessingQueue.Queue50_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ClaimId2, 50, 3, False, True)
            ElseIf CurrentQueue = ProcessingQueue.Queue2 AndAlso IsCoOwnerEdit Then
                FillCreditorClaimCombo(cmbCreditorPercent, ClaimId2, 2, 0, IsFourthPriority, True)
            Else
                cmbCreditorPercent.Visible = False
                pvCreditor.Visible = False
                _isSaved = True
                linkCreditor.Init(New LookupSettings("Выбор кредитора", LSuiteFilters.CC, TypeLookup.Lookup), True)
            End If

            If IsNew Then
                ' For a new claim, pvCreditor is shown again only when GetWindowsVersion returns
                ' 9.
                If WinVersion.GetWindowsVersion = 9 Then
                    pvCreditor.Visible = True
                End If
                If ContactId <> Guid.Empty Then
                    ' The preset contact is displayed by its short name, falling back to the full
                    ' name when the short name is null or empty; the Tag keeps the contact id for
                    ' later use.
                    Dim cont As ContactDS.ContactRow = ContactBO.GetById(ContactId, Nothing).Contact(0)
                    If Not IsNothing(cont) Then
                        If cont.IsshortnameNull OrElse String.IsNullOrEmpty(cont.shortname) Then
                            linkCreditor.txtText.Text = cont.ContactFullName
                        Else
                            linkCreditor.txtText.Text = cont.shortname
                        End If
                        linkCreditor.Tag = ContactId
                    End If
                End If
                If IsCoOwnerEdit OrElse IsSubmitted Then
                    txtClaimSumRub.Select()
                End If
                ' New claims take their initial field values from these form members as they
                ' stand; the receipt date falls back to today's short date when _creditorInn is
                ' empty.
                mtbDateIn.Text = _reasonText
                mtbClaimDate.Text = _creditorName
                If String.IsNullOrEmpty(_creditorInn) Then
                    mtbReceiptDate.Text = Date.Now.ToShortDateString
                Else
                    mtbReceiptDate.Text = _creditorInn
                End If
                cbInclude.Checked = _isIndividual
                'выделяем кредитора в 2 или 3-м деле при добавлении из собрания
                If _contactId <> System.Guid.Empty Then
                    ' The loop does not stop at a hit, so if several items match _contactId the
                    ' last one stays selected.
                    For Each itemCr As CreditorClaimComboItem In cmbCreditorPercent.Items
                        If itemCr.ClaimID = _contactId Then
                            cmbCreditorPercent.SelectedItem = itemCr
                        End If
                    Next
                End If
            Else
                'выбор кредитора в выпадающем списке
                If IsCoOwnerEdit Then
                    Dim crRegDS As New CreditorRegistryDS()
                    ' With a group id on the row, the referenced claim is fetched by passing
                    ' claim_ref_id to the group lookup; otherwise it is fetched by id. Either way
                    ' index 0 expects a result.
                    If Not claimDataTable(0).Isclaim_group_idNull Then
                        crRegDS = CreditorClaimBO.GetByClaimGroupId(claimDataTable(0).claim_ref_id, Nothing)
                    Else
                        CreditorClaimBO.GetById(claimDataTable(0).claim_ref_id, crRegDS, Nothing)
                    End If
                    Dim crClClm As CreditorRegistryDS.CreditorClaimRow = crRegDS.CreditorClaim(0)
                    Dim itemCr As CreditorClaimComboItem
                    ' An item is chosen on a claim-and-registry match or on a group match; later
                    ' matches override earlier ones.
                    For Each itemCr In cmbCreditorPercent.Items
                        If itemCr.ClaimID = crClClm.claim_id AndAlso itemCr.RegistryID = crClClm.registry_id Then
                            cmbCreditorPercent.SelectedItem = itemCr
                        ElseIf Not crClClm.Isclaim_group_idNull AndAlso itemCr.ClaimGroupId = crClClm.claim_group_id Then
                            cmbCreditorPercent.SelectedItem = itemCr
                        End If
                    Next
                Else
                    ' Outside co-owner editing the combo is hidden and the creditor shown is the
                    ' one stored on the row itself.
                    cmbCreditorPercent.Visible = False
                    _isSaved = True
                    linkCreditor.txtText.Text = claimDataTable(0)._name
                    linkCreditor.Tag = claimDataTable(0)._contact_id
                End If
                'номер дела
                txtClaimNo.Text = DBCommon.StringDBValue(claimRow, "claim_no", DBCommon.DBTypeEnum.Long)
                txtCreditor_no.Text = DBCommon.StringDBValue(claimDataTable(0), "_creditor_no", DBCommon.DBTypeEnum.String)
                'номер в списке требований
                If Not claimDataTable(0).Isnumber_lineNull Then txtNumberLine.Text = claimDataTable(0).number_line.ToString()
                mtbDateIn.Text = DBCommon.StringDBValue(claimRow, "date_in", DBCommon.DBTypeEnum.Date)
                mtbClaimDate.Text = DBCommon.StringDBValue(claimRow, "claim_date", DBCommon.DBTypeEnum.Date)
                mtbReceiptDate.Text = DBCommon.StringDBValue(claimRow, "receipt_date", DBCommon.DBTypeEnum.Date)
                cbInclude.Checked = DBCommon.BoolDBValue(claimRow, "include")
            End If
            SplitSumToRublesAndKopecks(Convert.ToDouble(claimDataTable(0).claim_sum), txtClaimSumRub.Text, txtClaimSumKop.Text)
            ' IIf evaluates both arguments, so the row's reason is read even for new claims, where
            ' _documentNumber is the value actually used.
            SplitReasonAndDate(IIf(IsNew, _documentNumber, DBCommon.StringDBValue(claimRow, "reason", DBCommon.DBTypeEnum.String)).ToString())
            ParseClaimDocument(IIf(IsNew, _creditorOgrn, DBCommon.StringDBValue(claimRow, "claim", DBCommon.DBTypeEnum.String)).ToString())
            ' A new claim with no preset claim text in FormMode 3 or 10 defaults its document type
            ' after parsing.
            If IsNew AndAlso String.IsNullOrEmpty(_creditorOgrn) Then
                If FormMode = 3 OrElse FormMode = 10 Then 'УЗ 3 и 10 очереди
                    cmbClaimDocumentType.Text = "Договор"
                End If
            End If
            'отметка о изменениях
            _changeMark.ДатаВнесенияИзменений = DBCommon.StringDBValue(claimRow, "save_changed_date", DBCommon.DBTypeEnum.String)
            _changeMark.ОтметкаОбИзмененииТребования = DBCommon.StringDBValue(claimRow, "note", DBCommon.DBTypeEnum.String)
            ' The next free register line is computed for ClaimId2 with the current FormMode and
            ' Part, and with no claim excluded.
            _changeMark.СледующийНомерВРеестре = CreditorClaimBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing).ToString
            'отображение текста из метки об изменениях
            UpdateChangesText(Not String.IsNullOrEmpty(_changeMark.ОтметкаОбИзмененииТребования))
            If IsCoOwnerEdit Then
                'сведения о кредиторе
                lblCommitment.Visible = False
                pawnCommitmentElementHost.Visible = False
                linkEditContact.Visible = False
            Else
                'поле основания в
                If Part = 4 Then lblCommitment.Text = "Вид требования:"
                Dim strCommitment As String = String.Empty
                If IsNew Then
                    If Not String.IsNullOrEmpty(_contactPhone) Then
                        strCommitment = _contactPhone
                    Else
                        ' Queues not listed here leave the commitment text empty for new claims
                        ' that have no _contactPhone.
                        Select Case CurrentQueue
                            Case ProcessingQueue.Queue3_1, ProcessingQueue.Queue3_2
                                strCommitment = "Основной долг"
                            Case ProcessingQueue.Queue1
                                strCommitment = GetDefaultReasonText()
                            Case ProcessingQueue.Queue2
                                strCommitment = "Задолженность по заработной плате"
                            Case ProcessingQueue.Queue16_1, ProcessingQueue.Queue16_2, ProcessingQueue.Queue20_1, ProcessingQueue.Queue20_2
                                strCommitment = "Основной долг"
                        End Select
                    End If
                Else
                    strCommitment = DBCommon.StringDBValue(claimRow, "commitment", DBCommon.DBTypeEnum.String)
                End If
                ' The control is initialised with its column names and a list built for the
                ' current _commitmentEnabled before any text is set, so SetText applies to the
                ' configured control.
                _commitmentControl.Init(New String() {"commitment_name", "non_voting", "commitment_id"},
                    New CommitmentTypesList(_commitmentEnabled), _commitmentEnabled)
                _commitmentControl.SetText(strCommitment)
            End If
            txtComment.Text = DBCommon.StringDBValue(claimRow, "comment", DBCommon.DBTypeEnum.String)
            'комментарий автоматически проставляемый при изменении данных
            If Not String.IsNullOrEmpty(_contactEmail) Then
                ' A non-empty _contactEmail replaces the stored comment.
                txtComment.Text = _contactEmail
            End If
            ' Inclusion can be toggled only on new or copied claims, or on a root row that is
            ' neither archived nor denied; the exclusion link and the denied checkbox follow the
            ' same rule.
            cbInclude.Enabled = IsNew OrElse IsSaveRequested OrElse
                (claimRow.claim_id = claimRow.root_id AndAlso
                Not claimRow.is_archive AndAlso
                Not claimRow.is_denied)
            linkExclusionOfRequirement.Enabled = cbInclude.Enabled
            cbIsDenied.Enabled = cbInclude.Enabled
            ' The include handler is run directly so that dependent controls match the checkbox
            ' value just loaded.
            HandleIncludeChanged(Me, EventArgs.Empty)
            ' Final claims show the exclusion values loaded from the root or previous-group
            ' record, and skip the text and link refresh; other claims read the exclusion from
            ' their own row.
            If _hasFinalClaim Then
                _exclusion.ТребованиеИсключено = _isExcluded
                _exclusion.ДатаИсключения = _reviewComment
                _exclusion.ОснованиеИсключения = _objectionText
            Else
                _exclusion.ТребованиеИсключено = Not claimDataTable(0).Isexclude_dateNull
                If _exclusion.ТребованиеИсключено Then
                    _exclusion.ДатаИсключения = DBCommon.StringDBValue(claimRow, "exclude_date", DBCommon.DBTypeEnum.Date)
                    _exclusion.ОснованиеИсключения = DBCommon.StringDBValue(claimRow, "exclude_reason", DBCommon.DBTypeEnum.String)
                End If
                UpdateExclusionText()
                RefreshLinkStates()
            End If
            claimDataTable = Nothing
            If Not IsNew AndAlso Not _isIndividual Then cbReason.Select()

            linkCreditor.Visible = _isSaved
            ' Read-only mode runs after all the enabling above, so a locked claim ends up
            ' read-only whatever the earlier branches set.
            If IsLocked Then
                SetReadOnlyMode()
            End If
            HideReasonLinkIfNoDoc()
            ' The EGRUL button is shown only for stored claims, and only while the
            ' next-line-number box is hidden.
            btnExtractFromEGRUL.Visible = Not IsNew AndAlso Not txtNumberLineNext.Visible
        End Sub

        Private Function GetDefaultReasonText() As String
            ' Deptor(0) expects the debtor of the procedure to exist. Physical-person debtors get
            ' the first default text and all others get the second.
            Dim _deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(ProcedureRow.deptor_id).Deptor(0)
            Dim _isДляФизическогоЛица As Boolean = DeptorBO.IsPhysical(_deptorRow)
            Dim strCommitment As String = String.Empty
            If (_isДляФизическогоЛица) Then
                strCommitment = "Алименты"
            Else
                strCommitment = "Возмещение вреда здоровью"
            End If
            Return strCommitment
        End Function

        ''' <summary>
        ''' Removes the co-owners and pawn pages and disables, hides or makes read-only every
        ''' editing control, link and button listed, so that nothing on a locked claim can be
        ''' changed.
        ''' </summary>
        Private Sub SetReadOnlyMode()
            tabMain.TabPages.Remove(tbpCoOwners)
            tabMain.TabPages.Remove(tbpPawn)
            ctlToolBar.Enabled = False
            dgvHist.Enabled = False
            pawnCommitmentElementHost.Enabled = False
            cmbCreditorPercent.Enabled = False
            cmbClaimDocumentType.Enabled = False
            txtClaimNo.ReadOnly = True
            mtbClaimDate.ReadOnly = True
            txtClaimSumRub.ReadOnly = True
            txtClaimSumKop.ReadOnly = True
            txtPercRate.ReadOnly = True
            txtPercPeriod.ReadOnly = True
            mtbClaimDocumentDate.ReadOnly = True
            txtClaimDocumentNumber.ReadOnly = True
            txtComment.ReadOnly = True
            txtNumberLine.ReadOnly = True
            mtbReceiptDate.ReadOnly = True
            cbReason.Enabled = False
            mtbDateIncludeReason.ReadOnly = True
            mtbDateIn.ReadOnly = True
            cbInclude.Enabled = False
            linkMakingChanges.Enabled = False
            linkExclusionOfRequirement.Enabled = False
            Label2.Visible = False
            Label3.Visible = False
            DatePicker2.Visible = False
            dtpReceiptDate.Visible = False
            dtpClaimDocumentDate.Visible = False
            dateIncludeReason.Visible = False
            dtpDateIn.Visible = False
            linkCreditor.Enabled = False
            linkEditContact.Visible = False
            linkEfrsbReceivingClaim.Visible = False
            linkEfrsbInclusionClaim.Visible = False
            btnPercCalculate.Enabled = False
            btnPenaltiesForm.Visible = False
            btnAddCurrentCreditorClaim.Visible = False
        End Sub

        ''' <summary>
        ''' Example: "Решение суда от 01.02.2023" puts 01.02.2023 into the include-reason date and
        ''' "Решение суда" into the reason box. Text without "от" followed by a date goes into the
        ''' reason box unchanged.
        ''' </summary>
        Private Sub SplitReasonAndDate(ByVal strReason As String)
            If Not String.IsNullOrEmpty(strReason) Then
                strReason = NormalizeCourtName(strReason)
            End If
            Dim regexDateInclude As New Regex("от\s\d\d\.\d\d\.\d\d(\d\d)?")
            Dim regexDate As New Regex("\d\d\.\d\d\.\d\d(\d\d)?")
            If regexDateInclude.Match(strReason).Success Then
                ' The flag is false while the date text is set, so anything that reads
                ' ReasonDateAutoFilled during that change sees false; it is set back to true
                ' straight after.
                ReasonDateAutoFilled = False
                ' regexDate takes the first date anywhere in the text, which is not necessarily
                ' the one that follows "от".
                mtbDateIncludeReason.Text = regexDate.Match(strReason).Value.ToString
                ReasonDateAutoFilled = True
                cbReason.Text = regexDateInclude.Replace(strReason, "").Trim
            Else
                cbReason.Text = strReason
            End If
        End Sub

        ''' <summary>
        ''' Splits stored claim text into document type, number and date. Example: "Договор № 15 от
        ''' 01.02.2023г." gives type "Договор", date 01.02.2023 and number 15, because the greedy
        ''' "№" part runs from the first "№" to the trailing date.
        ''' </summary>
        Private Sub ParseClaimDocument(ByVal strClaim As String)
            Dim regexDate As New Regex("\d\d\.\d\d\.\d\d(\d\d)?")
            Dim regexNumberFromDate As New Regex("№\s?.+")
            Dim regexAll As New Regex("№\s?.+\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*$")
            Dim regexDateFrom As New Regex("\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*$")
            If regexAll.Match(strClaim).Success AndAlso regexAll.Matches(strClaim).Count = 1 Then ' №...от dd.mm.yyyy
                Dim cols As MatchCollection = regexAll.Matches(strClaim)
                Dim NumSzFrom As String = cols(cols.Count - 1).ToString.Trim() ' №...от dd.mm.dddd
                Dim regexFrom As New Regex("\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*")
                ' If "от date" occurs more than once inside the matched part, as in "№ 5 от
                ' 01.01.2020 от 02.02.2021", the whole text is kept as the document type.
                If regexFrom.Matches(NumSzFrom).Count = 1 Then
                    cmbClaimDocumentType.Text = regexAll.Replace(strClaim, String.Empty).Trim
                    Dim colsFrom As MatchCollection = regexFrom.Matches(NumSzFrom)
                    Dim sFrom As String = colsFrom(colsFrom.Count - 1).ToString() 'от dd.mm.yyyy
                    'дата
                    mtbClaimDocumentDate.Text = regexDate.Match(sFrom).Value.ToString.Trim
                    'номер
                    Dim regexNumber As New Regex("^№\s?")
                    ' The leading "№" is stripped first and then the "от date" tail, which leaves
                    ' only the number.
                    NumSzFrom = regexNumber.Replace(NumSzFrom, String.Empty)
                    txtClaimDocumentNumber.Text = regexFrom.Replace(NumSzFrom, String.Empty).Trim()
                Else
                    cmbClaimDocumentType.Text = strClaim
                End If
            Else
                ' Text without a number that ends in "от date", such as "Договор от 01.02.2023",
                ' gives type "Договор" and that date.
                If regexDateFrom.Match(strClaim).Success Then
                    cmbClaimDocumentType.Text = regexDateFrom.Replace(strClaim, String.Empty).Trim
                    mtbClaimDocumentDate.Text = regexDate.Match(strClaim).Value.ToString.Trim
                Else
                    ' Text with a number but no trailing date, such as "Договор №15", gives type
                    ' "Договор" and number "15".
                    If regexNumberFromDate.Match(strClaim).Success Then
                        cmbClaimDocumentType.Text = regexNumberFromDate.Replace(strClaim, String.Empty).Trim
                        Dim reg As New Regex("^№\s?")
                        Dim nomZ As String = regexNumberFromDate.Match(strClaim).Value.Trim
                        txtClaimDocumentNumber.Text = reg.Replace(nomZ, String.Empty).Trim
                    Else
                        ' Text that fits none of the patterns, including empty text, becomes the
                        ' document type as it stands.
                        cmbClaimDocumentType.Text = strClaim
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
