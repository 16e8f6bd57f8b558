' Handles the mail registry form's change notes, printing and Russian Post workflow. The edit-box
' handlers colour empty required fields, and each print command passes a report name to
' PrintRegistry once ValidateInput succeeds. BuildChangeDescription and
' BuildNewRegistryDescription set _hasAttachments, and SaveChangeLog writes a log entry only when
' that flag is set. The batch button runs a chain of checks, adds address tags to comments, asks
' for confirmation and passes the rows to SubmitBatchShipments. That method saves the registry,
' cleans addresses, creates shipments and a batch, checks the batch in and downloads its files
' into the folder that GetBatchFolderPath later resolves for OpenNoticeFiles.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Accounting
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports CreditorClaims
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.RussianPost.Models
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace MailRegistryForms
Partial Public Class MailRegistryForm
    Inherits Form

#Region "Fields"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gives live feedback while typing: an empty registry number turns the box the bad-value
    ''' colour, and any text restores white. Only the colour changes; blocking a save is left to
    ''' ValidateInput.
    ''' </summary>
    Private Sub ValidateRegistryNumber(sender As Object, e As EventArgs) Handles txtRegistryNumber.TextChanged
        If String.IsNullOrEmpty(txtRegistryNumber.Text) Then
            txtRegistryNumber.BackColor = _badValueColor
        Else
            txtRegistryNumber.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Same colouring rule as the registry number, applied to the document name box.
    ''' </summary>
    Private Sub ValidateDocumentName(sender As Object, e As EventArgs) Handles txtDocumentName.TextChanged
        If String.IsNullOrEmpty(txtDocumentName.Text) Then
            txtDocumentName.BackColor = _badValueColor
        Else
            txtDocumentName.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Wired to the delete button: the selected outgoing mail is deleted only after ValidateInput
    ''' passes for the whole form.
    ''' </summary>
    Private Sub PrintRegistryMenuItem(sender As Object, e As EventArgs) Handles btnDeleteMailOut.Click
        If ValidateInput() Then
            DeleteSelectedMailOut()
        End If
    End Sub

    ''' <summary>
    ''' The split button's main part prints the same basic register form as the first menu item.
    ''' Each print handler differs only in the report name it passes to PrintRegistry.
    ''' </summary>
    Private Sub PrintRegistryButton(sender As Object, e As EventArgs) Handles btnPrintRegistry.ButtonClick
        If ValidateInput() Then
            PrintRegistry("MailOutReestr")
        End If
    End Sub

    Private Sub PrintRegistryToolItem(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm1.Click
        If ValidateInput() Then
            PrintRegistry("MailOutReestr")
        End If
    End Sub

    ''' <summary>
    ''' The second register form uses its own report name.
    ''' </summary>
    Private Sub PrintRegistryExtended(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm2.Click
        If ValidateInput() Then
            PrintRegistry("MailOutReestr2")
        End If
    End Sub

    ''' <summary>
    ''' Form 103 has a print layout here and an Excel layout in the next handler, each chosen by
    ''' report name.
    ''' </summary>
    Private Sub PrintRegistry103(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm103.Click
        If ValidateInput() Then
            PrintRegistry("MailOutReestr103")
        End If
    End Sub

    Private Sub PrintRegistry103Excel(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm103xls.Click
        If ValidateInput() Then
            PrintRegistry("MailOutReestr103_excel")
        End If
    End Sub

    ''' <summary>
    '''   Сформировать заметку об изменении или создании ф-16
    ''' </summary>
    Private Function BuildChangeDescription() As String
        ' Builds the text by comparing the stored registry row with the current field values. Each
        ' later part is appended after ", ", so an unchanged value is echoed and a changed one is
        ' written as "from old to new".
        Dim str As String = String.Empty
        ' A changed registry number is noted in the text, but on its own it does not set
        ' _hasAttachments, so SaveChangeLog would not write it.
        If _currentRegistryRow.registry_number.Equals(txtRegistryNumber.Text) Then
            str &= "Реестр исх. корреспонденции № " & txtRegistryNumber.Text
        Else
            str &= "Изменен номер реестра исх. корреспонденции с " & _currentRegistryRow.registry_number & " на " & txtRegistryNumber.Text
        End If
        If _currentRegistryRow.registry_name.Equals(txtDocumentName.Text) Then
            str &= ", " & txtDocumentName.Text
        Else
            str &= ", изменено название с " & _currentRegistryRow.registry_name & " на " & txtDocumentName.Text
            _hasAttachments = True
        End If
        ' There are three date cases, and each needs a valid date in the box: same day as stored
        ' gives a plain echo; a stored date that differs gives "from X to Y"; no stored date gives
        ' "changed to Y". If the box date is invalid, nothing about the date is added.
        If ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not _currentRegistryRow.Issend_dateNull AndAlso _currentRegistryRow.send_date.Date = CDate(mtbSendDate.Text).Date Then
            str &= ", дата отправки " & mtbSendDate.Text
        ElseIf Not _currentRegistryRow.Issend_dateNull AndAlso ValidationContext.DateIsValid(mtbSendDate, False) Then
            str &= ", изменена дата отправки с " & _currentRegistryRow.send_date.ToShortDateString & " на " & mtbSendDate.Text
            _hasAttachments = True
        ElseIf ValidationContext.DateIsValid(mtbSendDate, False) Then
            str &= ", изменена дата отправки на " & mtbSendDate.Text
            _hasAttachments = True
        End If
        If _currentRegistryRow.notes.Equals(txtNotes.Text) Then
            str &= ", " & txtNotes.Text
        Else
            str &= ", изменены заметки " & _currentRegistryRow.notes & " на " & txtNotes.Text
            _hasAttachments = True
        End If
        ' A non-empty _addedAttachment is reported and marks the note for saving.
        If Not _addedAttachment.Equals(String.Empty) Then
            str &= ", добавлено вложение: " & _addedAttachment
            _hasAttachments = True
        End If
        ' A removed attachment is only appended here and does not set _hasAttachments, so it is
        ' saved only when another change has set the flag.
        If Not _noReturnText.Equals(String.Empty) Then
            str &= ", удалено вложение: " & _noReturnText
        End If
        Return str
    End Function

    ''' <summary>
    '''   Сформировать заметку об открытии ф-16
    ''' </summary>
    Private Function BuildNewRegistryDescription() As String
        ' A new registry is always worth logging, so the flag is set up front. When the number is
        ' empty but the name is present, the text starts with ", ".
        Dim str As String = String.Empty
        _hasAttachments = True
        If txtRegistryNumber.Text <> String.Empty Then
            str &= "Реестр исх. корреспонденции № " & txtRegistryNumber.Text
        End If
        If txtDocumentName.Text <> String.Empty Then
            str &= ", " & txtDocumentName.Text
        End If
        If ValidationContext.DateIsValid(mtbSendDate, False) Then
            str &= ", дата отправки " & mtbSendDate.Text
        End If
        Return str
    End Function

    ''' <summary>
    '''   Сохранение заметки изменении или создании ф-16
    ''' </summary>
    Private Sub SaveChangeLog()
        ' Skips logging entirely unless one of the description builders flagged a change. The log
        ' is attached to the current registry row together with the action name, batch name,
        ' current user and procedure id, and is then written to the database.
        If _hasAttachments Then
            Dim controller As New LogsController()
            controller.AddLogsToRow(_currentRegistryRow, _logActionName, _batchName, WorkspaceState.CurrentUser.Id, _manprocId)
            controller.SaveLogsToDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the registry for a Russian Post upload file. On an enterprise install the user
    ''' needs the create permission first. If the permission check itself throws, the error is only
    ''' logged and the handler continues.
    ''' </summary>
    Private Sub CreateRussianPostFile(sender As Object, e As EventArgs) Handles btnGeneratePrMail.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch exception As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", exception)
        End Try
        ' Setting DialogResult to None keeps the form open after a failed check. The checks run in
        ' order, and the first failure stops the rest.
        If Not ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf Not ValidateRecipientAddresses() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf String.IsNullOrEmpty(_currentRegistryRow.russian_post_id) AndAlso Not EnsureReadyToSave() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf Not RussianPostHelper.HasMixedDeclaredAmounts(NotDeletedIncludedMail.ToList()) Then
            Alert.Warning(Me, "Невозможно создать файл для почты россии." & ControlChars.CrLf & "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
        Else
            ' Forces a save, then returns OK so that a modally shown form closes with success.
            IsSaveRequired = True
            SaveRegistry(False)
            TrackAnalyticsAction("Создать файл для загрузки на сайт Почты России")
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Creates a shipment batch on the Russian Post site for every included, non-deleted mail. The
    ''' checks run in a fixed order: input, payment/type combination, recipient addresses, readiness
    ''' to save, service availability, at least one mail, every sender_address filled, and a send
    ''' date that is not in the past.
    ''' </summary>
    Private Sub CreateRussianPostBatch(sender As Object, e As EventArgs) Handles btnGetPostalNumbers.Click

        'Добавлил проверку на филиалы
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch exception As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", exception)
        End Try

        If Not ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf (cmbTypeMail.SelectedValue = PostalMailHelper.MailCategory.SimpleParcel OrElse cmbTypeMail.SelectedValue = PostalMailHelper.MailCategory.SimpleLetter) AndAlso cmbTypePayment.SelectedValue = "stamp" Then
            Alert.Warning(Me, "Создание отправления с типами ""Письмо простое"", ""Бандероль простая"" " &
                          "со способом оплаты ""Марка"" не поддерживается Почтой России")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf Not ValidateRecipientAddresses() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf String.IsNullOrEmpty(_currentRegistryRow.russian_post_id) AndAlso Not EnsureReadyToSave() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        ElseIf Not RussianPostHelper.CanUseService() Then
            ' When support has expired on any edition other than "Lite", the support activation
            ' window is offered. Otherwise the feature is reported as unavailable for the edition.
            If WorkspaceState.MaxSupportDate < Date.Now AndAlso WorkspaceState.ProductEdition <> "Lite" Then
                Dim window As New SupportActivationForm()
                window.ShowDialog(Me)
            Else
                Alert.Info(Me, "Данная функция недоступна для вашей комплектации")
            End If
        ElseIf Not NotDeletedIncludedMail.Any() Then
            Alert.Info(Me, "В реестре нет ни одного письма для отправки.")
        ElseIf NotDeletedIncludedMail.Any(Function(c As MailOutDS.MailOutRow) c.Issender_addressNull() OrElse String.IsNullOrEmpty(c.sender_address)) Then
            ShowMissingRecipientWarning()
        ElseIf CDate(Me.mtbSendDate.Text) < CDate(FormatDateTime(Now, DateFormat.ShortDate)) Then
            Alert.Info(Me, "Для создания партии на сайте Почты России дата отправления не должна быть в прошлом.")
        Else
            ' With online payment marks, any grid row whose envelope type is A6 or A7 aborts the
            ' whole batch, and the first such row found triggers the message.
            If Me.cmbTypePayment.SelectedValue.ToString() = "online_payment_mark" Then
                Dim excludedValues = New String() {"A6", "A7"}

                For Each envrow As DataGridViewRow In Me.DataGridView1.Rows
                    If envrow.Cells("type_envelope") IsNot Nothing Then
                        Dim envtype = envrow.Cells("type_envelope").Value.ToString()

                        If excludedValues.Contains(envtype) Then
                            Dim sb = New StringBuilder()
                            sb.Append("Создание партии отправлений на сайте Почты России со способом оплаты")
                            sb.Append(" ""Знак онлайн-оплаты"" не поддерживается для типов конвертов А6 (105мм х 148мм)")
                            sb.Append(" и А7 (74мм х 148мм)")

                            Alert.Info(Me, sb.ToString())
                            Exit Sub
                        End If
                    End If
                Next
            End If

            If RussianPostHelper.EnsureAuthorized(Me) Then
                ' Shipping points are reloaded when the first point has no operator post code.
                ' This assumes the list holds at least one entry.
                If String.IsNullOrEmpty(Me._shippingPoints.Item(0).OperatorPostCode) Then
                    Me.LoadShippingPoints()
                End If
                Try
                    ' The online balance check can fail over the network. Such an exception is
                    ' shown to the user and ends the handler instead of continuing.
                    If Me.cmbTypePayment.SelectedValue.ToString() = "online_payment_mark" AndAlso Not RussianPostHelper.IsOnlineBalanceEnabled() Then
                        Alert.Info(Me, "Для создания отправления со способом оплаты ""Знак онлайн-оплаты"" " & "требуется подключение онлайн баланса в личном кабинете Почты России")
                        Exit Sub
                    End If
                Catch exception1 As Exception
                    Alert.ErrorMessage(Nothing, exception1)
                    Exit Sub
                End Try
                Dim list As List(Of MailOutDS.MailOutRow) = Me.NotDeletedIncludedMail.ToList()
                For Each mailOutRow As MailOutDS.MailOutRow In list
                    ' Finds address tags in the recipient address and appends each one to the
                    ' row's comment unless it is already there. For example, with prefixes X and Y
                    ' the pattern is "X-\d*|Y-\d*": an address ending "X-15" adds "X-15" to an
                    ' empty comment, and adds ", X-15" to a comment that lacks it.
                    Dim source As IEnumerable(Of Match) = Regex.Matches(mailOutRow.sender_address, Me.BuildAddressPattern()).Cast(Of Match)()
                    Dim array As String() = source.Select(Function(c) c.Value).ToArray()
                    For Each str As String In array
                        If mailOutRow.IscommentNull() OrElse String.IsNullOrEmpty(mailOutRow.comment) Then
                            mailOutRow.comment = str
                        ElseIf Not mailOutRow.comment.Contains(str) Then
                            mailOutRow.comment &= String.Format(", {0}", str)
                        End If
                    Next
                Next
                ' Runs the same declared-value check as the file path, this time on the list that
                ' will be submitted.
                If Not RussianPostHelper.HasMixedDeclaredAmounts(list) Then
                    Alert.Warning(Me, "Невозможно создать партию отправлений." & ControlChars.CrLf & "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
                ElseIf list.Count > 0 Then
                    Dim stringBuilder As New StringBuilder()
                    ' The ending depends on the count: 1 gives "из 1 отправления", and 5 gives "из
                    ' 5 отправлений".
                    stringBuilder.AppendFormat("На сайте Почта России будет создана партия из {0} отправлени{1}.", list.Count, If(list.Count = 1, "я", "й")).AppendLine()
                    Dim str2 As String = Me.MailOutNotificationTypes(Me.GetNoticeTypeValue())
                    stringBuilder.AppendFormat("Тип уведомлений - {0}.", str2).AppendLine()
                    stringBuilder.AppendFormat("Способ оплаты - {0}.", Me.cmbTypePayment.Text).AppendLine()
                    stringBuilder.AppendFormat("Тип конверта - {0}.", Me.cmbTypeEnvelope.Text).AppendLine()
                    stringBuilder.AppendFormat("Дата отправления - {0}.", Me.mtbSendDate.Text).AppendLine()
                    ' The office line shows the selected post code together with that shipping
                    ' point's operator address.
                    stringBuilder.AppendFormat("Отделение - {0}", String.Format("{0}, {1}", Me.cbOps.SelectedValue, CType(Me.cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress)).AppendLine()
                    If Me.GetNoReturnValue() = PostalMailHelper.ReturnOption.NoReturn Then
                        stringBuilder.AppendLine("Отправления в партии возврату не подлежат.").AppendLine()
                    End If
                    stringBuilder.AppendLine().AppendLine().Append("Продолжить?")
                    If Alert.YesNo(Me, stringBuilder.ToString) Then
                        ' Only a Yes answer submits. SubmitBatchShipments sets IsNoReturnEnabled
                        ' after shipments are created, and only then is the row rebound and the
                        ' batch statistic sent, followed by the no-return or default-return
                        ' statistic chosen by the current return option.
                        Me.SubmitBatchShipments(list)
                        If Me.IsNoReturnEnabled Then
                            Me.BindRegistryRow(Me._currentRegistryRow)
                            Dim SendDMController As MainController = CType(AMABaseController.Instance, MainController)
                            SendDMController.DoSendStatisticToDatamart(DMStatisticSections.CreateRussianPostBatch, Nothing)
                            If Me.GetNoReturnValue() = PostalMailHelper.ReturnOption.NoReturn Then
                                SendDMController.DoSendStatisticToDatamart(DMStatisticSections.MailRegistryRefundNoRefund, Nothing)
                            ElseIf Me.GetNoReturnValue() = PostalMailHelper.ReturnOption.None Then
                                SendDMController.DoSendStatisticToDatamart(DMStatisticSections.MailRegistryRefundByDefault, Nothing)
                            End If
                        End If
                    End If
                    ' The analytics action and the expense prompt below run whether the user
                    ' answered Yes or No.
                    Me.TrackAnalyticsAction("Создать партию отправлений на сайте Почты России")
                    If Me._currentRegistryRow.russian_post_batch_amount <> CDec(0) Then
                        ' Argument 0 is a line break and argument 1 is the amount. For example,
                        ' 1234.5 is shown with two decimals and the current culture's group
                        ' separator, followed by the question whether to register the expense.
                        Dim str3 As String = String.Format("Сумма за пересылку составит {1:#,0.00} р.{0}{0}Зарегистрировать расход?", ControlChars.CrLf, Me._currentRegistryRow.russian_post_batch_amount)
                        If Alert.YesNo(Me, str3) Then
                            Me.OnPostTransactionLinkClicked(Nothing, Nothing)
                        End If
                    End If
                    ' Button states are refreshed at the end of this branch, after any batch
                    ' creation and expense prompt.
                    Me.UpdateButtonStates()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    '''   Показывает сообщение о том, что
    '''   не у всех писем заполнено поле "Получатель"
    ''' </summary>
    Private Sub ShowMissingRecipientWarning()
        ' Picks the same rows that failed the sender_address check in CreateRussianPostBatch and
        ' joins their mail numbers with " ,". For example, numbers 5 and 7 give "№5 ,7" with the
        ' plural wording, and a single row uses the singular wording.
        Dim source = NotDeletedIncludedMail.Where(Function(c) (c.Issender_addressNull() OrElse String.IsNullOrEmpty(c.sender_address)))
        Dim str As String = String.Empty
        Dim num As Integer = source.Count
        For Each row In source
            If Not String.IsNullOrEmpty(str) Then
                str &= " ,"
            End If
            str &= row.mail_number
        Next
        Alert.Info(Me, (String.Format("В {0} №{1} не заполнено поле ""Получатель"". После заполнения данных создайте партию повторно.", If(num = 1, "исходящем письме", "исходящих письмах"), str)))
    End Sub

    ''' <summary>
    '''   Регулярное выражение по которому нужно найти совпадения среди строк
    '''   по которым должны быть в конце адресной строки комментарии
    ''' </summary>
    Private Function BuildAddressPattern() As String
        ' Joins one "prefix-digits" alternative per entry in _addressPrefixes with "|". Only the
        ' first entry has no leading bar.
        Dim str As String = String.Empty
        For Each str2 As String In Me._addressPrefixes
            If String.IsNullOrEmpty(str) Then
                str = String.Format("{0}-\d*", str2)
            Else
                str &= String.Format("|{0}-\d*", str2)
            End If
        Next
        Return str
    End Function

    Private Function GetVerdictDefId() As String
        ' Reads the first ManagerProcedure row for the current procedure id. A null verdict_def_id
        ' comes back as an empty string.
        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me._manprocId).ManagerProcedure(0)
        Dim str As String = String.Empty
        If Not managerProcedure.Isverdict_def_idNull Then
            str = managerProcedure.verdict_def_id
        End If
        Return str
    End Function

    ''' <summary>
    ''' Submits the rows to the service in a fixed order: save registry, check recipient names,
    ''' clean addresses, create shipments, store their ids, create and update the batch, refresh the
    ''' grid and labels, check in, then download files. Any exception is shown to the user, and the
    ''' Finally block always restores the cursor.
    ''' </summary>
    Private Sub SubmitBatchShipments(ByVal receivedData As List(Of MailOutDS.MailOutRow))
        Me.Cursor = Cursors.WaitCursor
        Try
            If receivedData.Count = 0 Then
                Me.Cursor = Cursors.Default
            Else
                GoogleAnalytics.Instance().SendAction("CreateBatchRussianPost", "Click")
                ' The registry is saved before any network work, so local edits are stored even
                ' when a later step fails.
                Me.SaveRegistry(True)
                Dim str As String = RussianPostHelper.GetRecipientNameErrors(receivedData)
                If str <> String.Empty Then
                    Alert.Warning(Me, ("Невозможно создать партию отправлений." & ControlChars.CrLf & ControlChars.CrLf & str))
                Else
                    ' Each cleaned address is matched back to its row by comparing mail_id as text
                    ' with the response id. If no row matches, First throws and the outer Catch
                    ' reports it.
                    Dim normalizedList As List(Of CleanAddressResponse) = RussianPostHelper.CleanAddresses(receivedData)
                    Dim unknownErrors As Boolean = False
                    For Each normalized As CleanAddressResponse In normalizedList
                        Dim mailOutNum As String = receivedData.Where(Function(row) row.mail_id.ToString() = normalized.id).First().mail_number
                        Dim quality_code As String = normalized.quality_code
                        ' These four quality codes count as usable. For them, a validation code
                        ' other than the three accepted ones is only logged. Any other quality
                        ' code opens an error window for that mail and blocks shipment creation
                        ' for the whole list.
                        If quality_code = "GOOD" OrElse quality_code = "POSTAL_BOX" OrElse quality_code = "ON_DEMAND" OrElse quality_code = "UNDEF_05" Then
                            Dim validation_code As String = normalized.validation_code
                            If validation_code <> "VALIDATED" AndAlso validation_code <> "OVERRIDDEN" AndAlso validation_code <> "CONFIRMED_MANUALLY" Then
                                _logger.InfoFormat("Исходящее № {0}. Код проверки нормализации адреса: {1}", mailOutNum, RussianPostHelper.GetAddressValidationDescription(normalized.validation_code))
                            End If
                        Else
                            Using window As New MailAddressErrorForm()
                                window.MailOutNum = mailOutNum.ToString()
                                window.MailOutAddress = normalized.original_address
                                window.ShowDialog(Me)
                            End Using
                            _logger.ErrorFormat("Исходящее № {0}. Ошибка проверки адреса '{1}'. {2}", mailOutNum, normalized.original_address, RussianPostHelper.GetAddressTypeDescription(normalized.quality_code))
                            unknownErrors = True
                        End If
                    Next
                    If Not unknownErrors Then
                        Dim str3 As String = CType(Me.cbOps.SelectedValue, String)
                        Dim operatorPostAddress As String = CType(Me.cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress
                        ' The notice type, payment type and send data come from the stored
                        ' registry row rather than from the combo boxes, so the save above must
                        ' run first.
                        Dim shipmentResponse As ShipmentResponse = ShipmentService.CreateShipments(receivedData, normalizedList, Me._currentRegistryRow.type_notification, Me.GetVerdictDefId(), str3, Me._currentRegistryRow.type_payment, Me.GetNoReturnValue(), Me.GetSelectedMailType())
                        If shipmentResponse Is Nothing Then
                            Alert.Warning(Me, "Ошибка при создании оправления. ")
                        ElseIf shipmentResponse.ErrorList IsNot Nothing AndAlso shipmentResponse.ErrorList.Any() Then
                            Me.ShowShipmentErrors(shipmentResponse)
                        ElseIf shipmentResponse.ResultIdList.Any() Then
                            For Each mailOutRow As MailOutDS.MailOutRow In receivedData
                                ' Shipment ids are matched to rows by position: the id at index i
                                ' is stored on the row at index i of receivedData, so the
                                ' service's result order must follow the input order.
                                BO.MailOutBO.UpdateRussianPostIdByMailId(shipmentResponse.ResultIdList(receivedData.IndexOf(mailOutRow)).ToString(), mailOutRow.mail_id)
                            Next
                            ' Only the first batch in the response is used for the later update,
                            ' check-in and file download.
                            Dim batchResponse As BatchResponse = RussianPostBatchService.CreateBatch2(shipmentResponse.ResultIdList, Me._registryId, Me._currentRegistryRow.send_date)
                            RussianPostBatchService.UpdateBatchShipments(batchResponse.batches(0).batch_name, str3, operatorPostAddress, Me._registryId)
                            Me.LoadMailOutGrid()
                            Me.RefreshShippingLabels()
                            Dim checkinResponse As CheckinResponse = RussianPostBatchService.CheckinBatch(batchResponse.batches(0).batch_name)
                            ' The batch documents are downloaded only when check-in returns no
                            ' error code. Otherwise the failure is logged, and the steps below
                            ' still run.
                            If String.IsNullOrEmpty(checkinResponse.error_code) Then
                                Dim shippingFolderPath As String = RussianPostHelper.BuildRegistryFileName(Me._currentRegistryRow.registry_number, batchResponse.batches(0).batch_name, Me._currentRegistryRow.send_date.ToShortDateString())
                                RussianPostBatchService.DownloadBatchFiles(Me._manprocId, shippingFolderPath, batchResponse.batches(0).batch_name)
                            Else
                                _logger.ErrorFormat("Почта России: Ошибка при отправке ф103, статус код - {0}", checkinResponse)
                            End If
                            Me.IsNoReturnEnabled = True
                            ' A statistic is sent for three mail categories only. Other categories
                            ' send nothing.
                            Dim envelopeType As PostalMailHelper.MailCategory = Me.GetSelectedMailType()
                            If envelopeType = PostalMailHelper.MailCategory.PremiumOrderedLetter Then
                                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, DMStatisticSections.FormMailRegistrySaveMailTypePremiumOrderLetter, Nothing)
                            ElseIf envelopeType = PostalMailHelper.MailCategory.SimpleParcel Then
                                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, DMStatisticSections.FormMailRegistrySaveMailTypeSimpleParcel, Nothing)
                            ElseIf envelopeType = PostalMailHelper.MailCategory.OrderedParcel Then
                                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, DMStatisticSections.FormMailRegistrySaveMailTypeOrderedParcel, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Alert.ErrorMessage(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ShowShipmentErrors(ByVal response As ShipmentResponse)
        ' Only the first error is shown. A payment-method-specific message is preferred, and
        ' otherwise the first error code's description is used.
        If response.ErrorList.Any() Then
            Dim str As String = RussianPostHelper.GetPaymentMethodError(response.ErrorList(0))
            If Not String.IsNullOrEmpty(str) Then
                Alert.Warning(Me, str)
            Else
                Alert.Warning(Me, String.Format("Ошибка при создании оправления: {0}", response.ErrorList(0).error_codes(0).description))
            End If
        End If
    End Sub

    Private Sub RefreshShippingLabels()
        ' Each label is updated only when the row has a value, so a zero amount or an empty batch
        ' name leaves the earlier label text as it was.
        If Convert.ToDouble(Me._currentRegistryRow.russian_post_batch_amount) <> 0 Then
            Me.lblShippingAmountValue.Text = StringUtils.FormatCurrency(Me._currentRegistryRow.russian_post_batch_amount) & " руб."
        End If
        If Me._currentRegistryRow.russian_post_batch_name <> String.Empty Then
            Me.lblShippingNameValue.Text = Me._currentRegistryRow.russian_post_batch_name
        End If
    End Sub

    Private Sub OpenRussianPostDashboard(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lblShippingNameValue.LinkClicked
        Process.Start("https://otpravka.pochta.ru/dashboard#/dispatch")
    End Sub

    Private Function GetBatchFolderPath() As String
        Dim str As String = RussianPostHelper.GetRegistryFolderPath(Me._manprocId)
        ' The folder path comes from the procedure id, and the file name from the registry number,
        ' the batch name and the send date. It must produce the same name that
        ' SubmitBatchShipments used when downloading, or the notice files will not be found.
        Dim str2 As String = RussianPostHelper.BuildRegistryFileName(Me._currentRegistryRow.registry_number, RussianPostHelper.GetBatchName(Me._currentRegistryRow.russian_post_batch_name), Me._currentRegistryRow.send_date.ToShortDateString())
        Return IO.Path.Combine(str, str2)
    End Function

    Private Sub OpenNoticeFiles(sender As Object, e As EventArgs) Handles btnNotifications.Click
        'Добавлил проверку на филиалы
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch exception As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", exception)
        End Try

        ' Uses the same permission rule as the batch handlers, then opens the back and front
        ' notice PDFs. Each file is checked on its own, so a missing back page does not stop the
        ' front page from opening.
        Dim dirPath As String = GetBatchFolderPath()

        If IO.Directory.Exists(dirPath) Then
            Dim filePath1 As String = IO.Path.Combine(dirPath, "NOTICE_BACK.pdf")
            Dim filePath2 As String = IO.Path.Combine(dirPath, "NOTICE_FRONT.pdf")
            ' Открыть файл - оборотная сторона
            If IO.File.Exists(filePath1) Then
                Process.Start(filePath1)
            Else
                Alert.Warning(Me, $"Не удалось найти файл {filePath1}")
            End If

            ' Открыть файл - лицевая сторона
            If IO.File.Exists(filePath2) Then
                Process.Start(filePath2)
            Else
                Alert.Warning(Me, $"Не удалось найти файл {filePath2}")
            End If
        Else
            Alert.Warning(Me, $"Не удалось найти папку {dirPath}")
        End If
    End Sub

#End Region

End Class
End Namespace
