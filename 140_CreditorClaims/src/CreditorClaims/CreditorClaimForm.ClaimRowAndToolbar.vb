' Writes the claim editor's fields into a creditor claim row and logs what changed. It also saves
' or merges the creditor contact, attaches the claim to a creditor registry row, and keeps the
' toolbar buttons in step with the grid selections. SaveClaimRow calls BuildChangeDescription
' before it overwrites any column, so the description compares the stored values with the form.
' LogClaimCreation later writes the shared _logMessage and _hasChanges fields to the log.
' PrepareRegistry and SaveClaimRow both read the form's dates and checkboxes, together with the
' shared _changeMark, _exclusion and _creditor objects, so those must be filled before either
' runs.
#Region "Imports"

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.DataUtils

#End Region

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm
        Inherits System.Windows.Forms.Form
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

        ''' <summary>
        ''' Copies every editable control into claimRow, turning empty or invalid input into DB
        ''' nulls rather than leaving old values in place. reasonText is stored as given.
        ''' setAddedDate forces datetime_added to be refreshed even for an existing record.
        ''' </summary>
        Private Sub SaveClaimRow(claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow, sendStatistic As Boolean, reasonText As String, setAddedDate As Boolean)

            ' The change description is built here, before any assignment below, because it
            ' compares the row's current values with the form. It is built only for an existing
            ' record that has no pending save request, and only when the save-log setting is on.
            If Not IsNew AndAlso Not IsSaveRequested AndAlso OBVEVO.Common.Settings.Instance.ASaveLog Then

                _logMessage = BuildChangeDescription(claimRow, reasonText)

            End If

            claimRow.include = Me.cbInclude.Checked()

            ' The denial statistic is sent only when the flag goes from unchecked in the row to
            ' checked on the form. The test must run before is_denied is overwritten two steps
            ' later.
            If sendStatistic AndAlso Not claimRow.is_denied AndAlso Me.cbIsDenied.Checked Then

                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.DeniedInclusionInRegister, Nothing)

            End If

            claimRow.is_denied = Me.cbIsDenied.Checked()

            ' DateIsValid decides between writing the parsed text and nulling the column. A
            ' cleared or half-typed mask therefore removes a stored date instead of keeping it.
            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbClaimDate, False) Then

                DBCommon.SetDbValue(claimRow, "claim_date", Me.mtbClaimDate.Text, DBCommon.DBTypeEnum.Date)

            Else

                claimRow.Setclaim_dateNull()

            End If

            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbReceiptDate, False) Then

                DBCommon.SetDbValue(claimRow, "receipt_date", Me.mtbReceiptDate.Text, DBCommon.DBTypeEnum.Date)

            Else

                claimRow.Setreceipt_dateNull()

            End If

            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateIn, False) Then

                DBCommon.SetDbValue(claimRow, "date_in", Me.mtbDateIn.Text, DBCommon.DBTypeEnum.Date)

            Else

                claimRow.Setdate_inNull()

            End If

            ' Whitespace is stripped from the rubles text so that grouped input such as "1 250"
            ' becomes "1250" before ParseSum joins it with the kopecks field.
            Dim sumText As String = System.Text.RegularExpressions.Regex.Replace(Me.txtClaimSumRub.GetValue, "\s", "")

            DBCommon.SetDbValue(claimRow, "claim_sum", ParseSum(sumText, Me.txtClaimSumKop.Text).ToString(), DBCommon.DBTypeEnum.Decimal)

            DBCommon.SetDbValue(claimRow, "reason", reasonText, DBCommon.DBTypeEnum.String)

            claimRow.claim_is_note_vote = Me.chbClaimIsNotVote.Checked

            ' An included claim gets number_line from txtNumberLineNext when the change mark's
            ' archive flag is set, and from txtNumberLine otherwise. A non-included claim keeps
            ' its claim_no but loses its number_line.
            If claimRow.include Then

                DBCommon.SetDbValue(claimRow, "claim_no", Me.txtClaimNo.Text, DBCommon.DBTypeEnum.Long)

                If _changeMark.ЯвляетсяАрхивной Then

                    DBCommon.SetDbValue(claimRow, "number_line", Me.txtNumberLineNext.Text, DBCommon.DBTypeEnum.Long)

                Else

                    DBCommon.SetDbValue(claimRow, "number_line", Me.txtNumberLine.Text, DBCommon.DBTypeEnum.Long)

                End If

            Else

                DBCommon.SetDbValue(claimRow, "claim_no", Me.txtClaimNo.Text, DBCommon.DBTypeEnum.Long)

                claimRow.Setnumber_lineNull()

            End If

            If IsCoOwnerEdit Then

                'здесь очищаем данное поле перед проверкой, так как иначе оно сохраняется в базе , т.к. признак обязательного указания в форме не изменялся в этом случае
                claimRow.SetcommitmentNull()
                ' The rate text has its percent sign removed, is parsed with the current culture,
                ' and is stored as a fraction rounded to four places. For example, "12.5%" becomes
                ' 12.5, then 12.5 / 100 = 0.125.
                DBCommon.SetDbValue(claimRow, "perc_rate", CStr(Math.Round(CDec(Me.txtPercRate.Text.Replace("%", "")) / 100, 4)), DBCommon.DBTypeEnum.Double)

                DBCommon.SetDbValue(claimRow, "perc_period", Me.txtPercPeriod.Text, DBCommon.DBTypeEnum.String)

            Else

                ' The commitment text is always stored. commitment_id is written only when the
                ' control is enabled and not locked and a selected item has a non-empty id; in
                ' every other case the existing commitment_id is left as it was.
                DBCommon.SetDbValue(claimRow, "commitment", Me._commitmentControl.ComboBox.Text, DBCommon.DBTypeEnum.String)

                'ОБнуляем процент и период если родился тип "Основное С %"
                Dim commitment As SelectCommitment = CType(Me._commitmentControl.ComboBox.SelectedItem, SelectCommitment)

                If _commitmentEnabled AndAlso Not _commitmentLocked AndAlso Not IsNothing(commitment) AndAlso Not commitment.CommitmentID = Guid.Empty Then

                    DBCommon.SetDbValue(claimRow, "commitment_id", OBVEVO.Common.Util.FormatGuid(commitment.CommitmentID), DBCommon.DBTypeEnum.Guid)

                End If

                ' In this non co-owner branch the rate and period are always cleared, so they
                ' cannot carry over from an earlier co-owner edit.
                claimRow.Setperc_rateNull()
                claimRow.Setperc_periodNull()

            End If

            ' BuildDocumentText produces the same text that BuildChangeDescription and
            ' IsClaimUnchanged compare against the stored claim column.
            DBCommon.SetDbValue(claimRow, "claim", BuildDocumentText(), DBCommon.DBTypeEnum.String)

            ' AndAlso binds tighter than OrElse, so this reads as two cases. The first is an
            ' archive mark on a root row (root_id null or equal to claim_id). The second is a
            ' valid change date on either a non-root row or a row whose status is 1. In either
            ' case the change date is stored; otherwise it is nulled.
            If (_changeMark.ЯвляетсяАрхивной AndAlso (claimRow.Isroot_idNull OrElse claimRow.root_id = claimRow.claim_id)) OrElse OBVEVO.Common.CS.ValidationContext.DateIsValid(_changeMark.ДатаВнесенияИзменений, False) AndAlso ((Not claimRow.Isroot_idNull AndAlso claimRow.root_id <> claimRow.claim_id) OrElse (Not claimRow.IsstatusNull AndAlso claimRow.status = 1)) Then

                DBCommon.SetDbValue(claimRow, "save_changed_date", _changeMark.ДатаВнесенияИзменений, DBCommon.DBTypeEnum.Date)

            Else

                claimRow.Setsave_changed_dateNull()

            End If

            DBCommon.SetDbValue(claimRow, "note", _changeMark.ОтметкаОбИзмененииТребования, DBCommon.DBTypeEnum.String)

            DBCommon.SetDbValue(claimRow, "comment", Me.txtComment.Text, DBCommon.DBTypeEnum.String)

            ' Converting DateTime.Now to a string and back through the current culture drops the
            ' sub-second part of the stored timestamp.
            If IsNew OrElse IsSaveRequested OrElse setAddedDate Then

                claimRow.datetime_added = CDate(DateTime.Now.ToString)

            End If

            ' Exclusion data is kept only on the root row. A derived row, where root_id differs
            ' from claim_id, always has its exclusion date and reason cleared, even when the
            ' exclusion flag is set.
            If _exclusion.ТребованиеИсключено AndAlso (claimRow.Isroot_idNull OrElse claimRow.root_id = claimRow.claim_id) Then

                If OBVEVO.Common.Validation.ValidationContext.DateIsValid(_exclusion.ДатаИсключения, False) Then

                    DBCommon.SetDbValue(claimRow, "exclude_date", _exclusion.ДатаИсключения, DBCommon.DBTypeEnum.Date)

                Else

                    claimRow.Setexclude_dateNull()

                End If

                DBCommon.SetDbValue(claimRow, "exclude_reason", _exclusion.ОснованиеИсключения, DBCommon.DBTypeEnum.String)

            Else

                claimRow.Setexclude_dateNull()
                claimRow.Setexclude_reasonNull()

            End If

            ' canvote comes from the form field _canVote, not from the not-vote checkbox saved
            ' earlier.
            claimRow.canvote = _canVote

        End Sub

        ''' <summary>
        ''' When _actionText contains the creation marker, the message is replaced with a short
        ''' creditor, date and sum summary, and a log entry is forced. Otherwise the log is written
        ''' only if BuildChangeDescription set _hasChanges earlier. The flag is not reset here.
        ''' </summary>
        Private Sub LogClaimCreation(claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)

            If _actionText.Contains("Создана запись ") Then

                _logMessage = String.Format("Требование кредитора {0}, дата включения: {1}, размер: {2}", Me.linkCreditor.txtText.Text, Me.mtbDateIncludeReason.Text, claimRow.claim_sum)

                _hasChanges = True

            End If

            If _hasChanges Then

                Dim logs As New LogsController

                logs.AddLogsToRow(claimRow, _actionText, _logMessage, WorkspaceState.CurrentUser.Id, ClaimId2, False, False)

                logs.SaveLogsToDB(Nothing)

            End If

        End Sub

        ''' <summary>
        ''' Builds a comma-joined sentence with one segment per changed field. Every difference also
        ''' sets the shared _hasChanges flag that LogClaimCreation checks. Dates are compared as
        ''' strings, so the row date's ToShortDateString must equal the mask text exactly.
        ''' </summary>
        Private Function BuildChangeDescription(claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow, reasonText As String) As String

            Dim description As String = String.Empty

            ' An empty creditor link, or one showing the row's name, yields only the heading
            ' segment. Any other name is logged as a creditor change.
            If String.IsNullOrEmpty(Me.linkCreditor.txtText.Text) OrElse claimRow._name.Equals(Me.linkCreditor.txtText.Text) Then

                description &= "Требование кредитора " & claimRow._name

            Else

                description &= "Изменили кредитора: " & claimRow._name & " на " & Me.linkCreditor.txtText.Text
                _hasChanges = True

            End If

            ' A stored date is compared with the mask text as it stands. A missing stored date
            ' counts as changed only when the form holds a valid date, so an empty field over an
            ' empty column adds nothing.
            If Not claimRow.Isclaim_dateNull Then

                If Not claimRow.claim_date.ToShortDateString.Equals(Me.mtbClaimDate.Text) Then

                    description &= ", изменили дату возникновения: " & claimRow.claim_date.ToShortDateString & " на " & Me.mtbClaimDate.Text
                    _hasChanges = True

                End If

            ElseIf claimRow.Isclaim_dateNull AndAlso OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbClaimDate, False) Then

                description &= ", изменили дату возникновения на " & Me.mtbClaimDate.Text
                _hasChanges = True

            End If

            If Not claimRow.Isreceipt_dateNull Then

                If Not claimRow.receipt_date.ToShortDateString.Equals(Me.mtbReceiptDate.Text) Then

                    description &= ", изменили дату получения требования: " & claimRow.receipt_date.ToShortDateString & " на " & Me.mtbReceiptDate.Text
                    _hasChanges = True

                End If
            ElseIf claimRow.Isreceipt_dateNull AndAlso OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbReceiptDate, False) Then

                description &= ", изменили дату получения требования на " & Me.mtbReceiptDate.Text
                _hasChanges = True

            End If

            ' The sums are compared as decimals. Any difference, even in kopecks alone, adds a
            ' segment.
            Dim newSum As Decimal = ParseSum(Me.txtClaimSumRub.GetValue, Me.txtClaimSumKop.Text)

            If Not claimRow.claim_sum = newSum Then

                description &= ", изменили сумму требования: " & CStr(claimRow.claim_sum) & " на " & CStr(newSum)

                _hasChanges = True

            End If

            If Not claimRow.reason.Equals(reasonText) Then

                description &= ", изменили основание включения: " & claimRow.reason & " на " & reasonText
                _hasChanges = True

            End If

            If claimRow.Isdate_inNull AndAlso OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateIn, False) Then

                description &= ", изменили дату включения на " & Me.mtbDateIn.Text
                _hasChanges = True

            ElseIf Not claimRow.Isdate_inNull Then

                If Not claimRow.date_in.ToShortDateString.Equals(Me.mtbDateIn.Text) Then

                    description &= ", изменили дату включения: " & claimRow.date_in.ToShortDateString & " на " & Me.mtbDateIn.Text
                    _hasChanges = True

                End If
            End If
            ' The rebuilt document text is compared with the stored claim column, which is the
            ' same value SaveClaimRow writes.
            Dim documentText As String = BuildDocumentText()


            If Not claimRow.claim.Equals(documentText) Then

                description &= ", изменили основание возникновения: " & claimRow.claim & " на " & documentText
                _hasChanges = True

            End If

            ' A null exclusion reason is treated as an empty string, so an empty form reason over
            ' a null column is not reported.
            If Not If(claimRow.Isexclude_reasonNull, String.Empty, claimRow.exclude_reason).Equals(_exclusion.ОснованиеИсключения) Then

                description &= ", изменили основание исключения: " & If(claimRow.Isexclude_reasonNull, String.Empty, claimRow.exclude_reason) & " на " & _exclusion.ОснованиеИсключения

                _hasChanges = True
            End If

            ' The exclusion date follows the same null and valid-date rules as the claim dates
            ' above, but it is compared with the exclusion object's text instead of a mask
            ' control.
            If claimRow.Isexclude_dateNull AndAlso OBVEVO.Common.Validation.ValidationContext.DateIsValid(_exclusion.ДатаИсключения, False) Then

                description &= ", изменили дату исключения на " & _exclusion.ДатаИсключения

                _hasChanges = True

            ElseIf Not claimRow.Isexclude_dateNull Then

                If Not claimRow.exclude_date.ToShortDateString.Equals(_exclusion.ДатаИсключения) Then

                    description &= ", изменили дату исключения: " & claimRow.exclude_date.ToShortDateString & " на " & _exclusion.ДатаИсключения
                    _hasChanges = True

                End If

            End If


            ' The archive change date is compared against the change mark's date text in the same
            ' way.
            If claimRow.Issave_changed_dateNull AndAlso OBVEVO.Common.Validation.ValidationContext.DateIsValid(_changeMark.ДатаВнесенияИзменений, False) Then

                description &= ", изменили дату внесения в архив на " & _changeMark.ДатаВнесенияИзменений
                _hasChanges = True

            ElseIf Not claimRow.Issave_changed_dateNull Then

                If Not claimRow.save_changed_date.ToShortDateString.Equals(_changeMark.ДатаВнесенияИзменений) Then

                    description &= ", изменили дату внесения в архив: " & claimRow.save_changed_date.ToShortDateString & " на " & _changeMark.ДатаВнесенияИзменений
                    _hasChanges = True

                End If


            End If

            Return description

        End Function

        ''' <summary>
        ''' Walks a chain of comparisons and returns True at the first field that differs from the
        ''' form. False comes back only when every checked field matches, including is_denied. A
        ''' null stored date, or an invalid form date, counts as a match.
        ''' </summary>
        Private Function IsClaimUnchanged(claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow, reasonText As String) As Boolean

            ' Both sums pass through FormatCurrency, so differences smaller than the formatted
            ' precision are treated as equal.
            Dim oldSum As String = OBVEVO.Common.Util.FormatCurrency(claimRow.claim_sum)

            Dim newSum As String = OBVEVO.Common.Util.FormatCurrency(ParseSum(Me.txtClaimSumRub.GetValue, Me.txtClaimSumKop.Text))

            ' Сравниваем все пропертя дабы понять изменилось ли что либо
            If (claimRow.Isclaim_noNull OrElse claimRow.claim_no = CLng(Me.txtClaimNo.Text)) AndAlso (claimRow.include = Me.cbInclude.Checked) AndAlso
                (claimRow.Isclaim_dateNull OrElse Not OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbClaimDate, False) OrElse claimRow.claim_date = CDate(Me.mtbClaimDate.Text)) AndAlso
                (claimRow.Isreceipt_dateNull OrElse Not OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbReceiptDate, False) OrElse claimRow.receipt_date = CDate(Me.mtbReceiptDate.Text)) AndAlso
                (claimRow.Isdate_inNull OrElse Not OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateIn, False) OrElse claimRow.date_in = CDate(Me.mtbDateIn.Text)) AndAlso oldSum = newSum AndAlso claimRow.reason = reasonText Then

                ' With the archive mark set, number_line is checked against txtNumberLineNext;
                ' without it, the next test checks it against txtNumberLine. Each test passes
                ' automatically in the other mode.
                If Not _changeMark.ЯвляетсяАрхивной OrElse (claimRow.Isnumber_lineNull OrElse claimRow.number_line = CLng(Me.txtNumberLineNext.Text)) Then

                    'при изменении не архивного реестра изменяем требование не из архива   
                    If _changeMark.ЯвляетсяАрхивной OrElse (claimRow.Isnumber_lineNull OrElse claimRow.number_line = CLng(Me.txtNumberLine.Text)) Then

                        If claimRow.claim = BuildDocumentText() AndAlso claimRow.commitment = Me._commitmentControl.ComboBox.Text Then

                            If claimRow.Isexclude_dateNull OrElse Not OBVEVO.Common.Validation.ValidationContext.DateIsValid(_exclusion.ДатаИсключения, False) OrElse claimRow.exclude_date = CDate(_exclusion.ДатаИсключения) Then

                                If claimRow.Issave_changed_dateNull OrElse Not OBVEVO.Common.Validation.ValidationContext.DateIsValid(_changeMark.ДатаВнесенияИзменений, False) OrElse claimRow.save_changed_date = CDate(_changeMark.ДатаВнесенияИзменений) Then

                                    ' This is the last test before is_denied decides the result. A
                                    ' mismatch in the exclusion reason alone returns True.
                                    If claimRow.exclude_reason = _exclusion.ОснованиеИсключения Then

                                        If Not claimRow.is_denied = Me.cbIsDenied.Checked() Then

                                            Return True

                                        Else

                                            Return False

                                        End If

                                    Else

                                        Return True

                                    End If

                                Else

                                    Return True

                                End If

                            Else

                                Return True

                            End If

                        Else

                            Return True

                        End If

                    Else

                        Return True

                    End If

                Else

                    Return True

                End If

            Else

                Return True

            End If

        End Function

        ''' <summary>
        ''' LoadCreditorFromJson fills _creditor, and nothing happens if it stays Nothing. The
        ''' contact is looked up by the id kept in the creditor link's Tag. An existing contact is
        ''' updated in place; otherwise a new row is built in a separate dataset.
        ''' </summary>
        Private Sub SaveCreditor()

            Me.LoadCreditorFromJson()

            If Not IsNothing(_creditor) Then

                Dim existingContacts As OBVEVO.Data.ContactDS = ContactBO.GetById(New Guid(CType(Me.linkCreditor, Control).Tag.ToString), Nothing)

                Dim contactRow As OBVEVO.Data.ContactDS.ContactRow

                Dim newContacts As New OBVEVO.Data.ContactDS

                Dim isNewContact As Boolean = True

                If existingContacts.Contact.Count > 0 Then

                    contactRow = existingContacts.Contact(0)

                    isNewContact = False

                Else

                    contactRow = ContactBO.NewContactRow(newContacts)

                End If

                'Апдейтим строку  контакта 
                ContactMapper.UpdateContactFromCreditor(contactRow, PendingContact, _creditor, isNewContact)

                ' Bank account details are saved only for a non-physical creditor whose
                ' send-account flag is set.
                If Not _creditor.IsPhysical AndAlso _creditor.IsSendCurrentAccount Then

                    ContactMapper.SaveCreditorBankAccount(_creditor, Me.DebtorRow)

                End If

                Dim isMerged As Boolean = False

                ' For contacts of this fixed type id, sex is derived from the middle name.
                If contactRow.type_id = New Guid("{00000001-0000-0000-0000-000000000000}") Then

                    contactRow.sex = OBVEVO.Common.StringUtils.GetGenderByMiddleName(contactRow.middlename)

                End If

                ' A new contact is first checked against existing contacts by full name, then by
                ' short name. When MergeDuplicateContact reports a merge, no new contact is
                ' created or logged.
                If isNewContact Then

                    Dim fullName As String = String.Empty

                    If Not contactRow.IsContactFullNameNull Then

                        fullName = contactRow.ContactFullName

                    End If

                    Dim byFullName As OBVEVO.Data.ContactDS = ContactBO.ExistsByName(fullName, Guid.Empty, Nothing)

                    If byFullName.Contact.Count > 0 Then

                        isMerged = MergeDuplicateContact(byFullName, Nothing, contactRow)

                    Else

                        Dim byShortName As OBVEVO.Data.ContactDS = ContactBO.ExistsByShortName(fullName, Guid.Empty)

                        If byShortName.Contact.Count > 0 Then

                            isMerged = MergeDuplicateContact(byShortName, Nothing, contactRow)

                        End If

                    End If

                    If Not isMerged Then

                        newContacts.Contact.AddContactRow(contactRow)

                        ContactBO.Create(newContacts, Nothing)

                        ContactController.AddLogsForRow(contactRow, "Создана запись ", ClaimId2, Nothing)

                    End If

                Else

                    ContactBO.Update(existingContacts, contactRow, Guid.Empty, Nothing)

                    ContactController.AddLogsForRow(contactRow, "Изменена запись ", ClaimId2, Nothing)

                End If

                ' After a merge the link and the first claim's contact id are left unchanged.
                ' Otherwise the link shows the short name, falling back to the full name when the
                ' short name is null or empty.
                If Not isMerged Then

                    If contactRow.IsshortnameNull OrElse String.IsNullOrEmpty(contactRow.shortname) Then

                        Me.linkCreditor.SetValue(contactRow.ContactFullName, contactRow.contact_id)

                    Else

                        Me.linkCreditor.SetValue(contactRow.shortname, contactRow.contact_id)

                    End If

                    _creditorRegistryData.CreditorClaim(0)._contact_id = contactRow.contact_id

                End If

                ' The creditor fields are refreshed whether or not a merge happened.
                RefreshCreditorFields()

            End If

        End Sub

        ''' <summary>
        ''' Ensures that registryData holds a registry row for this creditor, and links the claim to
        ''' it. Outside co-owner editing, a missing row is loaded, or created when none exists. In
        ''' co-owner editing the link is taken from the selected percent combo item instead.
        ''' </summary>
        Private Sub PrepareRegistry(claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow, contactId As Guid, ByRef registryData As OBVEVO.Data.CreditorRegistryDS)

            If Not IsCoOwnerEdit Then

                'проверяем заполнен ли RegistryDS и если там запись не соответвует ID то вычитываем запись
                If (Not GetClaimRow.Isregistry_idNull AndAlso registryData.CreditorRegistry.FindByregistry_id(GetClaimRow.registry_id) Is Nothing) OrElse Not registryData.CreditorRegistry.Any Then

                    ' Registry rows are reloaded for the creditor when the dataset is empty, or
                    ' when it lacks the registry id that the claim already points to.
                    CreditorRegistryBO.GetByCreditor(ClaimId2, FormMode, Part, contactId, registryData, False, Nothing)

                End If
                ' ищем найдена ли запись с таким кредитором
                If registryData.CreditorRegistry.Count = 0 Then

                    ' запись не найдена будем создавать новую
                    Dim registryRow As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryData)

                    ' A new registry row gets a creditor number, line number and inclusion date
                    ' only when the claim is included. An existing creditor number for the contact
                    ' is reused when it is positive; otherwise the next number in the queue is
                    ' taken.
                    If cbInclude.Checked Then

                        Dim creditorNo As Long = GetCreditorNumberForContact(contactId)

                        If creditorNo > 0 Then

                            registryRow.creditor_no = creditorNo

                        Else

                            registryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumberByQueue(ClaimId2, FormMode, Nothing)

                        End If

                        registryRow.number_line = CreditorRegistryBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing)

                        'задаем дату включения
                        DBCommon.SetDbValue(registryRow, "date_in", Me.mtbDateIn.Text, DBCommon.DBTypeEnum.Date)

                    End If

                    ' добавляем связи и добавляем запись
                    registryRow.contact_id = contactId

                    registryRow.queue = FormMode

                    registryRow.part = Part

                    registryRow.manproc_id = ClaimId2

                    ' A newly created registry row is its own root.
                    registryRow.root_id = registryRow.registry_id

                    ContactMapper.UpdateCreditorBankFromCreditor(registryRow, _creditor)

                    registryData.CreditorRegistry.AddCreditorRegistryRow(registryRow)

                    claimRow.registry_id = registryRow.registry_id

                Else

                    ' заполнен
                    Dim registryRow As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = registryData.CreditorRegistry(0)

                    ' Проверяем есть ли такая же строка в RegistryDS
                    If OriginalRegistry.CreditorRegistry.FindByregistry_id(registryRow.registry_id) Is Nothing Then

                        ' The row is imported into OriginalRegistry when missing there, so the
                        ' original copy holds every row that may be edited.
                        OriginalRegistry.CreditorRegistry.ImportRow(registryRow)

                    End If

                    claimRow.registry_id = registryRow.registry_id

                    'удоверямся что номер очереди есть и задаем дату включения 
                    If cbInclude.Checked Then
                        ' The registry's inclusion date only moves earlier. With a stored 10.05
                        ' and a form value of 01.05 the date becomes 01.05; a form value of 20.05
                        ' leaves 10.05 in place.
                        If registryRow.Isdate_inNull Then
                            DBCommon.SetDbValue(registryRow, "date_in", Me.mtbDateIn.Text, DBCommon.DBTypeEnum.Date)

                        ElseIf OBVEVO.Common.Util.ParseDate(Me.mtbDateIn.Text, OBVEVO.Common.Util.DateFormat.DayMonthYear) < registryRow.date_in Then

                            DBCommon.SetDbValue(registryRow, "date_in", Me.mtbDateIn.Text, DBCommon.DBTypeEnum.Date)

                        End If

                        ' Creditor and line numbers are filled only when they are missing, so
                        ' numbers already assigned are never reissued.
                        If registryRow.Iscreditor_noNull OrElse String.IsNullOrEmpty(CStr(registryRow.creditor_no)) Then

                            Dim creditorNo As Long = GetCreditorNumberForContact(contactId)

                            If creditorNo > 0 Then

                                registryRow.creditor_no = creditorNo

                            Else

                                registryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumberByQueue(ClaimId2, FormMode, Nothing)

                            End If

                        End If

                        If registryRow.Isnumber_lineNull OrElse String.IsNullOrEmpty(CStr(registryRow.number_line)) Then

                            registryRow.number_line = CreditorRegistryBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing)

                        End If

                    End If

                    ContactMapper.UpdateCreditorBankFromCreditor(registryRow, _creditor)

                End If

                ' The queue is copied from the first registry row, and claim_ref_id is cleared so
                ' that a claim moved out of the percent link does not keep a stale reference.
                claimRow._queue = registryData.CreditorRegistry(0).queue

                'Сотираем значения для поля claim_ref_id для случаев когда  требование попало в реестр с признаком "не основное с %"
                'иначе это поле будет неверно заполнено в методе GetClaimBy  и внесет путаницу в процедуре редактирования "не основного с %"
                claimRow.Setclaim_ref_idNull()

            Else

                ' In co-owner editing the selected combo item supplies the registry id and the
                ' claim or group it refers to. These are written to the dataset's first claim row,
                ' not to claimRow.
                Dim comboItem As CreditorClaimComboItem = CType(cmbCreditorPercent.SelectedItem, CreditorClaimComboItem)

                'Добавляем "не основное с %" в специальное поле,по нему можно различать основное от не основного в одном реестре.
                If Not comboItem.RegistryID = Guid.Empty Then

                    registryData.CreditorClaim(0).registry_id = comboItem.RegistryID

                End If

                'Устанавливаем Guid группового требования если прошли проверку на групп. требования
                'при создании нового требования этот Guid должен быть пустым
                'при удалении связи с групп требованием этот Guid должен быть пустым

                If registryData.CreditorClaim(0).Isclaim_ref_idNull OrElse Not comboItem.ClaimGroupId = registryData.CreditorClaim(0).claim_ref_id Then

                    If Not comboItem.ClaimGroupId = Guid.Empty Then

                        registryData.CreditorClaim(0).claim_group_id = Guid.NewGuid

                    End If

                End If

                ' claim_ref_id points to the item's claim id when there is no group, and to the
                ' group id otherwise.
                If comboItem.ClaimGroupId = Guid.Empty Then

                    registryData.CreditorClaim(0).claim_ref_id = comboItem.ClaimID

                Else

                    registryData.CreditorClaim(0).claim_ref_id = comboItem.ClaimGroupId
                End If

                comboItem = Nothing

                'Находим изменяемую строку из реестра
                If Not GetClaimRow.Isregistry_idNull AndAlso GetRegistryDS.CreditorRegistry.FirstOrDefault(AddressOf MatchesRegistry) Is Nothing Then

                    CreditorRegistryBO.GetById(GetClaimRow.registry_id, GetRegistryDS, Nothing)

                End If

            End If
        End Sub


        ''' <summary>
        ''' All three toolbars share one handler, which passes each button's Tag string on as a
        ''' command name.
        ''' </summary>
        Private Sub OnToolBarButtonClick(sender As Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick, ctlPawnToolBar.ButtonClick, ctlCoOwnersToolbar.ButtonClick

            Me.ExecuteCommand(CStr(e.Button.Tag))

        End Sub

        ''' <summary>
        ''' Tags not listed below stay enabled. The history buttons need a selected history row, the
        ''' pawn properties button needs exactly one selected pawn, and the pawn delete button needs
        ''' at least one.
        ''' </summary>
        Private Function IsToolBarButtonEnabled(buttonTag As String) As Boolean

            Dim hasHistoryRow As Boolean = SelectedHistRow IsNot Nothing

            Dim hasSelectedPawns As Boolean = _pawnSelectionCount > 0

            Dim isSinglePawn As Boolean = _pawnSelectionCount = 1

            Dim isEnabled As Boolean = True

            Select Case buttonTag

                Case "ChangeRecord"

                    isEnabled = hasHistoryRow

                Case "DelRecord"

                    isEnabled = hasHistoryRow

                Case "PawnProperties"

                    isEnabled = isSinglePawn

                Case "DelPawn"

                    isEnabled = hasSelectedPawns

            End Select

            Return isEnabled

        End Function

        ''' <summary>
        ''' The pawn count is refreshed first because IsToolBarButtonEnabled reads it. The co-owner
        ''' add and delete buttons are disabled for an archive claim, and delete also needs a
        ''' selected list item.
        ''' </summary>
        Private Sub UpdateToolbarState()

            'Проверяем только по основному гриду потому что заложник не лезст в тулбар

            _pawnSelectionCount = CountSelectedRows(ctlPawnGrid)

            For Each button As ToolBarButton In ctlToolBar.Buttons

                button.Enabled = IsToolBarButtonEnabled(CStr(button.Tag))

            Next

            For Each button As ToolBarButton In ctlPawnToolBar.Buttons

                button.Enabled = IsToolBarButtonEnabled(CStr(button.Tag))

            Next

            For Each button As ToolBarButton In ctlCoOwnersToolbar.Buttons

                button.Enabled = IsToolBarButtonEnabled(CStr(button.Tag))

            Next

            Dim isArchive As Boolean = GetRegistryDS.CreditorClaim(0).is_archive

            btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso lstCoOwners.SelectedIndex > -1 AndAlso Not isArchive

            btnAddCoOwner.Enabled = Not isArchive

        End Sub

        ''' <summary>
        ''' Counts the grid rows reported as selected across the binding's row count, skipping any
        ''' row whose check throws. When none are selected but a current row exists, it returns 1. A
        ''' grid with no data source returns 0.
        ''' </summary>
        Private Function CountSelectedRows(grid As DataGrid) As Integer

            If grid.DataSource IsNot Nothing Then

                Dim rowCount As Integer = Me.BindingContext(grid.DataSource).Count

                Dim selectedCount As Integer = 0

                For rowIndex As Integer = 0 To rowCount - 1

                    Try

                        If grid.IsSelected(rowIndex) Then

                            selectedCount += 1

                        End If

                    Catch

                    End Try

                Next

                If selectedCount = 0 AndAlso grid.CurrentRowIndex >= 0 Then

                    selectedCount = 1

                End If

                Return selectedCount

            Else

                Return 0

            End If

        End Function


    End Class

End Namespace
