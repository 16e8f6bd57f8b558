' Sets up the pawn item grid with its keyboard, mouse and toolbar hooks, fills the claim-reason
' choices, and serves the creditor tab's browser side through IExternalCreditor, answering it with
' JSON built by ContactMapper. Creditor data moves in both directions. LoadCreditor serialises a
' creditor for the tab from the contact or the registry. SetContactId takes a picked contact back
' and looks for an existing record by INN, then OGRN, then name, then short name before keeping a
' new one. When a match is found, MergeDuplicateContact asks whether to reuse it and may copy
' missing details onto the stored contact and save it. Form state such as ContactId,
' PendingContact, FormMode, IsNew and the first CreditorClaim row of _creditorRegistryData is
' shared by these steps, so a ContactId set here is what later loads read.
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Search
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports GARTARO.Common.CS
Imports System.Text.RegularExpressions
Imports GARTARO.UserPermission
Imports OBVEVO.Domain
Imports OBVEVO.Common.CS
Imports OBVEVO.Data.BO
Imports log4net
Imports OBVEVO.Analytics.Serialization
Imports System.Text
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.SharpUtils
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

    ''' <summary>
    ''' Настраиваем внешний вид и источник данных для таблицы
    ''' </summary>
    Private Sub InitializeGrid()

        ' These three calls run before ItemList is bound to the grid. The column setup below
        ' relies on the columns that the binding creates.
        EnsurePawnGridStyles()
        LoadClaimItems()
        LoadManagerItems()

        ' Binding generates the grid's columns from ItemList. Every column is then hidden, and
        ' only the five named ones are shown again.
        DataGridView1.DataSource = ItemList

        ' ширина заголовков строк
        DataGridView1.RowHeadersWidth = 23
        '' цвет выделения ячейки 
        DataGridView1.DefaultCellStyle.SelectionBackColor = ThemeColors.LightBorderColor
        DataGridView1.DefaultCellStyle.SelectionForeColor = Color.Black
        '' цвет разделительных полос дает фон
        DataGridView1.GridColor = Color.White
        '' вид грида
        DataGridView1.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical

        '' запретить расширение заголовков строк
        DataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

        '' заголовки столбцов
        DataGridView1.EnableHeadersVisualStyles = False
        DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
        DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
        ''Высота заголовка
        DataGridView1.ColumnHeadersHeight = 23

        '' заголовки строк
        DataGridView1.RowHeadersDefaultCellStyle.BackColor = SystemColors.Control
        DataGridView1.RowHeadersDefaultCellStyle.SelectionBackColor = DataGridView1.RowHeadersDefaultCellStyle.BackColor
        DataGridView1.RowHeadersDefaultCellStyle.SelectionForeColor = Color.Black
        DataGridView1.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised

        '' Запретить изменять размеры ячейки грида
        DataGridView1.AllowUserToResizeColumns = False

        '' работать со словами а не каждой буквой
        DataGridView1.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
        '' автовысота строк по отображаемым ячейкам
        DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
        '' запрет на вставку строк и запрет на удаление строк через контекстное меню
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.AllowUserToDeleteRows = False
        ' With EditProgrammatically, no cell enters edit mode from a click or keystroke; only code
        ' calling BeginEdit can edit. Together with the read-only columns, this keeps the grid
        ' view-only for the user.
        DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically

        ' скрыть все колонки
        For Each Column As DataGridViewColumn In DataGridView1.Columns
            Column.Visible = False
        Next
        ' Count is converted to Boolean, so the block runs only when binding produced at least one
        ' column. Each name looked up below must then exist, or Columns(name) yields Nothing and
        ' the With block throws.
        If DataGridView1.Columns.Count Then
            ' Номер строки, порядковый номер 1, 2, 3, ... 
            With DataGridView1.Columns("Номер")
                .Visible = True
                .HeaderText = "№"
                .DisplayIndex = 0
                ' Widths are fractions of the grid's width at setup time. For an 800-pixel grid
                ' the five columns get 40, 180, 180, 112 and 257 pixels (0.321 × 800 = 256.8,
                ' rounded by CInt), about 96% of the width.
                .Width = CInt(DataGridView1.Width * 0.05)
                .ReadOnly = True
                ' Automatic sort mode lets a header click reorder the rows by this number column.
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' Наименование
            With DataGridView1.Columns("Наименование")
                .Visible = True
                .HeaderText = "Наименование"
                .DisplayIndex = 1
                .Width = CInt(DataGridView1.Width * 0.225)
                .ReadOnly = True
            End With
            'Группа имущества
            With DataGridView1.Columns("Группа")
                .Visible = True
                .HeaderText = "Группа имущества"
                .DisplayIndex = 2
                .Width = CInt(DataGridView1.Width * 0.225)
                .ReadOnly = True
            End With

            'Сумма
            With DataGridView1.Columns("Сумма")
                .Visible = True
                .HeaderText = "Сумма, руб."
                .DisplayIndex = 3
                .Width = CInt(DataGridView1.Width * 0.14)
                .ReadOnly = True
                ' N2 shows two decimals with group separators; for example, 1234.5 is shown as
                ' 1,234.50 in an English culture.
                .DefaultCellStyle.Format = "N2"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                ' In Programmatic mode a header click does not sort this column by itself, so any
                ' ordering by sum has to be applied from code.
                .SortMode = DataGridViewColumnSortMode.Programmatic
            End With
            'Описание
            With DataGridView1.Columns("Описание")
                .Visible = True
                .HeaderText = "Описание"
                .DisplayIndex = 4
                .Width = CInt(DataGridView1.Width * 0.321)
                .ReadOnly = True
            End With
        End If
    End Sub

#Region " Nastroyka soderzhimogo "

    ''' <summary>
    ''' The toolbar state follows the current cell. An exception from UpdateToolbarState is logged
    ''' and swallowed, so this grid event never raises an error to the user.
    ''' </summary>
    Private Sub RefreshSafely(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPawnGrid.CurrentCellChanged
        Try
            UpdateToolbarState()
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mouse-up repeats the refresh, which covers clicks that do not change the current cell, such
    ''' as clicking the cell that is already current.
    ''' </summary>
    Private Sub RefreshOnMouse(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ctlPawnGrid.MouseUp
        Try
            UpdateToolbarState()
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Double-click and the Enter key both route to the same PawnProperties command, so the two
    ''' paths behave identically.
    ''' </summary>
    Private Sub OpenPawnProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPawnGrid.DoubleClick
        ExecuteCommand("PawnProperties")
    End Sub

    Private Sub HandleGridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ctlPawnGrid.KeyDown
        ' Only Insert, Enter and Delete are mapped to commands; any other key is ignored here.
        Select Case e.KeyCode

            Case Keys.Insert
                ExecuteCommand("AddPawn")

            Case Keys.Enter
                ExecuteCommand("PawnProperties")

            Case Keys.Delete
                ExecuteCommand("DelPawn")

        End Select
    End Sub

    ''' <summary>
    ''' Works as a cell-format callback, so e.Source.List must be a DataView and e.Row an index into
    ''' it. A row is drawn in gray when its hist_id differs from its root_id, so only rows that are
    ''' their own root keep the default colour.
    ''' </summary>
    Private Sub ShadeHistoryRow(sender As Object, e As CellFormatEventArgs)
        Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorRegistryDS.CreditorClaimHistoryRow)
        If (row.hist_id <> row.root_id) Then
            e.ForeBrush = Brushes.Gray
        End If
    End Sub

    ''' <summary>
    ''' Uses the same cast chain as the history rule; a pawn row is grayed when pawn_id differs from
    ''' root_id.
    ''' </summary>
    Private Sub ShadePawnRow(sender As Object, e As CellFormatEventArgs)
        Dim row As CreditorRegistryDS.CreditorClaimPawnRow = CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorRegistryDS.CreditorClaimPawnRow)
        If (row.pawn_id <> row.root_id) Then
            e.ForeBrush = Brushes.Gray
        End If
    End Sub

    ''' <summary>
    ''' Applies the same pawn_id-versus-root_id gray rule as ShadePawnRow to pawn rows.
    ''' </summary>
    Private Sub ShadeDuplicatePawnRow(sender As Object, e As CellFormatEventArgs)
        Dim row As CreditorRegistryDS.CreditorClaimPawnRow = CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorRegistryDS.CreditorClaimPawnRow)
        If (row.pawn_id <> row.root_id) Then
            e.ForeBrush = Brushes.Gray
        End If
    End Sub

#Region "Установка реквизитов контрагента"
    ''' <summary>
    ''' Opens the percent calculator for both claim ids. Only on OK are the amount, rate and day
    ''' count copied back; any other result leaves the fields untouched.
    ''' </summary>
    Private Sub EditClaimSum(ByVal sender As Object, ByVal e As EventArgs) Handles btnPercCalculate.Click
        Dim DialogForm As New PercentCalculateForm(ClaimId, ClaimId2)
        If DialogForm.ShowDialog = DialogResult.OK Then
            Dim sumRub = DialogForm.InterestAmount
            ' The amount is passed together with the Text of the rubles and kopecks boxes to
            ' SplitSumToRublesAndKopecks.
            SplitSumToRublesAndKopecks(sumRub, txtClaimSumRub.Text, txtClaimSumKop.Text)

            ' The P format shows a fraction as a percentage; a PercentValue of 0.125 is shown as
            ' 12.50 % or similar, depending on the current culture.
            Me.txtPercRate.Text = String.Format("{0:P}", DialogForm.PercentValue)
            Me.txtPercPeriod.Text = DialogForm.DayCount
        End If
    End Sub

    ''' <summary>
    ''' Copies the date string supplied by the date control into the masked box. sIsChanged is left
    ''' as the caller passed it.
    ''' </summary>
    Private Sub SetDateIncludeReason(ByVal strIncludeReason As String, ByRef sIsChanged As Boolean) Handles dateIncludeReason.InsertDate
        mtbDateIncludeReason.Text = strIncludeReason
    End Sub

#End Region

    ''' <summary>
    ''' Builds the reason choices from the procedure's contact and verdict number. The procedure
    ''' contact must have a row, and the first claim row must exist, because both are read
    ''' unconditionally.
    ''' </summary>
    Private Sub FillReasonItems()
        Dim contact As ContactDS = ContactBO.GetById(ProcedureRow.contact_id)
        Dim reasonIsEmpty = String.IsNullOrEmpty(_creditorRegistryData.CreditorClaim(0).reason)
        Dim rowCreditor = contact.Contact(0)
        Dim dateToCreate As DateTime
        If Not ProcedureRow.Isassigned_manager_dateNull() AndAlso
           StringUtil.FormatDate(ProcedureRow.assigned_manager_date) <> "01.01.1900" Then
            dateToCreate = ProcedureRow.assigned_manager_date
        Else
            dateToCreate = Date.Now
        End If

        ' The last name is put into the genitive case. If declension returns an empty string, the
        ' contact's full name is used unchanged.
        Dim creditorRodPadeg = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(rowCreditor.lastname, OBVEVO.Domain.Declension.Padezh.Genitive)
        If creditorRodPadeg = String.Empty Then
            creditorRodPadeg = rowCreditor.ContactFullName
        End If
        ' CreditorName keeps the declined form before the court name is shortened, so it still
        ' holds the full court wording.
        CreditorName = creditorRodPadeg
        Dim creditorRodPadegWithChangedArbitration = NormalizeCourtName(creditorRodPadeg)
        ' Each court-based reason is the declined name with the court part shortened, followed by
        ' " по делу № " and verdict_id.
        cbReason.Items.Add("Определение " + creditorRodPadegWithChangedArbitration + " по делу № " +
                           ProcedureRow.verdict_id)
        ' The "Решение" entry is added whenever FormMode is not 2. With FormMode 2 the second
        ' clause is false as well, because it requires FormMode 0, so that mode gets no such
        ' entry.
        If ((Not (FormMode = 2)) Or (FormMode = 0 AndAlso reasonIsEmpty)) Then
            cbReason.Items.Add("Решение " + creditorRodPadegWithChangedArbitration + " по делу № " +
                               ProcedureRow.verdict_id)
        End If
        ' The two manager-based reasons are added in every mode, after the court-based ones.
        cbReason.Items.Add("Представление арбитражного управляющего")
        cbReason.Items.Add("Решение арбитражного управляющего")

    End Sub
    ''' <summary>
    ''' Обрабатывает название арбитражка так, чтобы оно отображалось правильно в тексте кейсбука
    ''' </summary>
    ''' <param name="creditorRodPadeg">Название арбитражка</param>
    ''' <returns>форматированную строку</returns>
    Private Function NormalizeCourtName(ByVal creditorRodPadeg As String) As String
        ' The pattern matches a word starting with "арбитражн" plus letters, then whitespace, then
        ' "суд" with at most one more letter, then whitespace, ignoring case. For "Арбитражного
        ' суда области" it matches "Арбитражного суда " and the result is "АС области".
        Dim arbitrationReplaced = "арбитражн[А-ЯЁа-яё]+\s+суд[А-ЯЁа-яё]?\s"
        ' MatchedCourtName is set as a side effect on every call. It holds the first matched text,
        ' or an empty string when nothing matches.
        MatchedCourtName = Regex.Match(creditorRodPadeg, arbitrationReplaced, RegexOptions.IgnoreCase).Value.ToString()
        ' Every match is replaced, not only the first. The replacement ends with a space because
        ' the pattern consumed the trailing whitespace.
        Return Regex.Replace(creditorRodPadeg, arbitrationReplaced, "АС ", RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' The short name is shown when present, and ContactFullName otherwise. The picker receives the
    ''' contact's id with the text in both cases.
    ''' </summary>
    Private Sub SetCreditorDisplay(ByVal picker As UCObjectPicker, ByVal contact As ContactDS.ContactRow)
        If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
            picker.SetValue(contact.ContactFullName, contact.contact_id)
        Else
            picker.SetValue(contact.shortname, contact.contact_id)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns JSON for the creditor tab, or Nothing after logging when any step throws. Whenever
    ''' no contact row is found, FormMode 2 or 42 selects an empty КредиторФЛ and any other mode an
    ''' empty КредиторЮЛ.
    ''' </summary>
    Public Function LoadCreditor() As String Implements IExternalCreditor.LoadCreditor
        Try
            If IsNew Then
                'Новое требование
                If (ContactId = Guid.Empty) Then
                    'Контрагент не задан, показать пустую форму
                    If (FormMode = 2) OrElse (FormMode = 42) Then
                        Return JsonConvert.SerializeObject(New КредиторФЛ())
                    Else
                        Return JsonConvert.SerializeObject(New КредиторЮЛ())
                    End If
                Else
                    'Контрагент задан, подставить данные для формы из контакта
                    Dim contact As ContactDS.ContactRow =
                            ContactBO.GetById(ContactId).Contact.FirstOrDefault

                    ' A ContactId with no stored row falls back to the same empty creditor as an
                    ' unset ContactId.
                    If contact IsNot Nothing Then
                        Return JsonConvert.SerializeObject(ContactMapper.CreateCreditor(contact, Nothing))
                    Else
                        If (FormMode = 2) OrElse (FormMode = 42) Then
                            Return JsonConvert.SerializeObject(New КредиторФЛ())
                        Else
                            Return JsonConvert.SerializeObject(New КредиторЮЛ())
                        End If
                    End If
                End If
            Else
                Dim registry As CreditorRegistryDS = New CreditorRegistryDS
                Dim registryRow As CreditorRegistryDS.CreditorRegistryRow

                'Существующее требование, попытка взять данные из реестра
                CreditorRegistryBO.GetById(Me._creditorRegistryData.CreditorClaim(0).registry_id, registry)
                ' registryRow is Nothing when the first claim row's registry_id finds no registry
                ' record; CreateCreditor then receives Nothing for it.
                registryRow = registry.CreditorRegistry.FirstOrDefault

                ' The registry's contact fills ContactId only when the form has none, so a contact
                ' already set on the form takes priority over the registry's.
                If ContactId = Guid.Empty AndAlso registryRow IsNot Nothing Then
                    ContactId = registryRow.contact_id
                End If

                ' ContactId can still be Guid.Empty here when both sources were missing. In that
                ' case the lookup's empty result leads to the empty-creditor branch below.
                Dim contactWorker = ContactBO.GetById(ContactId)
                Dim workerRow As ContactDS.ContactRow = contactWorker.Contact.FirstOrDefault
                If workerRow IsNot Nothing Then
                    Return JsonConvert.SerializeObject(ContactMapper.CreateCreditor(workerRow, registryRow))
                Else
                    If (FormMode = 2) OrElse (FormMode = 42) Then
                        Return JsonConvert.SerializeObject(New КредиторФЛ())
                    Else
                        Return JsonConvert.SerializeObject(New КредиторЮЛ())
                    End If
                End If
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при получении данных для вкладки кредитора в свойствах требования", ex)

            ' The exception is not rethrown; the tab receives Nothing instead of creditor JSON.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the browser helper over UcCreditor1's browser with the options passed in. Focus then
    ''' moves to the rubles box only when ShouldFocusRubBox is set.
    ''' </summary>
    Public Sub InitAjaxHelper(options As Object) Implements IExternalCreditor.ajax
        Dim ajaxHelper = New CreditorAjaxHelper(UcCreditor1._browser, options)
        If ShouldFocusRubBox Then
            txtClaimSumRub.Select()
        End If
    End Sub

    ''' <summary>
    ''' FindBank and FindBranch share FindBankJson and differ only in passing Nothing or the branch
    ''' text as its second argument.
    ''' </summary>
    Public Function FindBank(query As String) As String Implements IExternalCreditor.FindBank
        Return ContactMapper.FindBankJson(query, Nothing)
    End Function

    Public Function FindBranch(query As String, branch As String) As String Implements IExternalCreditor.FindBranch
        Return ContactMapper.FindBankJson(query, branch)
    End Function

    ''' <summary>
    ''' FindContact and FindPerson share FindContactJson and differ only in its Boolean flag: False
    ''' here, True in FindPerson.
    ''' </summary>
    Public Function FindContact(query As String) As String Implements IExternalCreditor.FindContact
        Return ContactMapper.FindContactJson(query, False)
    End Function

    Public Function FindPerson(query As String) As String Implements IExternalCreditor.FindPerson
        Return ContactMapper.FindContactJson(query, True)
    End Function

    Public Function SearchPersonMimelio(query As String) As String Implements IExternalCreditor.SearchPersonMimelio
        Throw New NotImplementedException("Поиск не реализован")
    End Function

    ''' <summary>
    ''' This only hides the link; nothing here shows it again if a document id is set later.
    ''' </summary>
    Private Sub HideReasonLinkIfNoDoc()
        If _creditorRegistryData.CreditorClaim(0).Iscasebook_doc_idNull() Then
            linkOpenReasonDoc.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies a contact chosen in the creditor tab, passed as JSON. A result with an id is linked
    ''' directly. A result without an id is checked against stored contacts by INN, then OGRN, then
    ''' full name, then short name, stopping at the first lookup that returns rows. Creditor JSON is
    ''' returned only when an existing contact was reused; every other path returns an empty string.
    ''' </summary>
    Public Function SetContactId(contactJson As String) As String Implements IExternalCreditor.SetContactId

        Dim contact As ContactSearchResult = JsonConvert.DeserializeObject(Of ContactSearchResult)(contactJson)
        Dim contactIdText As String = contact.Id.ToString()
        Dim contactName As String = contact.ShortName
        ' ShortTitle is the fallback display name when ShortName is empty.
        If (String.IsNullOrEmpty(contactName)) Then
            contactName = contact.ShortTitle
        End If
        Dim isNewContact As Boolean = True
        Dim existContactFound As Boolean = False

        ' An empty id text is taken to mean the result is not yet a stored contact.
        If String.IsNullOrEmpty(contactIdText) Then
            ' проверить наличие контрагентов с таким же ИНН, ОГРН или наименованием
            If Not IsNew AndAlso (linkCreditor.txtText.Text = contactName) Then
                RefreshCreditorFields()
                PendingContact = Nothing
                Return ""
            End If
            ' Only the first non-empty lookup is offered to the user. For example, an INN match
            ' ends the search before OGRN is checked, even if the OGRN would point at a different
            ' contact.
            Dim innMatches As ContactDS = ContactBO.GetContactByInn(contact.INN)
            If innMatches.Contact.Count > 0 Then
                ' isNewContact takes MergeDuplicateContact's answer: True when the user chose to
                ' reuse the found record, False when they asked for a duplicate.
                isNewContact = MergeDuplicateContact(innMatches, contact)
                existContactFound = True
            Else
                Dim contactDsExists As ContactDS = ContactBO.ExistsByOgrn(contact.OGRN, Guid.Empty)
                If contactDsExists.Contact.Count > 0 Then
                    isNewContact = MergeDuplicateContact(contactDsExists, contact)
                    existContactFound = True
                Else
                    Dim existsByName As ContactDS = ContactBO.ExistsByName(contactName, Guid.Empty)
                    If existsByName.Contact.Count > 0 Then
                        isNewContact = MergeDuplicateContact(existsByName, contact)
                        existContactFound = True
                    Else
                        Dim existsByShortName As ContactDS = ContactBO.ExistsByShortName(contactName, Guid.Empty)
                        If existsByShortName.Contact.Count > 0 Then
                            isNewContact = MergeDuplicateContact(existsByShortName, contact)
                            existContactFound = True
                        End If
                    End If
                End If
            End If
            ' Only an accepted match reaches the reuse branch. A declined match, or no match at
            ' all, falls through to the pending-contact path below.
            If existContactFound Then
                If isNewContact Then
                    ' MergeDuplicateContact has already set linkCreditor and the claim's contact
                    ' id to the found row. The id is read back through GetSelectedContactId and
                    ' the row is reloaded, so the display and bank details reflect stored data,
                    ' including any fields just saved.
                    ContactId = GetSelectedContactId()
                    Dim contactMatched As ContactDS.ContactRow = ContactBO.GetById(ContactId).Contact(0)
                    If contactMatched.IsshortnameNull() OrElse String.IsNullOrEmpty(contactMatched.shortname) Then
                        ' Заполнен full name контрагента
                        linkCreditor.SetValue(
                            StringUtils.FullName(contactMatched.firstname, contactMatched.middlename,
                                                 contactMatched.lastname), contactMatched.contact_id)
                    Else
                        ' Заполнено shortname контрагента
                        linkCreditor.SetValue(contactMatched.shortname, contactMatched.contact_id)
                    End If
                    ' Bank details are copied into the form before the creditor JSON is returned
                    ' to the tab.
                    FillContactBankDetails(contactMatched)
                    Return JsonConvert.SerializeObject(ContactMapper.CreateCreditor(contactMatched, Nothing))
                End If
            End If
            ' The new contact is held in PendingContact rather than stored now. The picker shows
            ' its name with Guid.Empty, and the button states are refreshed to match.
            PendingContact = ContactMapper.ToContactFull(contact)
            linkCreditor.SetValue(contactName, Guid.Empty)
            UpdateButtonsEnabled()
            Return ""
        Else
            ' A stored contact is linked by its id text.
            linkCreditor.SetValue(contactName, contactIdText)
        End If
        ' Reached only from the stored-contact branch, because every path of the empty-id branch
        ' returns earlier. Clearing PendingContact afterwards drops any unsaved contact picked
        ' before.
        RefreshCreditorFields()
        PendingContact = Nothing

        Return ""
    End Function

    ''' <summary>
    ''' Сравнение и корректировка полей контрагента для сохранения через Пробили
    ''' </summary>
    ''' <param name="foundContacts">Данные контрагента, найденного в БД</param>
    ''' <param name="contact">Данные контрагента, полученные из Пробили</param>
    ''' <param name="contactFromUser">Данные контрагента, введенные пользователем</param>
    ''' <returns>Признак использования существующей записи о контрагенте</returns>
    Private Function MergeDuplicateContact(foundContacts As ContactDS, contact As ContactSearchResult, Optional contactFromUser As ContactDS.ContactRow = Nothing) As Boolean
        ' Offers the first matching row for reuse. Returns True when the user picks "Да", after
        ' linking the row to the claim and optionally filling its missing fields. Returns False
        ' for "Нет, создать дубликат" or any other dialog result, leaving the stored row
        ' unchanged.
        Dim sb As New StringBuilder()
        Dim contactMatched As ContactDS.ContactRow = foundContacts.Contact(0)
        Dim contactName As String
        Dim newContactAnswer As Boolean = True
        Dim needSave As Boolean = False

        ' The name in the prompt is the short name when present; otherwise it is the first, middle
        ' and last names joined by StringUtils.FullName.
        If contactMatched.IsshortnameNull() OrElse String.IsNullOrEmpty(contactMatched.shortname) Then
            ' Заполнен full name контрагента
            contactName =
                StringUtils.FullName(contactMatched.firstname, contactMatched.middlename,
                                     contactMatched.lastname)
        Else
            ' Заполнено shortname контрагента
            contactName = contactMatched.shortname
        End If
        sb.AppendFormat("Контрагент {0}", contactName)
        ' INN and OGRN appear in the message only when the stored row has them.
        If Not contactMatched.IsinnNull() AndAlso Not String.IsNullOrEmpty(contactMatched.inn) Then
            sb.AppendFormat(" ИНН {0}", contactMatched.inn)
        End If
        If Not contactMatched.IsogrnNull() AndAlso Not String.IsNullOrEmpty(contactMatched.ogrn) Then
            sb.AppendFormat(" ОГРН {0}", contactMatched.ogrn)
        End If
        sb.Append(" уже есть в вашем списке контрагентов.").Append(VbNewLine).Append(VbNewLine)
        sb.Append("Для предотвращения дублирования записей рекомендуем использовать существующую запись о контрагенте.").Append(
            VbNewLine).Append(VbNewLine)
        sb.Append("Использовать существующую запись о контрагенте?")
        Dim dupcf = New FormCustomDialog("Найден дубликат контрагента", sb.ToString(), "Да",
                                         "Нет, создать дубликат", SystemIcons.Question,
                                         500, 0, False, True)
        dupcf.ShowDialog(Me)

        ' Only the first button counts as consent; closing the dialog any other way is treated
        ' like choosing a duplicate.
        If dupcf.CustomDialogResult = FormCustomDialog.CustomDialogResults.FirstButton Then
            ' FirstButton - "Да", SecondButton - "Нет, создать дубликат"
            linkCreditor.SetValue(contactName, contactMatched.contact_id)
            ' The claim row's contact id switches to the found contact immediately, independent of
            ' any later save of the claim itself.
            _creditorRegistryData.CreditorClaim(0)._contact_id = contactMatched.contact_id
            ' Заполняем недостающие реквизиты контрагента данными из Пробили
            If Not IsNothing(contact) AndAlso
               (contactMatched.IsinnNull() OrElse String.IsNullOrEmpty(contactMatched.inn) OrElse
                contactMatched.IsogrnNull() OrElse String.IsNullOrEmpty(contactMatched.ogrn) OrElse
                contactMatched.IsshortnameNull() OrElse String.IsNullOrEmpty(contactMatched.shortname)) Then
                ' Fill-in from the search result runs only when a result was given and the stored
                ' row lacks INN, OGRN or short name. Each missing field is offered separately and
                ' overwritten only on a Yes.
                If Not String.IsNullOrEmpty(contact.INN) AndAlso
                   (contactMatched.IsinnNull() OrElse String.IsNullOrEmpty(contactMatched.inn)) Then
                    ' Each accepted value sets needSave, so a single Yes is enough for the row to
                    ' be stored.
                    If Alert.YesNo(Me,
                                   $"Установить для контрагента ИНН '{contact.INN}', загруженный из Пробили?") Then
                        contactMatched.inn = contact.INN
                        needSave = True
                    End If
                End If
                If Not String.IsNullOrEmpty(contact.OGRN) AndAlso
                   (contactMatched.IsogrnNull() OrElse String.IsNullOrEmpty(contactMatched.ogrn)) Then
                    If Alert.YesNo(Me,
                                   $"Установить для контрагента ОГРН '{contact.OGRN}', загруженный из Пробили?") Then
                        contactMatched.ogrn = contact.OGRN
                        needSave = True
                    End If
                End If
                If Not String.IsNullOrEmpty(contact.ShortTitle) AndAlso
                   (contactMatched.IsshortnameNull() OrElse String.IsNullOrEmpty(contactMatched.shortname)) Then
                    If Alert.YesNo(Me,
                                   $"Установить для контрагента сокращённое наименование '{contact.ShortTitle}', загруженное из Пробили?") Then
                        contactMatched.shortname = contact.ShortTitle
                        needSave = True
                    End If
                End If
            ElseIf contactFromUser IsNot Nothing Then
                ' Reached when no search result was passed, or when the stored row already has
                ' INN, OGRN and short name. Only then are the user's entered details copied:
                ' passport data for persons, the director for other contact types.
                If contactFromUser.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                    ' IsPassportMissing returns True when any passport field is filled. So this
                    ' copies the user's passport only when the user gave some passport data and
                    ' the stored row has none; unset user fields are skipped, not cleared.
                    If IsPassportMissing(contactFromUser) AndAlso Not IsPassportMissing(contactMatched) Then
                        If Not contactFromUser.Ispassport_idNull() Then
                            contactMatched.passport_id = contactFromUser.passport_id
                        End If
                        If Not contactFromUser.Ispassport_seriesNull() Then
                            contactMatched.passport_series = contactFromUser.passport_series
                        End If
                        If Not contactFromUser.Ispassport_numberNull() Then
                            contactMatched.passport_number = contactFromUser.passport_number
                        End If
                        If Not contactFromUser.Ispassport_givenNull() Then
                            contactMatched.passport_given = contactFromUser.passport_given
                        End If
                        needSave = True
                    End If
                Else
                    ' The director is copied only into an empty stored field, never over an
                    ' existing value.
                    If Not contactFromUser.IsdirectorNull() AndAlso Not String.IsNullOrEmpty(contactFromUser.director) AndAlso (contactMatched.IsdirectorNull() OrElse String.IsNullOrEmpty(contactMatched.director)) Then
                        contactMatched.director = contactFromUser.director
                        needSave = True
                    End If
                End If

                ' Same rule as the passport: IsAddressMissing is True when any of index, region,
                ' city or address is filled. The user's first address is therefore copied only
                ' when the stored row has none of those four.
                If IsAddressMissing(contactFromUser) AndAlso Not IsAddressMissing(contactMatched) Then
                    If Not contactFromUser.Ispost_indexNull() Then
                        contactMatched.post_index = contactFromUser.post_index
                    End If
                    If Not contactFromUser.Isregion1Null() Then
                        contactMatched.region1 = contactFromUser.region1
                    End If
                    If Not contactFromUser.IscityNull() Then
                        contactMatched.city = contactFromUser.city
                    End If
                    If Not contactFromUser.Isa_addressNull() Then
                        contactMatched.a_address = contactFromUser.a_address
                    End If
                    needSave = True
                End If

                ' Applies the same rule to the second address, using the fields whose names end in
                ' 2.
                If IsSecondAddressMissing(contactFromUser) AndAlso Not IsSecondAddressMissing(contactMatched) Then
                    If Not contactFromUser.Ispost_index2Null() Then
                        contactMatched.post_index2 = contactFromUser.post_index2
                    End If
                    If Not contactFromUser.Isregion2Null() Then
                        contactMatched.region2 = contactFromUser.region2
                    End If
                    If Not contactFromUser.Iscity2Null() Then
                        contactMatched.city2 = contactFromUser.city2
                    End If
                    If Not contactFromUser.Isa_address2Null() Then
                        contactMatched.a_address2 = contactFromUser.a_address2
                    End If
                    needSave = True
                End If

                ' The phone is copied only into an empty stored phone.
                If Not contactFromUser.IsphoneNull() AndAlso Not String.IsNullOrEmpty(contactFromUser.phone) AndAlso (contactMatched.IsphoneNull() OrElse String.IsNullOrEmpty(contactMatched.phone)) Then
                    contactMatched.phone = contactFromUser.phone
                    needSave = True
                End If

                ' Bank details are copied when the user has any and the stored row has none. The
                ' user's bank_is_structured decides the form: structured copies the six separate
                ' fields, unstructured copies the single bank_requisites text.
                If IsBankRequisitesMissing(contactFromUser) AndAlso Not IsBankRequisitesMissing(contactMatched) Then
                    If contactFromUser.bank_is_structured Then
                        contactMatched.bank_is_structured = True
                        If Not contactFromUser.Isbank_nameNull() Then
                            contactMatched.bank_name = contactFromUser.bank_name
                        End If
                        If Not contactFromUser.Isbank_branch_nameNull() Then
                            contactMatched.bank_branch_name = contactFromUser.bank_branch_name
                        End If
                        If Not contactFromUser.Isbank_bikNull() Then
                            contactMatched.bank_bik = contactFromUser.bank_bik
                        End If
                        If Not contactFromUser.Isbank_korrschetNull() Then
                            contactMatched.bank_korrschet = contactFromUser.bank_korrschet
                        End If
                        If Not contactFromUser.Isbank_licschetNull() Then
                            contactMatched.bank_licschet = contactFromUser.bank_licschet
                        End If
                        If Not contactFromUser.Isbank_schetNull() Then
                            contactMatched.bank_schet = contactFromUser.bank_schet
                        End If
                    Else
                        contactMatched.bank_is_structured = False
                        contactMatched.bank_requisites = contactFromUser.bank_requisites
                    End If
                    needSave = True
                End If
            End If
            ' All accepted changes are written in one Update of the found data set, followed by a
            ' change-log entry tied to ClaimId2.
            If needSave Then
                ContactBO.Update(foundContacts, contactMatched)
                ContactController.AddLogsForDataSet(foundContacts, "Изменена запись ", ClaimId2, Nothing)
            End If
            newContactAnswer = True
        Else
            newContactAnswer = False
        End If
        Return newContactAnswer
    End Function

    ''' <summary>
    ''' Returns True when at least one of post_index, region1, city or a_address is non-empty. It
    ''' returns False only when all four are null or empty; a row with only a city set gives True.
    ''' </summary>
    Private Function IsAddressMissing(contactFromUser As ContactDS.ContactRow) As Boolean
        Return _
            Not ((contactFromUser.Ispost_indexNull() OrElse String.IsNullOrEmpty(contactFromUser.post_index)) AndAlso
                 (contactFromUser.Isregion1Null() OrElse
                  String.IsNullOrEmpty(contactFromUser.region1)) AndAlso
                 (contactFromUser.IscityNull() OrElse String.IsNullOrEmpty(contactFromUser.city)) AndAlso
                 (contactFromUser.Isa_addressNull() OrElse String.IsNullOrEmpty(contactFromUser.a_address)))
    End Function

    ''' <summary>
    ''' Same check as IsAddressMissing, applied to the second-address fields.
    ''' </summary>
    Private Function IsSecondAddressMissing(contactFromUser As ContactDS.ContactRow) As Boolean
        Return _
            Not ((contactFromUser.Ispost_index2Null() OrElse String.IsNullOrEmpty(contactFromUser.post_index2)) AndAlso
                 (contactFromUser.Isregion2Null() OrElse
                  String.IsNullOrEmpty(contactFromUser.region2)) AndAlso
                 (contactFromUser.Iscity2Null() OrElse String.IsNullOrEmpty(contactFromUser.city2)) AndAlso
                 (contactFromUser.Isa_address2Null() OrElse String.IsNullOrEmpty(contactFromUser.a_address2)))
    End Function

    ''' <summary>
    ''' Returns True for an unstructured row whose bank_requisites text is non-empty. Otherwise it
    ''' returns True when any of bank_branch_name, bank_bik, bank_korrschet, bank_licschet or
    ''' bank_schet is non-empty, and, for structured rows only, also when bank_name is.
    ''' </summary>
    Private Function IsBankRequisitesMissing(contactFromUser As ContactDS.ContactRow) As Boolean
        If Not contactFromUser.bank_is_structured Then
            'Признак что вводили реквизиты одной строкой
            If Not (contactFromUser.Isbank_requisitesNull() OrElse String.IsNullOrEmpty(contactFromUser.bank_requisites)) Then
                Return True
            End If
        End If
        Return Not ((Not contactFromUser.bank_is_structured OrElse
                     contactFromUser.Isbank_nameNull() OrElse String.IsNullOrEmpty(contactFromUser.bank_name)) AndAlso
                    (contactFromUser.Isbank_branch_nameNull() OrElse
                     String.IsNullOrEmpty(contactFromUser.bank_branch_name)) AndAlso
                    (contactFromUser.Isbank_bikNull() OrElse String.IsNullOrEmpty(contactFromUser.bank_bik)) AndAlso
                    (contactFromUser.Isbank_korrschetNull() OrElse
                     String.IsNullOrEmpty(contactFromUser.bank_korrschet)) AndAlso
                    (contactFromUser.Isbank_licschetNull() OrElse
                     String.IsNullOrEmpty(contactFromUser.bank_licschet)) AndAlso
                    (contactFromUser.Isbank_schetNull() OrElse String.IsNullOrEmpty(contactFromUser.bank_schet)))
    End Function

    ''' <summary>
    ''' Returns True when passport_id is set, or when any of passport_series, passport_number or
    ''' passport_given is non-empty. Only a row with no id and all three texts empty gives False.
    ''' </summary>
    Private Function IsPassportMissing(contactFromUser As ContactDS.ContactRow) As Boolean
        Return _
            Not (contactFromUser.Ispassport_idNull() AndAlso
                 (contactFromUser.Ispassport_seriesNull() OrElse
                  String.IsNullOrEmpty(contactFromUser.passport_series)) AndAlso
                 (contactFromUser.Ispassport_numberNull() OrElse String.IsNullOrEmpty(contactFromUser.passport_number)) AndAlso
                 (contactFromUser.Ispassport_givenNull() OrElse String.IsNullOrEmpty(contactFromUser.passport_given)))
    End Function

    ''' <summary>
    ''' A claim counts as new only while IsNew is set and it has not yet been submitted.
    ''' </summary>
    Public Function IsNewClaim() As Boolean Implements IExternalCreditor.IsNewClaim
        Return IsNew AndAlso (Not IsSubmitted)
    End Function

    ''' <summary>
    ''' Проверка прав на редактирование требования
    ''' </summary>
    ''' <returns></returns>
    Public Function IsReadOnly() As Boolean Implements IExternalCreditor.IsReadOnly

        ' With no claim row the tab stays editable. Otherwise only enterprise mode can make it
        ' read-only, when the current user lacks the Create operation.
        If _creditorRegistryData.CreditorClaim.Count = 0 Then
            Return False
        Else
            If g_IsEnterprise Then
                Return Not PermissionChecker.
                                IsOperationAvailable(WorkspaceState.CurrentUser, AppCommands.CommonEmployer.Create)
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Переключение на вкладку основные и установка фокуса в поле суммы
    ''' </summary>
    Public Sub SelectNextTab() Implements IExternalCreditor.SelectNextTab
        ' The tab is switched before Select is called, because a control on a hidden tab page
        ' cannot take focus.
        tabMain.SelectedTab = tbpGeneral
        txtClaimSumRub.Select()
    End Sub

    ''' <summary>
    ''' обработчик нажатия на ссылки ЕФРСБ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnEfrsbLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkEfrsbReceivingClaim.LinkClicked, linkEfrsbInclusionClaim.LinkClicked
        ' This permission check also passes _projectGroup. A denied check shows a warning and ends
        ' the click; an exception during the check is only logged and also ends the click.
        Try
            If (g_IsEnterprise AndAlso
                Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch gex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", gex)
            Return
        End Try

        ' A disabled OK button stops the click, so the links do nothing while the form cannot be
        ' saved.
        If Not btnOK.Enabled Then
            Return
        End If

        ' Only a claim with ClaimId2 set proceeds. It is saved first, ContactId is re-read from
        ' the claim row, the message opens for the clicked link, and the form is reloaded
        ' afterwards.
        If ClaimId2 <> Guid.Empty Then
            HandleSave(sender, e)

            ContactId = _creditorRegistryData.CreditorClaim(0)._contact_id

            ' sender identifies which link was clicked; any sender other than
            ' linkEfrsbInclusionClaim passes False.
            OpenEfrsbMessage(sender Is linkEfrsbInclusionClaim)
            HandleFormLoad(sender, e)
        End If
    End Sub

End Class

End Namespace
