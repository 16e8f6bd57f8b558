' Lets a user enter up to ten bank accounts for a debtor and saves each filled row as a new
' account record. The Guid constructor loads the procedure's manager row to find the debtor and
' binds the five parallel control arrays, so index i always means the same row on screen. Every
' edit passes through linkBankArr_Changed, which syncs the close checkboxes, shows delete buttons
' and enables OK only when all filled rows validate. OnOkClick then saves each row, skipping
' duplicates, and opens the debtor form on its accounts tab.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup

Namespace CreditorClaims
Public Class DebtorAccountForm

#Region "Field"

    ''' <summary>
    ''' строка, редактируемая на форме
    ''' </summary>
    ''' <remarks></remarks>
    Protected _currentAccountRow As DeptorAccountDS.DeptorAccountRow

    ''' <summary>
    ''' Идентификатор формы "процедура банкротства"
    ''' </summary>
    ''' <remarks></remarks>
    Protected _procedureId As Guid = Guid.Empty
    ''' <summary>
    ''' Идентификатор должника
    ''' </summary>
    ''' <remarks></remarks>
    Protected _debtorId As Guid = Guid.Empty
    ''' <summary>
    ''' These five arrays are filled in the same 1..10 order, so element i of each belongs to screen
    ''' row i; every handler depends on that alignment.
    ''' </summary>
    Private linkBankArr As UCObjectPicker()
    Private txtAccountArr As TextBox()
    Private txtCloseDateArr As TextBox()
    Private chbIsCloseArr As CheckBox()
    Private btnDeleteArr As Button()
    ''' <summary>
    ''' Возвращает или задает управляющего по заявке
    ''' </summary>
    Private _manager As ManagerProcedureDS.ManagerProcedureRow
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sends a screen hit named after the form caption set by InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' The form must be created through this constructor, because Load and every handler index the
    ''' control arrays built here.
    ''' </summary>
    Public Sub New(ByVal procedureId As Guid)
        Me.New()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        _procedureId = procedureId
        ' Takes the first manager row of the procedure; the debtor id, manager id and procedure id
        ' used later all come from it.
        _manager = BO.ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure.Item(0)
        _debtorId = _manager.deptor_id

        btnDeleteArr = New Button() {btnDelete1, btnDelete2, btnDelete3, btnDelete4, btnDelete5, btnDelete6, btnDelete7, btnDelete8, btnDelete9, btnDelete10}
        linkBankArr = New UCObjectPicker() {linkBank1, linkBank2, linkBank3, linkBank4, linkBank5, linkBank6, linkBank7, linkBank8, linkBank9, linkBank10}
        txtAccountArr = New TextBox() {txtAccount1, txtAccount2, txtAccount3, txtAccount4, txtAccount5, txtAccount6, txtAccount7, txtAccount8, txtAccount9, txtAccount10}
        txtCloseDateArr = New TextBox() {txtCloseDate1, txtCloseDate2, txtCloseDate3, txtCloseDate4, txtCloseDate5, txtCloseDate6, txtCloseDate7, txtCloseDate8, txtCloseDate9, txtCloseDate10}
        chbIsCloseArr = New CheckBox() {chbIsClose1, chbIsClose2, chbIsClose3, chbIsClose4, chbIsClose5, chbIsClose6, chbIsClose7, chbIsClose8, chbIsClose9, chbIsClose10}
    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' Вывод ссылок
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormMailAccount_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Puts focus on the first bank picker when the form opens.
        linkBankArr(0).Select()

        For i As Integer = 0 To btnDeleteArr.Length - 1
            btnDeleteArr(i).BackgroundImage = IconList.GetImage("TDelete.png")
        Next

        ' Тип ссылки на ссылочный объект
        For i As Integer = 0 To linkBankArr.Length - 1
            ' Each picker opens a bank lookup filtered to bank contacts.
            linkBankArr(i).Init(New LookupSettings("Выбор банка", New LookupFilter() {LFilters.ContactsBank}, TypeLookup.Lookup), True)
        Next

        ' Runs the shared change handler once so the close checkboxes start disabled and the
        ' delete buttons hidden for the empty rows.
        linkBankArr_Changed(Me, EventArgs.Empty)

        ' Set after the handler call, because the handler leaves OK unchanged when no row is
        ' filled.
        btnOk.Enabled = False
    End Sub
    ''' <summary>
    ''' Сохраняет счет должника
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Cursor = Cursors.WaitCursor

        ' Rows whose bank text is empty are skipped; an account number without a bank is never
        ' saved.
        For i As Integer = 0 To linkBankArr.Length - 1
            If Not String.IsNullOrEmpty(linkBankArr(i).txtText.Text) Then
                Try
                    ' The debtor's accounts are reloaded for each row, so accounts saved in
                    ' earlier iterations take part in the duplicate check and the is_active
                    ' decision below.
                    Dim ds As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorId(_debtorId)
                    ' The new row is added to the set before the check, and the filter excludes
                    ' its own id so it cannot match itself.
                    _currentAccountRow = BO.DeptorAccountBO.NewDeptorAccountRow(ds)
                    ds.DeptorAccount.AddDeptorAccountRow(_currentAccountRow)

                    ' Сверяем счет с уже добавленными
                    Dim filter As String = "account='{0}' AND account_contact_id='{1}' AND deptor_account_id <> '{2}'"
                    ' Single quotes in the account are doubled for the DataTable filter syntax, so
                    ' an account typed as 12'3 becomes 12''3 in the expression.
                    Dim newFilter As String = String.Format(filter, txtAccountArr(i).Text.Replace("'", "''"), linkBankArr(i).Tag.ToString(), _currentAccountRow.deptor_account_id.ToString())
                    Dim foundRows() As DataRow = ds.DeptorAccount.Select(newFilter)

                    ' Any existing row with the same account and bank makes this row skip saving
                    ' after the warning, and the loop moves to the next row.
                    If foundRows.Length > 0 Then
                        Alert.Warning(Me, "Счет " & txtAccountArr(i).Text & " в банке " & linkBankArr(i).txtText.Text & " уже существует, будет создан один счет")
                        Continue For
                    End If

                    DBCommon.SetDbValue(_currentAccountRow, "deptor_id", Util.FormatGuid(_debtorId), DBCommon.DBTypeEnum.Guid)
                    DBCommon.SetDbValue(_currentAccountRow, "account", txtAccountArr(i).Text, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(_currentAccountRow, "account_contact_id", Util.FormatGuid(DirectCast(linkBankArr(i).Tag, Guid)), DBCommon.DBTypeEnum.Guid)
                    DBCommon.SetDbValue(_currentAccountRow, "bank_fullname", linkBankArr(i).txtText.Text, DBCommon.DBTypeEnum.String)
                    ' The checkbox state is passed as the text True or False and converted to a
                    ' boolean column.
                    DBCommon.SetDbValue(_currentAccountRow, "is_close", chbIsCloseArr(i).Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
                    DBCommon.SetDbValue(_currentAccountRow, "account_type", "0", DBCommon.DBTypeEnum.Integer)
                    ' A close date is stored only when the checkbox is ticked, and the handler
                    ' ticks it only when the date text is not empty.
                    If chbIsCloseArr(i).Checked Then
                        DBCommon.SetDbValue(_currentAccountRow, "close_date", txtCloseDateArr(i).Text, DBCommon.DBTypeEnum.DateTime)
                    Else
                        DBCommon.SetDbValue(_currentAccountRow, "close_date", DBNull.Value.ToString, DBCommon.DBTypeEnum.DateTime)
                    End If

                    'апдейтим поля is_active
                    Dim accounts = ds.DeptorAccount.Rows.Cast(Of DeptorAccountDS.DeptorAccountRow)()

                    ' Looks at every row in the set, including the new one, and treats a null
                    ' is_active as inactive. The first account of a debtor with no active account
                    ' becomes active; later ones are saved inactive.
                    If accounts.Any(Function(acc) Not acc.Isis_activeNull AndAlso acc.is_active) Then
                        _currentAccountRow.is_active = False
                    Else
                        _currentAccountRow.is_active = True
                    End If


                    ' Writes the whole data set, which now holds the new row.
                    BO.DeptorAccountBO.Create(ds, Nothing)

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                    ' Resetting the result to None keeps the debtor form below from opening after
                    ' a failed row; the cursor is restored in Finally for each row.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        Next

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            ' After a save that did not fail, opens the debtor card on its accounts tab so the new
            ' accounts can be seen.
            Dim openDebtorForm As New DebtorForm(_manager.manager_id, _debtorId, _manager.procedure_id)
            openDebtorForm.tabProps.SelectedTab = openDebtorForm.tabAccount
            openDebtorForm.ShowDialog(Me)

        End If
    End Sub
    ''' <summary>
    ''' Убирает значение в контролах
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete1.Click, btnDelete10.Click,
                                                                                         btnDelete2.Click, btnDelete3.Click, btnDelete4.Click, btnDelete5.Click,
                                                                                         btnDelete6.Click, btnDelete7.Click, btnDelete8.Click,
                                                                                         btnDelete9.Click
        ' Each delete button's Tag must hold its zero-based row index as a value CInt can convert,
        ' because it picks the row in all the arrays.
        Dim btn As Button = DirectCast(sender, Button)

        txtCloseDateArr(CInt(btn.Tag)).Text = String.Empty
        linkBankArr(CInt(btn.Tag)).txtText.Text = String.Empty
        txtAccountArr(CInt(btn.Tag)).Text = String.Empty

        ' Resets the highlight that validation may have left on the cleared fields.
        linkBankArr(CInt(btn.Tag)).txtText.BackColor = Color.White
        txtAccountArr(CInt(btn.Tag)).BackColor = Color.White

        txtAccountArr(CInt(btn.Tag)).Select()
    End Sub
    ''' <summary>
    ''' Проверка значений
    ''' </summary>
    ''' <param name="txtObjText">Проверяемый банк</param>
    ''' <param name="txtAccount"> Проверяемый счет</param>
    ''' <param name="txtDate"> Проверяемая дата</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidate(ByVal txtObjText As TextBox, ByVal txtAccount As TextBox, ByVal txtDate As TextBox) As Boolean
        ' The context collects every check's result and shows tips through the form's validation
        ' tooltip.
        Dim vc As New Validation.ValidationContext(tipValidation)
        vc.ValidateRequired(txtObjText, -1, False)
        vc.ValidateRequired(txtAccount, -1, False)
        ' The account must be exactly twenty digits: 40702810000000000001 passes, while a
        ' nineteen-digit value or one with spaces fails.
        vc.ValidateRegEx(txtAccount, "^\d{20}$", "Введенное значение не является Расчетным счетом")
        ' The date is optional, so an empty close date still validates.
        vc.ValidateDate(txtDate, False)

        Return vc.Validated
    End Function
    ''' <summary>
    ''' Проверяет ссылку на банк
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub linkBankArr_Changed(sender As System.Object, e As System.EventArgs) Handles linkBank1.TextChanged, linkBank2.TextChanged, linkBank3.TextChanged, linkBank4.TextChanged, linkBank5.TextChanged, linkBank6.TextChanged, linkBank7.TextChanged, linkBank8.TextChanged, linkBank9.TextChanged, linkBank10.TextChanged, txtCloseDate9.TextChanged, txtCloseDate8.TextChanged, txtCloseDate7.TextChanged, txtCloseDate6.TextChanged, txtCloseDate5.TextChanged, txtCloseDate4.TextChanged, txtCloseDate3.TextChanged, txtCloseDate2.TextChanged, txtCloseDate10.TextChanged, txtCloseDate1.TextChanged, txtAccount9.TextChanged, txtAccount8.TextChanged, txtAccount7.TextChanged, txtAccount6.TextChanged, txtAccount5.TextChanged, txtAccount4.TextChanged, txtAccount3.TextChanged, txtAccount2.TextChanged, txtAccount10.TextChanged, txtAccount1.TextChanged, chbIsClose1.CheckedChanged, chbIsClose2.CheckedChanged, chbIsClose3.CheckedChanged, chbIsClose4.CheckedChanged, chbIsClose5.CheckedChanged, chbIsClose6.CheckedChanged, chbIsClose7.CheckedChanged, chbIsClose8.CheckedChanged, chbIsClose9.CheckedChanged, chbIsClose10.CheckedChanged

        ' The close checkbox follows the date text alone: a non-empty date ticks and enables it,
        ' an empty one clears and disables it. Setting Checked here raises CheckedChanged and
        ' reenters this handler only when the value changes, so the second pass finds nothing to
        ' change.
        For i As Integer = 0 To chbIsCloseArr.Length - 1
            If txtCloseDateArr(i).Text = String.Empty Then
                chbIsCloseArr(i).Enabled = False
                chbIsCloseArr(i).Checked = False
            Else
                chbIsCloseArr(i).Enabled = True
                chbIsCloseArr(i).Checked = True
            End If
        Next

        Dim anyFilled As Boolean = False
        Dim allValid As Boolean = True
        For i As Integer = 0 To linkBankArr.Length - 1
            Dim objPicker = linkBankArr(i)
            Dim textBox = txtAccountArr(i)

            ' A row with both bank and account empty counts as unused: it loses its highlight,
            ' hides its delete button and is not validated.
            If String.IsNullOrEmpty(objPicker.txtText.Text) AndAlso String.IsNullOrEmpty(textBox.Text) Then
                objPicker.txtText.BackColor = Color.White
                textBox.BackColor = Color.White
                btnDeleteArr(i).Visible = False
            Else
                anyFilled = True
                ' IsValidate is called before AndAlso so every filled row is still checked and
                ' highlighted after an earlier row fails.
                allValid = IsValidate(objPicker.txtText, textBox, txtCloseDateArr(i)) AndAlso allValid
                btnDeleteArr(i).Visible = True
            End If

        Next

        ' With three rows filled and the second invalid, OK is disabled; when no row is filled, OK
        ' keeps its previous state.
        If anyFilled Then
            btnOk.Enabled = allValid
        End If
    End Sub
    ''' <summary>
    ''' Проверка какую именно ссылку выбрали
    ''' </summary>
    Protected Sub OnBankSelected(ByVal sender As Object, ByVal ci As DataRow) Handles linkBank1.Selected, linkBank2.Selected, linkBank3.Selected, linkBank4.Selected, linkBank5.Selected, linkBank6.Selected, linkBank7.Selected, linkBank8.Selected, linkBank9.Selected, linkBank10.Selected

        ' The selected row must be a contact row; it is cast without a type check.
        Dim contact As ContactDS.ContactRow = DirectCast(ci, ContactDS.ContactRow)
        Dim objCick As UCObjectPicker = DirectCast(sender, UCObjectPicker)

        For i As Integer = 0 To linkBankArr.Length - 1
            ' Finds the picker that raised the event by reference, since all ten pickers share
            ' this handler.
            If linkBankArr(i) Is objCick Then
                ' A new bank choice clears that row's close date, which in turn clears its close
                ' checkbox.
                txtCloseDateArr(i).Text = String.Empty
                linkBankArr(i).txtText.Text = contact.lastname

                ' OnOkClick reads this Tag back as the bank's Guid and compares it in the
                ' duplicate filter.
                linkBankArr(i).Tag = contact.contact_id
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
