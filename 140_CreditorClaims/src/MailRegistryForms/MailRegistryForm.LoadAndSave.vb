' Loads, validates and saves an outgoing-mail registry in the registry form. On load, the registry
' row and its mail rows are fetched by process id and registry id. Each mail row gets a numeric
' copy of its number, and the grid, combos, shipping points, totals, transaction link and buttons
' are filled from the shared _currentRegistryRow. Deleting rows, creating a posting transaction,
' printing and saving are each gated by a permission check in enterprise mode. Saving runs
' ValidateInput first; SaveRegistry then copies form fields into the row, writes the registry and
' mail rows, and pushes pending removals to the postal service batch.
#Region " Imports "

Imports log4net
Imports OBVEVO.Analytics.RussianPost.Models
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports GARTARO.Common.CS
Imports OBVEVO.Common.Validation
Imports GARTARO.Domain
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports GARTARO.Data.CS.AccountTransaction.Models
Imports GARTARO.Data.CS.Mails.Models
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports GARTARO.UserPermission
Imports GALRIRIX.PrintEnvelopeAPI
Imports CreditorClaims
Imports Accounting

#End Region

Namespace MailRegistryForms

    Partial Public Class MailRegistryForm
        Inherits Form

#Region "Variables"

#End Region

#Region "root"

        ''' <summary>
        ''' Every later step reads _currentRegistryRow, so it is taken from row 0 of the fetched
        ''' registry before anything else runs. GetById must therefore return at least one registry
        ''' row, or indexing row 0 throws.
        ''' </summary>
        Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Text = "Реестр исходящей корреспонденции"

            _registryDataSet = MailRegistryBO.GetById(_manprocId, _registryId)

            _mailOutDataSet = MailOutBO.GetMailByMailRegistryID(_manprocId, _registryId)

            _currentRegistryRow = _registryDataSet.MailRegistry(0)

            ' Each row's text mail_number is parsed into _mail_no with StringUtil.CastStrToLong
            ' before the grid is loaded from these rows.
            For Each r As MailOutDS.MailOutRow In _mailOutDataSet.MailOut
                r._mail_no = StringUtil.CastStrToLong(r.mail_number)
            Next

            LoadMailOutGrid()

            RefreshShippingLabels()

            cmbNoReturn.DataSource = New BindingSource(NoReturnTypes, Nothing)

            cmbNoReturn.SelectedValue = CType(_currentRegistryRow.no_return, PostalMailHelper.ReturnOption)

            txtNoReturnReadonly.Text = cmbNoReturn.Text

            FillMailTypes()

            BindRegistryRow(_currentRegistryRow)

            ' Установка иконки
            Try
                ' A missing or unloadable icon is swallowed, and the form still opens without it.
                pbNoReturn.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                ' Не критично
            End Try

            DataGridView1.Sort(DataGridView1.Columns("mail_number"), ComponentModel.ListSortDirection.Ascending)

            ' An empty grid gets no current cell; only a non-empty grid is moved to its first
            ' displayed cell.
            If DataGridView1.Rows.Count > 0 Then
                DataGridView1.CurrentCell = DataGridView1.FirstDisplayedCell
            End If

            LoadShippingPoints()

            ' Восстановление сохраненых значений
            txtRegistryNumber.Text = _currentRegistryRow.registry_number
            txtDocumentName.Text = _currentRegistryRow.registry_name

            ' A registry with no saved send date shows today's date. Because OnSendDateLeave
            ' handles TextChanged and the row is already set, assigning this text also writes the
            ' date into send_date.
            If _currentRegistryRow.Issend_dateNull Then
                mtbSendDate.Text = DateTime.Now.ToShortDateString()
            Else
                mtbSendDate.Text = _currentRegistryRow.send_date.ToShortDateString()
            End If

            txtNotes.Text = _currentRegistryRow.notes

            UpdateTotals()

            RefreshTransactionLink()

            UpdateButtonStates()

            ' The notice-type and no-return views are only refreshed for the selected mail type
            ' while the registry has no russian_post_id, that is, while it has not been sent to
            ' the postal service.
            If _currentRegistryRow.Isrussian_post_idNull OrElse String.IsNullOrEmpty(_currentRegistryRow.russian_post_id) Then
                Dim mailType As PostalMailHelper.MailCategory = GetSelectedMailType()
                UpdateNoticeTypeView(mailType)
                UpdateNoReturnView(mailType)
            End If
        End Sub

        ''' <summary>
        ''' True only when russian_post_batch_name is both non-null and non-empty; a null and an
        ''' empty string are treated alike.
        ''' </summary>
        Private Function hasPostBatchName() As Boolean
            If _currentRegistryRow.Isrussian_post_batch_nameNull Then
                Return False
            Else
                If Not String.IsNullOrEmpty(_currentRegistryRow.russian_post_batch_name) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Fills cbOps in one of three ways. If a postal batch already exists, a single point is
        ''' built from the stored postoffice code and address, and the combo is locked. If tokens
        ''' are available, the list comes from the service, and the entry whose address equals the
        ''' saved setting is preselected. Otherwise a single placeholder carries a hint.
        ''' indexAfterLoad stays -1 when nothing matched, and then the combo keeps its default
        ''' selection.
        ''' </summary>
        Private Sub LoadShippingPoints()
            _shippingPoints = New List(Of UserShippingPoint)

            Dim placeholderRps = New UserShippingPoint()

            Dim indexAfterLoad = -1
            If hasPostBatchName() Then
                cbOps.Enabled = False
                If Not _currentRegistryRow.Ispostoffice_codeNull Then
                    placeholderRps.OperatorPostCode = _currentRegistryRow.postoffice_code
                End If

                If Not _currentRegistryRow.Ispostoffice_addressNull Then
                    placeholderRps.OperatorPostAddress = _currentRegistryRow.postoffice_address
                End If

                _shippingPoints.Add(placeholderRps)
            ElseIf RussianPostHelper.HasTokens() Then
                Try
                    ' If this call throws, _shippingPoints keeps the empty list created above, so
                    ' cbOps is bound to no items and is disabled.
                    _shippingPoints = RussianPostBatchService.GetShippingPoints()

                    ' An empty list from the service becomes one placeholder with an empty code.
                    ' Fetching postal numbers and choosing a point are both disabled.
                    If _shippingPoints.Count = 0 Then
                        Alert.Warning(Nothing, "Не найдены доступные для выбора отделения отправки. Пожалуйста, проверьте список отделений в Личном Кабинете на сайте Почты России  https://otpravka.pochta.ru/")
                        placeholderRps.OperatorPostCode = ""
                        placeholderRps.OperatorPostAddress = "Список отделений для отправки пуст"
                        _shippingPoints.Add(placeholderRps)
                        btnGetPostalNumbers.Enabled = False
                        cbOps.Enabled = False
                    Else
                        indexAfterLoad = _shippingPoints.FindIndex(
                            Function(opt As UserShippingPoint) opt.OperatorPostAddress =
                                                                Settings.Instance.AMailRegistryShippingPoint)
                    End If

                Catch ex As Exception
                    _logger.ErrorFormat("Ошибка при получении списка приёма отправлений: {0}", ex)

                    cbOps.Enabled = False
                End Try
            Else
                placeholderRps.OperatorPostCode = ""
                placeholderRps.OperatorPostAddress =
                    "Для получения списка отделений для отправки необходимо указать учётные данные"

                _shippingPoints.Add(placeholderRps)
            End If

            ' ValueMember is OperatorPostCode, so cbOps.SelectedValue yields the post code that
            ' SyncPostBatch sends along with the selected address.
            cbOps.DataSource = _shippingPoints
            cbOps.ValueMember = NameOf(UserShippingPoint.OperatorPostCode)
            cbOps.DisplayMember = NameOf(UserShippingPoint.ReadableName)

            If indexAfterLoad <> -1 Then
                cbOps.SelectedIndex = indexAfterLoad
            End If
        End Sub

        ''' <summary>
        ''' Обновление информации о количстве адресатов
        ''' </summary>
        Private Sub UpdateTotals()
            ' Counts every row not marked Deleted, so rows removed in this session stop counting
            ' before the save.
            Dim recipientsCount As Integer =
                    (From row As MailOutDS.MailOutRow In _mailOutDataSet.MailOut
                     Where row.RowState <> DataRowState.Deleted).Count()

            ' Picks the Russian plural form from the last digit: 1 (but not 11) gives "адресат", 2 to 4 give
            ' "адресата", everything else gives "адресатов". Example: 3 gives "3 адресата", 7
            ' gives "7 адресатов".
            Select Case recipientsCount Mod 10
                Case 1
                    ' Numbers ending in 11 end in 1 but take the plural form: 11 gives "11
                    ' адресатов", while 21 gives "21 адресат".
                    If recipientsCount Mod 100 = 11 Then
                        lblRecipientsCount.Text = recipientsCount.ToString & " адресатов"
                    Else
                        lblRecipientsCount.Text = recipientsCount.ToString & " адресат"
                    End If
                Case 2 To 4
                    ' Teens are excluded here too: 112 gives "112 адресатов", while 22 gives "22
                    ' адресата".
                    If recipientsCount Mod 100 > 10 AndAlso recipientsCount Mod 100 < 20 Then
                        lblRecipientsCount.Text = recipientsCount.ToString & " адресатов"
                    Else
                        lblRecipientsCount.Text = recipientsCount.ToString & " адресата"
                    End If
                Case Else
                    lblRecipientsCount.Text = recipientsCount.ToString & " адресатов"
            End Select

            ' Weight, in grams, and declared value are summed over NotDeletedIncludedMail, not
            ' over every non-deleted row used for the count above.
            Dim totalWeitght As Integer = NotDeletedIncludedMail.Sum(Function(mailOutRow) mailOutRow.mail_weight)
            lblTotalWeight.Text = totalWeitght.ToString & " г"

            Dim declaredValue As Decimal = NotDeletedIncludedMail.Sum(Function(mailOutRow) mailOutRow.mail_description_summ)
            lblDeclaredValue.Text = StringUtils.FormatCurrency(declaredValue)
        End Sub

        ''' <summary>
        ''' Shows column index 2 of the underlying DataView row. A database null is shown as an
        ''' empty string, because CStr on DBNull would throw.
        ''' </summary>
        Private Sub FormatRegistryGridRow(ByVal sender As Object, ByVal e As CellFormatEventArgs)
            Dim view As DataView = DirectCast(e.Source.List, DataView)
            If view(e.Row).Row.IsNull(2) Then
                e.Text = ""
                Return
            End If
            e.Text = CStr(view(e.Row)(2))
        End Sub

        ''' <summary>
        ''' Delete needs more than one active row, so the last remaining row cannot be removed. Edit
        ''' also needs the registry to have no russian_post_id. Example: with one row and no post
        ''' id, delete is disabled while edit and print are enabled.
        ''' </summary>
        Private Sub UpdateButtonStates()
            Dim activeCount As Integer = 0
            For Each row As MailOutDS.MailOutRow In _mailOutDataSet.MailOut
                If row.RowState <> DataRowState.Deleted Then
                    activeCount += 1
                End If
            Next

            btnDeleteMailOut.Enabled = activeCount > 1
            btnEditMailOut.Enabled = activeCount > 0 AndAlso String.IsNullOrEmpty(_currentRegistryRow.russian_post_id)
            btnPrintRegistry.Enabled = activeCount > 0
        End Sub

        ''' <summary>
        ''' Validation runs first, and on failure DialogResult None keeps the form open. With no
        ''' transaction yet, an Update permission check runs and a new posting transaction dataset
        ''' is built from the registry row; an exception during the check is only logged, and
        ''' creation proceeds. With an existing transaction, its id is passed so the editor opens
        ''' that one instead.
        ''' </summary>
        Private Sub OnPostTransactionLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkPostTransaction.LinkClicked
            If Not ValidateInput() Then
                DialogResult = DialogResult.None
                Return
            End If

            Dim oldTranID As Guid = Guid.Empty
            Dim accountDs As AccountDS = Nothing
            If _currentRegistryRow.Istransaction_idNull OrElse _currentRegistryRow.transaction_id = Guid.Empty Then
                Try
                    If Common.g_IsEnterprise AndAlso
                       Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                  _projectGroup,
                                                                  AppCommands.CommonEmployer.Update) Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())

                        Return
                    End If
                Catch ex As Exception
                    _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                End Try
                accountDs = TransactionHelper.CreateMailPostingTransaction(_currentRegistryRow)
            Else
                oldTranID = _currentRegistryRow.transaction_id
            End If

            Dim requestModel As AccountTransactionModel =
                    TransactionHelper.EditAccountTransaction(_manprocId, accountDs, oldTranID, Nothing, Nothing, Nothing,
                                                             False, False, Nothing, Me)

            ' A Nothing result leaves the row and the link unchanged.
            If Not requestModel Is Nothing Then
                If _currentRegistryRow.Istransaction_idNull OrElse _currentRegistryRow.transaction_id = Guid.Empty Then
                    ' A fresh copy of the registry is fetched so that only the new transaction id
                    ' is written to the database now, without the form's other pending edits to
                    ' _currentRegistryRow.
                    Dim reestrDS = MailRegistryBO.GetById(_manprocId, _currentRegistryRow.registry_id)
                    If reestrDS.MailRegistry.Any() Then
                        reestrDS.MailRegistry(0).transaction_id =
                        requestModel.AccDS.AccountTransaction(0).transaction_id
                        MailRegistryBO.Update(reestrDS)
                    End If
                End If

                ' The in-memory row gets the same id, so RefreshTransactionLink can look the
                ' transaction up and switch the link text.
                _currentRegistryRow.transaction_id = requestModel.AccDS.AccountTransaction(0).transaction_id
                RefreshTransactionLink()
            End If
        End Sub

        ''' <summary>
        ''' The link shows the "registered" caption when there is no transaction and the plain
        ''' caption when the transaction still exists. If the stored transaction is no longer found,
        ''' the user is told and the id is reset to empty in the in-memory row only, until the
        ''' registry is next updated.
        ''' </summary>
        Private Sub RefreshTransactionLink()
            Dim commitedMailOperationName As String = "Зарег. почтовый чек"
            Dim withdrawnMailOperationName As String = "Почтовый чек"

            If _currentRegistryRow.Istransaction_idNull Then
                ' A null transaction_id is replaced by an empty Guid, so later reads of
                ' transaction_id do not hit DBNull.
                DBCommon.SetDbValue(_currentRegistryRow, "transaction_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
                linkPostTransaction.Text = commitedMailOperationName
            Else
                If _currentRegistryRow.transaction_id = Guid.Empty Then
                    linkPostTransaction.Text = commitedMailOperationName
                Else
                    If (AccountTransactionBO.GetById(_currentRegistryRow.transaction_id, Nothing).AccountTransaction.Count > 0) Then
                        linkPostTransaction.Text = withdrawnMailOperationName
                    Else
                        Alert.Info(Me, "Для реестра исходящей корреспонденции был зарегистрирован почтовый чек, но он был удален.")
                        _currentRegistryRow.transaction_id = Guid.Empty
                        linkPostTransaction.Text = commitedMailOperationName
                    End If
                End If
            End If
        End Sub

        Private Sub HandleNoOp(sender As Object, e As EventArgs) Handles btnCancel.Click
        End Sub

        ''' <summary>
        ''' Runs on every text change, not only on leaving the box. A valid date is written to
        ''' send_date; an invalid or half-typed date nulls send_date and marks the box with
        ''' _badValueColor. The null check covers changes raised before OnFormLoad assigns the row.
        ''' </summary>
        Private Sub OnSendDateLeave(sender As Object, e As EventArgs) Handles mtbSendDate.TextChanged
            If _currentRegistryRow IsNot Nothing Then
                If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbSendDate) Then
                    DBCommon.SetDbValue(_currentRegistryRow, "send_date", mtbSendDate.Text)
                    mtbSendDate.BackColor = Color.White
                Else
                    _currentRegistryRow.Setsend_dateNull()
                    mtbSendDate.BackColor = _badValueColor
                End If
            End If
        End Sub

        Private Sub OnSendDateMaskComplete(sender As MaskedTextBox, e As EventArgs)
            ' "  .  ." is the text of the date mask with nothing entered. The caret move is posted
            ' with BeginInvoke so it runs after the current event has been handled.
            If sender.Text = "  .  ." Then
                BeginInvoke(New MethodInvoker(Sub() PiSoftPosition(sender)))
            End If
        End Sub

        ''' <summary>Puts the caret at the start of the empty date box.</summary>
        Private Sub PiSoftPosition(box As MaskedTextBox)
            box.Select(0, 0)
        End Sub

#End Region

#Region "Print"

        ''' <summary>
        ''' Requires Create permission in enterprise mode; an exception in the check is only logged,
        ''' and printing continues. The title gets a suffix per report name, and only the Excel
        ''' variant switches the format from doc to xls. Example: name "Реестр", number 5 and
        ''' MailOutReestr2 give "Реестр ф2 №5". An unrecognised report name gets no suffix.
        ''' </summary>
        Private Sub PrintRegistry(reportName As String)
            Try
                If Common.g_IsEnterprise AndAlso
                    Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                               _projectGroup,
                                                               AppCommands.CommonEmployer.Create) Then

                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())

                    Exit Sub
                End If
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim title As String = txtDocumentName.Text
            Dim format As String = "doc"

            If reportName = "MailOutReestr" Then
                title = title & " ф1"
            End If

            If reportName = "MailOutReestr2" Then
                title &= " ф2"
            End If

            If reportName = "MailOutReestr103" Then
                title = title & " ф103"
            End If

            If reportName = "MailOutReestr103_excel" Then
                title = title & " ф103 (Excel)"
                format = "xls"
            End If

            title &= " №" & txtRegistryNumber.Text
            ' The registry binding's CurrencyManager exposes a DataView, whose Sort string is
            ' handed to the report.
            Dim currView As DataView = DirectCast(DirectCast(BindingContext(_registryDataSet.MailRegistry), CurrencyManager).List, DataView)

            ReportBO.PrintMailRegistry(_manprocId, _currentRegistryRow, currView.Sort, reportName, title,
                                       cbSaveInFileStorage.Checked, _contextId, format)
        End Sub

        ''' <summary>
        ''' Returns an empty ArrayList unless the AIntegrationPEP setting is on, in which case the
        ''' register template names come from the envelope printing API.
        ''' </summary>
        Private Function GetEnvelopeTemplates() As IList
            Dim defaultList As IList = New ArrayList()

            If Settings.Instance.AIntegrationPEP Then
                defaultList = GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.GetRegisterTemplateNames()
            End If

            Return defaultList
        End Function

        Private Sub OnUnsupportedAction(sender As Object, e As EventArgs)
            Throw New NotSupportedException("Не поддерживается до актуализации")
        End Sub

#End Region

#Region "Delete"

        ''' <summary>
        ''' Requires Delete permission and a confirmation. The loop only matches the grid's current
        ''' row index, so it collects at most that one row's mail_id.
        ''' </summary>
        Private Sub DeleteSelectedMailOut()
            Try
                If Common.g_IsEnterprise AndAlso
                    Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                               _projectGroup,
                                                               AppCommands.CommonEmployer.Delete) Then

                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            If _registryDataSet IsNot Nothing Then
                If Alert.YesNo(Me, "Вы действительно хотите удалить документ(ы) из реестра?") Then
                    Dim currBinder As BindingManagerBase = Me.BindingContext(_mailOutDataSet.MailOut)

                    Dim rowIDs As New List(Of Guid)

                    For RowIndex As Integer = 0 To currBinder.Count - 1
                        If DataGridView1.CurrentRow.Index = RowIndex Then

                            rowIDs.Add(CType(DataGridView1.CurrentRow.Cells("mail_id").Value, Guid))

                            Dim russianPostId = DataGridView1.CurrentRow.Cells("russian_post_id").Value.ToString()
                            Dim russianAlert =
                                String.Format("Исходящее №{0} включенно в партию отправления на сайте Почта России. " & vbCrLf & vbCrLf & "Удалить отправление из партии?",
                                              DataGridView1.CurrentRow.Cells("mail_number").Value.ToString())

                            ' A row already placed in a postal batch triggers a second question.
                            ' Answering yes queues its russian_post_id in _pendingMailNumbers,
                            ' which SyncPostBatch sends only when the registry is saved.
                            If russianPostId <> String.Empty AndAlso Alert.YesNo(Me, String.Format(russianAlert)) Then
                                _pendingMailNumbers.Add(russianPostId)
                            End If
                        End If
                    Next

                    Dim lcMailData As MailOutSortableBindingList(Of MailOutDS.MailOutRow) = DataGridView1.DataSource

                    For Each rowID As Guid In rowIDs
                        ' The row is first taken out of the grid's binding list, then marked
                        ' Deleted rather than removed. It stays in the dataset with RowState
                        ' Deleted, so SaveRegistry can detect it through HasChanges(Deleted).
                        Dim dataRow As DataRow = _mailOutDataSet.MailOut.FindBymail_id(rowID)
                        lcMailData.Remove(dataRow)
                        dataRow.Delete()
                    Next

                    DataGridView1.Refresh()

                    ' Weight display, button states and totals are all recomputed from the
                    ' remaining non-deleted rows.
                    ShowCommonWeight()
                    UpdateButtonStates()
                    UpdateTotals()
                End If
            End If
        End Sub

#End Region

#Region "Validation"

        ''' <summary>
        ''' Валидация
        ''' </summary>
        ''' <returns></returns>
        Private Function ValidateInput() As Boolean
            ' All checks share one ValidationContext, so each error marks its own control.
            ' ValidateWeights runs against the same model, and the empty-grid rule counts rows in
            ' the current mail view. The result is True only when the model ends up validated and
            ' the weight check also returned True.
            Dim model As New OBVEVO.Common.Validation.ValidationContext(tolValidation)

            model.ValidateRequired(txtRegistryNumber)
            model.ValidateRequired(txtDocumentName)
            model.ValidateDate(mtbSendDate)

            Dim check = ValidateWeights(model)

            If Not _mailOutDataSet Is Nothing Then
                Dim dv As DataView = DirectCast(BindingContext(_mailOutDataSet.MailOut), CurrencyManager).List
                model.ValidateIf(DataGridView1, (dv.Count = 0), "Реестр не содержит ни одного документа")
            End If

            If model.Validated Then
                Return check
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Stops at the first row whose envelope is not allowed for the selected mail type, warning
        ''' with that row's mail number. An empty set passes.
        ''' </summary>
        Private Function ValidateRecipientAddresses() As Boolean
            Dim mailType As PostalMailHelper.MailCategory
            For Each row As MailOutDS.MailOutRow In NotDeletedIncludedMail
                mailType = GetSelectedMailType()
                If Not IsEnvelopeAllowed(row, mailType) Then
                    ShowEnvelopeTypeWarning(mailType, row.mail_number)
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns True when the declared value is allowed; otherwise it shows the warning and
        ''' returns False.
        ''' </summary>
        Private Function EnsureReadyToSave() As Boolean
            If IsDeclaredValueAllowed() Then
                Return True
            Else
                ShowDeclaredValueWarning()
                Return False
            End If
        End Function

        Private Function ValidateWeights(model As OBVEVO.Common.Validation.ValidationContext) As Boolean
            ' True only when the included rows share exactly one distinct weight. An empty set
            ' gives zero groups, which counts as False.
            Dim NumOfTypes As Boolean = NotDeletedIncludedMail.GroupBy(Function(row) row.mail_weight) _
                .Count() = 1
            ' With one shared weight, an editable txtWeightType must pass IsValidWeightText.
            ' Example: weights 20 and 20 require a valid text, while 20 and 50 mark the box valid
            ' whatever it holds.
            ValidateWeightType(model, NumOfTypes)


            Dim numberOfInvalidWeights As Integer = 0
            ' Each grid row's weight cell is coloured by IsValidWeight and bad cells are counted.
            ' The refresh then repaints the new cell styles.
            For Each gridRow As DataGridViewRow In DataGridView1.Rows
                Dim cell As DataGridViewCell = gridRow.Cells("weight")
                If IsValidWeight(CInt(cell.Value)) Then
                    cell.Style.BackColor = DataGridView1.DefaultCellStyle.BackColor
                    cell.Style.SelectionBackColor = DataGridView1.DefaultCellStyle.SelectionBackColor
                Else
                    cell.Style.BackColor = _badValueColor
                    cell.Style.SelectionBackColor = _badValueColor
                    numberOfInvalidWeights += 1
                End If
            Next
            DataGridView1.Refresh()

            Return model.Validated AndAlso (numberOfInvalidWeights = 0)
        End Function

        Private Function ValidateWeightType(model As OBVEVO.Common.Validation.ValidationContext, NumOfTypes As Boolean) As Boolean
            ' A read-only weight box is neither checked nor recoloured.
            If Not txtWeightType.[ReadOnly] Then
                If Not NumOfTypes OrElse IsValidWeightText(txtWeightType.Text) Then
                    model.MarkValid(txtWeightType)
                    txtWeightType.BackColor = Color.White

                Else
                    model.MarkError(txtWeightType)
                    txtWeightType.BackColor = OBVEVO.Common.Validation.ValidationContext.GetBadValueColor()
                End If
            End If

            Return model.Validated
        End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' Requires Create permission; on denial the dialog result becomes Cancel, and an exception
        ''' in the check is only logged. Failed validation sets DialogResult None, which keeps the
        ''' dialog open. After a save, usage statistics are sent for three mail categories only; any
        ''' other category sends nothing.
        ''' </summary>
        Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOk.Click
            Try
                If Common.g_IsEnterprise AndAlso
                    Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                               _projectGroup,
                                                               AppCommands.CommonEmployer.Create) Then

                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    DialogResult = DialogResult.Cancel
                    Exit Sub
                End If
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try
            If Not ValidateInput() Then

                DialogResult = DialogResult.None

            Else

                SaveRegistry(False)

                Select Case GetSelectedMailType()
                    Case PostalMailHelper.MailCategory.PremiumOrderedLetter
                        ' [UsageStatisticTracker] Premium Ordered letter created/modified
                        Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(OBVEVO.Data.DB.g_Connection,
                                                                                             _manprocId,
                                                                                             Interop.Datamart.DMStatisticSections.
                                                                                                 FormMailRegistrySaveMailTypePremiumOrderLetter)
                    Case PostalMailHelper.MailCategory.SimpleParcel
                        ' [UsageStatisticTracker] Simple parcel created/modified
                        Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(OBVEVO.Data.DB.g_Connection,
                                                                                             _manprocId,
                                                                                             Interop.Datamart.DMStatisticSections.
                                                                                                 FormMailRegistrySaveMailTypeSimpleParcel)
                    Case PostalMailHelper.MailCategory.OrderedParcel
                        ' [UsageStatisticTracker] Ordered parcel created/modified
                        Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(OBVEVO.Data.DB.g_Connection,
                                                                                             _manprocId,
                                                                                             Interop.Datamart.DMStatisticSections.
                                                                                                 FormMailRegistrySaveMailTypeOrderedParcel)
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Uses the new-registry description when AllowEditing is set, and the change description
        ''' otherwise. The registry row is written first, then modified mail rows, then rows marked
        ''' Deleted together with the postal batch sync. Any exception is shown, and DialogResult
        ''' None keeps the dialog open; the cursor is restored in every case.
        ''' </summary>
        Private Sub SaveRegistry(Optional silent As Boolean = False)
            Cursor = Cursors.WaitCursor

            Try
                If AllowEditing Then
                    _batchName = BuildNewRegistryDescription()
                Else
                    _batchName = BuildChangeDescription()
                End If

                DBCommon.SetDbValue(_currentRegistryRow, "registry_number", txtRegistryNumber.Text)
                DBCommon.SetDbValue(_currentRegistryRow, "registry_name", txtDocumentName.Text)
                If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbSendDate) Then
                    DBCommon.SetDbValue(_currentRegistryRow, "send_date", mtbSendDate.Text)
                Else
                    _currentRegistryRow.Setsend_dateNull()
                End If
                DBCommon.SetDbValue(_currentRegistryRow, "notes", txtNotes.Text)

                ' проставляем кол-во документов в реестре с учетом удаленных
                Dim mailCount As List(Of MailOutDS.MailOutRow) =
                        (From row As MailOutDS.MailOutRow In _mailOutDataSet.MailOut
                         Where row.RowState <> DataRowState.Deleted).ToList
                ' mail_count is the non-deleted row count, written as a string; for example, 5
                ' rows with 1 deleted stores "4".
                DBCommon.SetDbValue(_currentRegistryRow, "mail_count", CStr(mailCount.Count), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(_currentRegistryRow, "type_notification", GetNoticeTypeValue())
                DBCommon.SetDbValue(_currentRegistryRow, "type_payment", cmbTypePayment.SelectedValue.ToString)
                ' The enum values are stored as small integers, converted through CShort and then
                ' to text.
                DBCommon.SetDbValue(_currentRegistryRow, "no_return", CStr(CShort(GetNoReturnValue())), DBCommon.DBTypeEnum.SmallInt)

                ' Payment type and, below, envelope type are also stored in Settings.
                Settings.Instance.AMailRegistryTypePayment = _currentRegistryRow.type_payment

                Dim mailType As PostalMailHelper.MailCategory = GetSelectedMailType()
                DBCommon.SetDbValue(_currentRegistryRow, NameOf(_currentRegistryRow.mail_type), CStr(CShort(mailType)), DBCommon.DBTypeEnum.SmallInt)

                ' "MULTIPLE" stores a null envelope type and leaves the saved envelope setting
                ' unchanged.
                If cmbTypeEnvelope.SelectedValue <> "MULTIPLE" Then
                    DBCommon.SetDbValue(_currentRegistryRow, NameOf(_currentRegistryRow.type_envelope), cmbTypeEnvelope.SelectedValue.ToString)
                    Settings.Instance.AMailRegistryTypeEnvelope = _currentRegistryRow.type_envelope
                Else
                    _currentRegistryRow.Settype_envelopeNull()
                End If

                MailRegistryBO.Update(_registryDataSet)

                If _mailOutDataSet.HasChanges(DataRowState.Modified) Then
                    MailOutBO.Update(_mailOutDataSet)
                End If

                If _mailOutDataSet.HasChanges(DataRowState.Deleted) Then
                    MailOutBO.RemoveFromMailRegistry(_mailOutDataSet, _manprocId, _currentRegistryRow.registry_id)
                    SyncPostBatch()
                End If

                ' The shipping point address is remembered only before a batch exists and when a
                ' point with a non-empty address is selected. LoadShippingPoints uses this saved
                ' address to preselect the point next time.
                If Not hasPostBatchName() AndAlso
                   cbOps.SelectedItem IsNot Nothing AndAlso
                   Not String.IsNullOrEmpty(DirectCast(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress) Then
                    Settings.Instance.AMailRegistryShippingPoint = DirectCast(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress
                End If

                ' The change log is written only when logging is enabled, the save is not silent
                ' and MaxDebtors is zero.
                If Settings.Instance.ASaveLog And Not silent AndAlso Launcher.Host.MaxDebtors = 0 Then
                    SaveChangeLog()
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                DialogResult = DialogResult.None
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Runs only after deleted rows were detached. Nothing is sent unless there are queued post
        ''' ids and the service is usable. After the shipments are deleted, a batch whose name
        ''' resolves to a non-empty string is updated with the current combo's post code, its
        ''' address and the registry id.
        ''' </summary>
        Private Sub SyncPostBatch()
            Dim hasDeletedFromRegister As Boolean = False

            If _pendingMailNumbers.Count > 0 And RussianPostHelper.CanUseService() Then
                RussianPostBatchService.DeleteShipments(_pendingMailNumbers)
                hasDeletedFromRegister = True
            End If

            If hasDeletedFromRegister Then
                Dim rpName As String = RussianPostHelper.GetBatchName(_currentRegistryRow.russian_post_batch_name)

                If rpName <> String.Empty Then
                    Dim postCode As String = CStr(cbOps.SelectedValue)
                    Dim postAddress As String = DirectCast(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress

                    RussianPostBatchService.UpdateBatchShipments(rpName, postCode, postAddress, _registryId)
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
