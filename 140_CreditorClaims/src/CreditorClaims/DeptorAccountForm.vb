' Edits one bank account row of a debtor inside a DeptorAccountDS that the caller passes in. On
' load the form either creates and adds a new row or copies an existing row into the controls, and
' it sets up the bank picker. Every edit of the bank, account, close date or closed flag re-runs
' validation to enable OK. On OK the handler rejects a duplicate account and bank pair, checks
' permission in enterprise mode, and writes the controls back to the row. It then decides which
' row holds the main, earnest or pledge purpose, asking before taking it from another row. The
' Closing handler deletes a new row unless the dialog ends with OK, so the caller's dataset does
' not keep an abandoned row.
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.UIBase.Lookup
Imports GARTARO.UserPermission
Imports GA = OBVEVO.Analytics.GoogleAnalytics
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Common.CS.AppCommands

Namespace CreditorClaims
Public Class DeptorAccountForm
    ''' <summary>
    ''' Debtor whose accounts are edited; it is written into the row's deptor_id on save.
    ''' </summary>
    Protected _deptorId As Guid = Guid.Empty
    Protected _selectedIndex As Int64 = -1
    Protected _isNewAccount As Boolean
    ''' <summary>
    ''' Caller's dataset; the form adds, edits and on cancel deletes rows in it, and the purpose
    ''' checks on save scan its DeptorAccount table rather than fetching rows again.
    ''' </summary>
    Protected _dataSet As DeptorAccountDS
    Protected _contactIds As List(Of Guid) = New List(Of Guid)
    ''' <summary>
    ''' Row being edited; Nothing from the caller means a new account, and init then replaces it
    ''' with a freshly created row.
    ''' </summary>
    Protected _accountRow As DeptorAccountDS.DeptorAccountRow
    ''' <summary>
    ''' When true, saving a new row also calls DeptorAccountBO.Create; otherwise the new row only
    ''' lives in the dataset.
    ''' </summary>
    Protected _canCreate As Boolean
    Private _valueAccount As String
    Private _oldAccountContactName As String

    ''' <summary>
    ''' Chooses the bank lookup mode in init: true gives a free picker with the filter that leaves
    ''' out existing banks, false preselects and locks the bank given by _contactId.
    ''' </summary>
    Private _showLog As Boolean
    Private _contactId As Guid
    Private _manProcId As Guid
    ''' <summary>
    ''' Set only in enterprise mode and used only by the enterprise permission check on OK.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Runs before init, so it reports the designer caption even when the caption is later
        ' changed for a new account.
        GA.Instance().SendScreen(Me.Text)
    End Sub

    Public Sub New(deptorId As Guid, data As DeptorAccountDS, rowDeptorAccount As DeptorAccountDS.DeptorAccountRow,
                   addon As Boolean, showLog As Boolean, contactId As Guid,
                   Optional manProcId As Guid = Nothing)
        ' Chains to the default constructor so designer setup and the screen hit happen before the
        ' fields are stored.
        Me.New()

        _deptorId = deptorId
        _dataSet = data
        _accountRow = rowDeptorAccount
        _canCreate = addon
        _showLog = showLog
        _contactId = contactId
        ' Stays Guid.Empty when the caller omits manProcId, since Nothing for a Guid is the empty
        ' value.
        _manProcId = manProcId

        If g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Private Sub init(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Centers on the owner, then shifts the dialog 150 pixels right and 20 pixels down.
        CenterToParent()
        Left += 150
        Top += 20

        ' Decided once here; btnOk_Click and the Closing handler both depend on it.
        _isNewAccount = IsNothing(_accountRow)

        If _isNewAccount Then
            Text = "Свойства банковского счёта — Новый счёт"

            _accountRow = DeptorAccountBO.NewDeptorAccountRow(_dataSet)

            ' добавляем newRow в DataSet, так как наш счет является уникальным и основаный на нем
            ' объект binding не сможет найти запись (а соотвественно и ее обновить, если данные в 
            ' DeptorAccount будут иметь значение Null
            _dataSet.DeptorAccount.AddDeptorAccountRow(_accountRow)

            'Проверяем, назначен ли уже основной счет
            Dim accountDS = DeptorAccountBO.GetByDeptorIdAndAccountType(_deptorId, AccountTypeEnum.Main)
            ' если основной счет уже есть, то новый счет по умолчанию без назначения
            If accountDS.DeptorAccount.Count > 0 Then
                ' The main-account check asks DeptorAccountBO by debtor id instead of reading
                ' _dataSet, so rows added to _dataSet but not yet stored may not count here.
                rbtnNotPurposeAccount.Checked = True
            Else
                rbtnPrimaryAccount.Checked = True
            End If

            ' по умолчанию выбирается расчетный вид счета
            cmbAccountType.SelectedText = "Расчетный"

        Else

            ' Existing account: fill the controls from the row; the purpose buttons follow its
            ' account_type.
            loadRow()

        End If

        If (Me._showLog) Then
            ' Free choice of bank, with the filter that leaves out existing banks.
            linkBanks.Init(New LookupSettings("Выбор банка", {LFilters.ContactsBankWithoutExisting}, TypeLookup.Lookup), True)
        Else
            ' Finds the contact with id _contactId among those returned for the debtor id; if none
            ' matches, the picker stays empty and editable.
            Dim cont = ContactBO.GetContactByAccountContactID(_deptorId) _
                                             .Contact.Rows.Cast(Of ContactDS.ContactRow)() _
                                             .FirstOrDefault(Function(el) el.contact_id = Me._contactId)

            If Not cont Is Nothing Then
                linkBanks.Tag = _contactId
                linkBanks.txtText.Text = GetFullNameContact(cont)
                ' Locks the picker to that bank and moves focus to the account number.
                linkBanks.Enabled = False
                txtAccount.Select()
            End If

            lnkEditBank.Enabled = True
            ' In this mode the picker uses the plain bank filter and the edit link is enabled.
            linkBanks.Init(New LookupSettings("Выбор банка", {LFilters.ContactsBank}, TypeLookup.Lookup), True)
        End If

        ' Computes OK's state once for the loaded values, covering the case where no watched
        ' control changed.
        btnOk_Enabled(Me, EventArgs.Empty)
    End Sub

    ' загрузка значений строки счета в поля формы
    Private Sub loadRow()

        ' _valueAccount keeps the account number as loaded.
        _valueAccount = DBCommon.StringDBValue(_accountRow, "account", DBTypeEnum.String)
        txtAccount.Text = _valueAccount

        If Not _accountRow.Isaccount_contact_idNull Then
            ' Resolves the stored bank contact so the picker shows its short or full name and its
            ' Tag holds the contact id that save writes back.
            Dim contact = ContactBO.GetById(DBCommon.GuidDBValue(_accountRow, "account_contact_id"), Nothing).Contact.First
            linkBanks.Tag = contact.contact_id
            _oldAccountContactName = GetFullNameContact(contact)
            linkBanks.txtText.Text = _oldAccountContactName
        End If

        txtClose_date.Text = DBCommon.StringDBValue(_accountRow, "close_date", DBTypeEnum.String)
        chIs_close.Checked = DBCommon.BoolDBValue(_accountRow, "is_close")
        txtNote.Text = DBCommon.StringDBValue(_accountRow, "account_note", DBTypeEnum.String)
        ' SelectedItem matches a list entry; Text is set too so a stored form that is not in the
        ' list still shows.
        cmbAccountType.SelectedItem = DBCommon.StringDBValue(_accountRow, "account_form", DBTypeEnum.String)
        cmbAccountType.Text = DBCommon.StringDBValue(_accountRow, "account_form", DBTypeEnum.String)

        ' Если нет назначения счета, то выбираем без назначения, иначе проверяем по типу
        If _accountRow.Isaccount_typeNull Then
            rbtnNotPurposeAccount.Checked = True
        Else
            ' Each stored purpose maps to one radio button; btnOk_Click reads the buttons back
            ' into account_type.
            Select Case _accountRow.account_type
                Case AccountTypeEnum.Main
                    rbtnPrimaryAccount.Checked = True
                    Exit Select
                Case AccountTypeEnum.Earnest
                    rbtnMakingsAccount.Checked = True
                    Exit Select
                Case AccountTypeEnum.Pledge
                    rbtnMortgageAccount.Checked = True
                    Exit Select
                ' Undefined and any unknown value both show as no purpose.
                Case Else
                    rbtnNotPurposeAccount.Checked = True
            End Select
        End If
    End Sub

    Private Function validation() As Boolean
        ' Checks run in order on one context, and Validated gives the combined result that drives
        ' OK.
        Dim v As ValidationContext = New ValidationContext(tipValidation)

        v.ValidateRequired(linkBanks.txtText, -1, False)
        v.ValidateRequired(txtAccount, -1, False)

        ' A close date is required, and must parse as a date, only while the closed flag is on.
        If chIs_close.Checked Then
            v.ValidateRequired(txtClose_date, -1, False)
            v.ValidateDate(txtClose_date, False)
        Else
            ' Otherwise the date field is reset to white so a mark from an earlier failed check
            ' does not stay.
            txtClose_date.BackColor = Color.White
        End If

        ' The account must be exactly 20 digits: 40702810000000000001 passes, while 19 digits or
        ' any space fails.
        v.ValidateRegEx(txtAccount, "^\d{20}$", "Введенное значение не является Расчетным счётом")

        Return v.Validated
    End Function

    Private Sub btnOk_Enabled(sender As Object, e As EventArgs) Handles linkBanks.TextChanged,
                                                                       txtAccount.TextChanged,
                                                                       txtClose_date.TextChanged,
                                                                       chIs_close.CheckedChanged
        ' Runs on every change of bank, account, close date or closed flag, so OK is clickable
        ' only while validation passes.
        btnOk.Enabled = validation()
    End Sub

    Private Sub txtClose_date_TextChanged(sender As Object, e As EventArgs) Handles txtClose_date.TextChanged
        ' Typing any close date ticks the closed flag and clearing it unticks it; that change
        ' raises CheckedChanged, which re-runs validation.
        If Not txtClose_date.Text.Equals(String.Empty) Then
            Me.chIs_close.Checked = True
        Else
            Me.chIs_close.Checked = False
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        ' The Finally block restores the cursor on every path, including the early Returns.
        Me.Cursor = Cursors.WaitCursor
        Try

            ' DataTable.Select looks for another row with the same account number and bank; the
            ' current row is excluded by deptor_account_id, so re-saving it unchanged is not a
            ' duplicate.
            Dim find = "account='{0}' AND account_contact_id='{1}' AND deptor_account_id <> '{2}'"
            ' The values go into the filter text as typed, inside single quotes.
            Dim filter = String.Format(find, txtAccount.Text, linkBanks.Tag.ToString(), _accountRow.deptor_account_id.ToString())
            Dim records As DataRow() = _dataSet.DeptorAccount.Select(filter)
            If records.Length > 0 Then
                ' Clearing DialogResult means the click does not end the dialog as OK; every
                ' rejected path below does the same.
                DialogResult = DialogResult.None
                Alert.Warning(Me, "Счёт с введенными реквизитами уже существует")
            Else

                ' In enterprise mode the user must be allowed CommonEmployer.Create in the project
                ' group resolved in the constructor.
                If g_IsEnterprise AndAlso
                    Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                               _projectGroup,
                                                               CommonEmployer.Create) Then
                    DialogResult = DialogResult.None
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If

                ' From here the controls are written into the row in memory; storage happens only
                ' on the paths that call UpdateAll or Create.
                SetDbValue(_accountRow, "deptor_id", Util.FormatGuid(_deptorId), DBTypeEnum.Guid)
                SetDbValue(_accountRow, "account", txtAccount.Text, DBTypeEnum.String)
                ' Tag holds the boxed contact Guid set by loadRow, init or linkBanks_Selected.
                SetDbValue(_accountRow, "account_contact_id", Util.FormatGuid(CType(linkBanks.Tag, Guid)), DBTypeEnum.Guid)
                SetDbValue(_accountRow, "bank_fullname", linkBanks.txtText.Text, DBTypeEnum.String)
                SetDbValue(_accountRow, "is_close", chIs_close.Checked.ToString, DBTypeEnum.Boolean)

                SetDbValue(_accountRow, "account_note", txtNote.Text, DBTypeEnum.String)
                ' Stores the chosen list item, or the typed text when nothing is selected,
                ' mirroring how loadRow shows it.
                SetDbValue(_accountRow, "account_form", IIf(cmbAccountType.SelectedItem IsNot Nothing, cmbAccountType.SelectedItem, cmbAccountType.Text), DBTypeEnum.String)

                If chIs_close.Checked Then
                    SetDbValue(_accountRow, "close_date", txtClose_date.Text, DBTypeEnum.String)
                Else
                    ' An open account gets DBNull.Value.ToString as its close date, replacing any
                    ' earlier date.
                    SetDbValue(_accountRow, "close_date", System.DBNull.Value.ToString, DBTypeEnum.String)
                End If

                ' проверяем установку значения по умолчанию для основного счета:
                If rbtnPrimaryAccount.Checked Then
                    ' Only an active row typed Main counts as the current main account; the edited
                    ' row itself is included, so re-saving the main account finds itself.
                    If (From rDeptorAccount As DeptorAccountDS.DeptorAccountRow In _dataSet.DeptorAccount.Rows
                                               Where Not rDeptorAccount.Isis_activeNull AndAlso
                                                   rDeptorAccount.is_active = True AndAlso
                                                   Not rDeptorAccount.Isaccount_typeNull AndAlso
                                                   rDeptorAccount.account_type.Equals(AccountTypeEnum.Main)).Any Then

                        ' First picks one holder if several rows qualify; its bank name is then
                        ' looked up for the prompt.
                        Dim rowPrimary As DeptorAccountDS.DeptorAccountRow = _dataSet.DeptorAccount.Where(Function(r As DeptorAccountDS.DeptorAccountRow) _
                                                                                                                                  Not r.Isis_activeNull AndAlso
                                                                                                                                  r.is_active = True AndAlso
                                                                                                                                  Not r.Isaccount_typeNull AndAlso
                                                                                                                                  r.account_type.Equals(AccountTypeEnum.Main)).First()

                        Dim primaryContactName As String = ContactBO.GetById(rowPrimary.account_contact_id, Nothing).Contact(0).ContactFullName

                        ' Same bank and account number as the edited row: no prompt and no change
                        ' of purposes, the row is just rewritten.
                        If rowPrimary.account_contact_id.Equals(_accountRow.account_contact_id) AndAlso
                           rowPrimary.account.Equals(_accountRow.account) Then
                            'Останавливаться совсем не надо, в этом случае мы обновляем просто для приведения в актуальное состояние
                        Else
                            ' Example: account A at bank X is main and the user saves account B at
                            ' bank Y as main; confirming makes A Undefined and inactive, B Main
                            ' and active, and passes the whole dataset to UpdateAll.
                            If Alert.YesNo(Me, String.Format("Основным счетом должника назначен счет {0} в {1}. {2}" &
                                                              "Вы уверены, что хотите назначить как основной счет {3} в {4}?",
                                                              rowPrimary.account, primaryContactName, Chr(13) & Chr(10),
                                                              txtAccount.Text, linkBanks.txtText.Text)) Then
                                ApplyAccountType(AccountTypeEnum.Main)
                                '==== Здесь же обновляем таблицы депторов
                                DeptorAccountBO.UpdateAll(_dataSet)
                            Else
                                ' Declining leaves the edited fields in the row, but the dialog
                                ' does not end as OK.
                                DialogResult = DialogResult.None
                                Return
                            End If
                        End If
                    Else
                        'Если основной счет ещё не назначен
                        _accountRow.account_type = AccountTypeEnum.Main
                        ' No active main row exists, so this row takes Main directly and becomes
                        ' active.
                        _accountRow.is_active = True
                    End If
                ElseIf rbtnMakingsAccount.Checked Then
                    ' Earnest holders are found by type alone, without the is_active test used for
                    ' Main.
                    If (From rDeptorAccount As DeptorAccountDS.DeptorAccountRow In _dataSet.DeptorAccount.Rows
                                               Where Not rDeptorAccount.Isaccount_typeNull AndAlso
                                                          rDeptorAccount.account_type.Equals(AccountTypeEnum.Earnest)).Any Then

                        Dim rowDeposit As DeptorAccountDS.DeptorAccountRow = _dataSet.DeptorAccount.Where(Function(r As DeptorAccountDS.DeptorAccountRow) _
                                                                                                                                  Not r.Isaccount_typeNull AndAlso
                                                                                                                                  r.account_type.Equals(AccountTypeEnum.Earnest)).First()

                        Dim depositContactName As String = ContactBO.GetById(rowDeposit.account_contact_id, Nothing).Contact(0).ContactFullName

                        ' Same rule as for Main: a holder with this bank and account number needs
                        ' no prompt.
                        If rowDeposit.account_contact_id.Equals(_accountRow.account_contact_id) AndAlso
                           rowDeposit.account.Equals(_accountRow.account) Then
                            'Останавливаться не надо, в этом случае обновляем просто для приведения в актуальное состояние
                        Else
                            If Alert.YesNo(Me, String.Format("Счетом для задатков назначен счет {0} в {1}. {2}" &
                                                              "Вы уверены, что хотите назначить как для задатков счет " &
                                                              " {3} в {4}?",
                                                              rowDeposit.account, depositContactName, Chr(13) & Chr(10),
                                                              txtAccount.Text, linkBanks.txtText.Text)) Then
                                ' ApplyAccountType removes Earnest from the previous holder and
                                ' marks this row Earnest and inactive; the old row keeps its
                                ' is_active value.
                                ApplyAccountType(AccountTypeEnum.Earnest)
                                '===Здесь же обновляем таблицы депторов
                                DeptorAccountBO.UpdateAll(_dataSet)
                            Else
                                DialogResult = DialogResult.None
                                Return
                            End If
                        End If
                    Else
                        'Если счет задатка еще не назначен
                        _accountRow.account_type = AccountTypeEnum.Earnest
                        ' This form sets is_active to True only for a main row.
                        _accountRow.is_active = False
                    End If
                ElseIf rbtnMortgageAccount.Checked Then
                    ' Pledge holders, like earnest ones, are found by type alone.
                    If (From rDeptorAccount As DeptorAccountDS.DeptorAccountRow In _dataSet.DeptorAccount.Rows
                                                Where Not rDeptorAccount.Isaccount_typeNull AndAlso
                                                           rDeptorAccount.account_type.Equals(AccountTypeEnum.Pledge)).Any Then

                        Dim rowMortgage As DeptorAccountDS.DeptorAccountRow = _dataSet.DeptorAccount.Where(Function(r As DeptorAccountDS.DeptorAccountRow) _
                                                                                                                                      Not r.Isaccount_typeNull AndAlso
                                                                                                                                      r.account_type.Equals(AccountTypeEnum.Pledge)).First()

                        Dim mortgageContactName As String = ContactBO.GetById(rowMortgage.account_contact_id, Nothing).Contact(0).ContactFullName

                        If rowMortgage.account_contact_id.Equals(_accountRow.account_contact_id) AndAlso
                          rowMortgage.account.Equals(_accountRow.account) Then
                            'Останавливаться не надо, в этом случае обновляем просто для приведения в актуальное состояние
                        Else
                            If Alert.YesNo(Me, String.Format("Залоговым счетом должника назначен счет {0} в {1}. {2}" &
                                                             "Вы уверены, что хотите назначить как залоговый счет {3} в {4}?",
                                                             rowMortgage.account, mortgageContactName, Chr(13) & Chr(10),
                                                             txtAccount.Text, linkBanks.txtText.Text)) Then
                                ' Same flow as for earnest: the previous pledge row becomes
                                ' Undefined, and this row becomes Pledge and inactive.
                                ApplyAccountType(AccountTypeEnum.Pledge)
                                '===Здесь же обновляем таблицы депторов
                                DeptorAccountBO.UpdateAll(_dataSet)
                            Else
                                DialogResult = DialogResult.None
                                Return
                            End If
                        End If
                    Else
                        'Если залоговый счет еще не назначен
                        _accountRow.account_type = AccountTypeEnum.Pledge
                        _accountRow.is_active = False
                    End If
                Else
                    ' No purpose chosen: the row becomes Undefined and inactive, and no other row
                    ' changes.
                    _accountRow.account_type = AccountTypeEnum.Undefined
                    _accountRow.is_active = False
                End If

                ' если добавляем новую строку, то добавляем ее в БД
                If _canCreate AndAlso _isNewAccount Then
                    ' Runs only for a new row and only when the caller allowed creation; otherwise
                    ' the new row stays in the dataset for the caller to store.
                    DeptorAccountBO.Create(_dataSet, Nothing)
                End If

                ' Sends an analytics event only for a row typed neither Main nor Undefined; the
                ' label names earnest or pledge.
                If Not (_accountRow.account_type = AccountTypeEnum.Main) And _accountRow.account_type <> AccountTypeEnum.Undefined Then
                    Dim analytics = New GA()
                    Dim _action As String = "Регистрация банковского счета"
                    Dim _label As String = String.Empty
                    If _accountRow.account_type = AccountTypeEnum.Earnest Then
                        _label = "Счет для задатков"
                    ElseIf _accountRow.account_type = AccountTypeEnum.Pledge Then
                        _label = "Залоговый счет"
                    End If
                    analytics.SendAction(_action, "Click", _label)
                End If

            End If

        Catch ex As Exception
            ' An exception from lookups, the filter or storage is shown, and the dialog does not
            ' end as OK.
            Alert.ShowErrorBox(ex)
            DialogResult = DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Makes this row the only live holder of the given purpose. For example, if A is Main and
    ''' active and B gets Main, A becomes Undefined and inactive, and B becomes Main and active. A
    ''' previous earnest or pledge row loses its type but keeps its is_active flag.
    ''' </summary>
    Public Sub ApplyAccountType(ByVal account_type As Integer)
        For Each acc As DeptorAccountDS.DeptorAccountRow In _dataSet.DeptorAccount
            ' Deleted rows are skipped because reading their fields throws, and the edited row is
            ' skipped because its type is set after the loop.
            If acc.RowState <> DataRowState.Deleted AndAlso acc IsNot _accountRow Then

                If Not acc.Isaccount_typeNull AndAlso acc.account_type = AccountTypeEnum.Main AndAlso account_type = AccountTypeEnum.Main Then

                    acc.account_type = AccountTypeEnum.Undefined
                    acc.is_active = False

                ElseIf Not acc.Isaccount_typeNull AndAlso acc.account_type = AccountTypeEnum.Earnest AndAlso account_type = AccountTypeEnum.Earnest OrElse
                    (Not acc.Isaccount_typeNull AndAlso acc.account_type = AccountTypeEnum.Pledge AndAlso account_type = AccountTypeEnum.Pledge) Then

                    acc.account_type = AccountTypeEnum.Undefined
                End If
            End If
        Next

        ' The is_active flag follows the new type: True only for Main.
        If account_type = AccountTypeEnum.Main Then
            _accountRow.is_active = True
        Else
            _accountRow.is_active = False
        End If

        _accountRow.account_type = account_type
    End Sub

    Private Sub linkBanks_Selected(ctrl As OBVEVO.UIBase.UCObjectPicker, row As DataRow) Handles linkBanks.Selected
        ' The picker hands back a contact row; the name shown and the Tag id are what validation
        ' and save use.
        Dim rowContact = CType(row, ContactDS.ContactRow)

        linkBanks.txtText.Text = GetFullNameContact(rowContact)
        linkBanks.Tag = DirectCast(rowContact.contact_id, Object)
    End Sub

    Private Sub EditContact_Click(sender As Object, e As EventArgs) Handles lnkEditBank.Click
        ' Opens the contact editor only once a bank has been chosen.
        If Not linkBanks.Tag Is Nothing Then
            Dim wnd = New ContactEditForm(CType(linkBanks.Tag, Guid), Guid.Empty, False, False)
            wnd.ShowDialog(Me)
        End If
    End Sub

    Private Sub FormDeptorAccount_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' A new row was added to the caller's dataset in init; unless the dialog ends OK it is
        ' deleted here, and for a row still in the Added state Delete removes it from the table
        ' outright.
        If _isNewAccount AndAlso DialogResult <> DialogResult.OK Then

            _accountRow.Delete()

        End If
    End Sub

    Private Function GetFullNameContact(contact As ContactDS.ContactRow) As String
        Dim name As String
        ' Prefers the short name and falls back to the full name when the short name is null or
        ' empty.
        If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
            name = contact.ContactFullName
        Else
            name = contact.shortname
        End If
        Return name
    End Function
End Class
End Namespace
