' Event handlers and rules for the mail registry form that deal with envelopes, weights, notice
' and return settings, and editing a single outgoing mail. The envelope and F103 buttons open PDFs
' found in the batch folder. Grid and combo handlers keep every row's envelope type and weight in
' step with the shared controls, using _commonEnvelopeType to track the type all rows share. While
' a weight cell is being edited, _controlStack records the controls that were locked so they can
' be unlocked afterwards. A non-empty russian_post_id on _currentRegistryRow makes the notice and
' return settings read-only and makes EditMailRow do nothing.
Imports System.Text
Imports AppCmmnds = GARTARO.Common.CS.AppCommands
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics
Imports Interop.Datamart
Imports CreditorClaims
Imports Accounting
Imports Collections

Namespace MailRegistryForms
    Partial Public Class MailRegistryForm
        Inherits Form

        ''' <summary>
        ''' Each of the six envelope codes is mapped through RussianPostHelper.GetEnvelopeFormat to
        ''' a file name with ".pdf" appended, and every matching file in the batch folder is opened
        ''' in its associated viewer. A missing file is skipped without a message; only a missing
        ''' folder is reported.
        ''' </summary>
        Private Sub OnPdfDocumentsClick(sender As Object, e As EventArgs) Handles btnEnvelopes.Click
            Try
                If g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCmmnds.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            Catch ex As Exception
                ' An exception from the permission check is only logged, and the handler goes on
                ' to open the files.
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim directoryPath As String = GetBatchFolderPath()

            If IO.Directory.Exists(directoryPath) Then

                Dim files As New List(Of String)(New String() { _
                    EnvelopeCodes.EnvelopeC4, _
                    EnvelopeCodes.EnvelopeC5, _
                    EnvelopeCodes.EnvelopeC6, _
                    EnvelopeCodes.EnvelopeDL, _
                    EnvelopeCodes.EnvelopeA6, _
                    EnvelopeCodes.EnvelopeA7})

                For Each fileName In files

                    ' The loop variable is replaced by the mapped file name, so the envelope code
                    ' is no longer available after this line.
                    fileName = RussianPostHelper.GetEnvelopeFormat(fileName) & ".pdf"
                    Dim filePath = IO.Path.Combine(directoryPath, fileName)

                    If IO.File.Exists(filePath) Then
                        System.Diagnostics.Process.Start(filePath)
                    End If
                Next
            Else
                Alert.Warning(Me, String.Format("Не удалось найти папку {0}", directoryPath))
            End If
        End Sub

        ''' <summary>
        ''' Unlike the envelope handler, this opens one fixed file, "F103.pdf", and warns when that
        ''' file is absent.
        ''' </summary>
        Private Sub OnF103ReportClick(sender As Object, e As EventArgs) Handles btnF103.Click
            Try
                If g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCmmnds.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim directoryPath As String = GetBatchFolderPath()

            If IO.Directory.Exists(directoryPath) Then
                Dim filePath = IO.Path.Combine(directoryPath, "F103.pdf")

                If IO.File.Exists(filePath) Then
                    System.Diagnostics.Process.Start(filePath)
                Else
                    Alert.Warning(Me, String.Format("Не удалось найти файл {0}", filePath))
                End If
            Else
                Alert.Warning(Me, String.Format("Не удалось найти папку {0}", directoryPath))
            End If
        End Sub

        Private Sub BeginEnvelopeComboEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick
            ' Starting the edit on the first click and then opening the drop-down lets an envelope
            ' combo cell be changed with a single click instead of two.
            DataGridView1.BeginEdit(False)
            Dim comboBox As DataGridViewComboBoxEditingControl = TryCast(DataGridView1.EditingControl, DataGridViewComboBoxEditingControl)
            If comboBox IsNot Nothing Then
                comboBox.DroppedDown = True
            End If
        End Sub

        Private Sub TrackAnalyticsAction(actionName As String)
            GoogleAnalytics.Instance().SendAction("Почта России", actionName, cmbTypePayment.Text)
        End Sub

        ''' <summary>
        ''' "MULTIPLE" stands for rows with mixed envelope types and is never written to rows.
        ''' Picking a concrete type stamps it onto every row of the grid's data source. For example,
        ''' if the common type is C5 and the user picks DL, every row becomes DL and
        ''' _commonEnvelopeType becomes DL.
        ''' </summary>
        Private Sub ApplyEnvelopeTypeToRows(sender As Object, e As EventArgs) Handles cmbTypeEnvelope.SelectedIndexChanged

            If DataGridView1.DataSource IsNot Nothing AndAlso cmbTypeEnvelope.SelectedIndex <> -1 Then
                Dim currentTypeEnvelope As String = cmbTypeEnvelope.SelectedValue.ToString()
                ' When the combo is set to the value already in _commonEnvelopeType, the rows are
                ' left untouched, so setting it from code does not rewrite rows that already
                ' agree.
                If currentTypeEnvelope <> "MULTIPLE" AndAlso _commonEnvelopeType <> currentTypeEnvelope Then
                    _commonEnvelopeType = currentTypeEnvelope
                    For Each row As MailOutDS.MailOutRow In DirectCast(DataGridView1.DataSource, IEnumerable)
                        row.type_envelope = currentTypeEnvelope
                    Next
                    DataGridView1.Refresh()
                End If
            End If

        End Sub

        ''' <summary>
        ''' SelectionChangeCommitted is raised for user picks. Choosing "MULTIPLE" while all rows
        ''' share one type is undone by putting the combo back on the common type. The
        ''' SelectedIndexChanged that follows then finds the value equal to _commonEnvelopeType and
        ''' changes no rows.
        ''' </summary>
        Private Sub RestoreEnvelopeSelection(sender As Object, e As EventArgs) Handles cmbTypeEnvelope.SelectionChangeCommitted
            If (cmbTypeEnvelope.SelectedValue.ToString() = "MULTIPLE" _
                    AndAlso _commonEnvelopeType <> "MULTIPLE") Then
                cmbTypeEnvelope.SelectedValue = _commonEnvelopeType
            End If

        End Sub

        ''' <summary>
        ''' Only cells bound to "weight" trigger the lock; despite its name, this handler does not
        ''' validate anything. The locked controls are released in RefreshGroupedWeights when the
        ''' edit ends.
        ''' </summary>
        Private Sub ValidateWeightColumn(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit

            If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "weight" Then
                DisableControlsForEdit()
            End If

        End Sub

        Private Sub DisableControlsForEdit()
            DisableControl(linkPostTransaction)
            DisableControl(btnGeneratePrMail)
            DisableControl(tlbRegistryControls)
            DisableControl(dtpSendDate)
            DisableControl(cbSaveInFileStorage)
            DisableControl(btnGetPostalNumbers)
            DisableControl(btnOk)
            DisableControl(txtWeightType)
            DisableControl(btnCancel)
        End Sub

        ''' <summary>
        ''' Only controls that were enabled are pushed, so a control that was already disabled stays
        ''' disabled after the restore. A second lock during the same edit pushes nothing, because
        ''' every control is already disabled.
        ''' </summary>
        Private Sub DisableControl(control As Control)
            If control.Enabled Then
                control.Enabled = False
                _controlStack.Push(control)
            End If
        End Sub

        ''' <summary>
        ''' Controls are re-enabled in the reverse order of locking, and the stack is empty
        ''' afterwards. When nothing was locked, this does nothing.
        ''' </summary>
        Private Sub RestoreDisabledControls()
            While _controlStack.Count > 0
                _controlStack.Pop().Enabled = True
            End While
        End Sub

        ''' <summary>
        ''' After any cell edit, the shared envelope, the shared weight and the totals are
        ''' recomputed from the rows, and the controls locked during the edit are released. Weight
        ''' validation runs only when the edited column's Name is "weight"; CellBeginEdit checks
        ''' DataPropertyName instead.
        ''' </summary>
        Private Sub RefreshGroupedWeights(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
            SelectCommonEnvelope()
            ShowCommonWeight()
            UpdateTotals()
            RestoreDisabledControls()

            If DataGridView1.Columns(e.ColumnIndex).Name = "weight" Then
                ValidateWeights(New ValidationContext(tolValidation))
            End If
        End Sub

        Private Sub ApplyWeightFromTextBox(sender As Object, e As EventArgs) Handles txtWeightType.TextChanged

            ' Only text the user types while the box has focus is copied to the rows. When the
            ' text is set from code and the box lacks focus, nothing is written back.
            If Not txtWeightType.Focused Then
                Return
            End If
            Dim isValid = IsValidWeightText(txtWeightType.Text)
            If Not isValid Then
                ' Invalid text only turns the box to the error color, and the rows keep their
                ' current weights.
                txtWeightType.BackColor = _badValueColor
                Return
            End If
            txtWeightType.BackColor = Color.White
            Dim desiredValue = 0

            ' Integer.TryParse writes 0 into desiredValue when the text does not parse as an
            ' Int32.
            Integer.TryParse(txtWeightType.Text, desiredValue)
            Dim mailOut As MailOutDS.MailOutRow
            ' Every row of the MailOut table is given the weight, not only the rows shown in the
            ' grid.
            For Each mailOut In _mailOutDataSet.MailOut
                ' Reading or writing a field of a deleted DataRow throws, so deleted rows are
                ' skipped.
                If mailOut.RowState = DataRowState.Deleted Then
                    Continue For
                End If
                mailOut.weight = desiredValue
            Next

            UpdateTotals()
            ValidateWeights(New ValidationContext(tolValidation))

            Return
        End Sub

        Private Sub ShowHelpTooltip(sender As Object, e As MouseEventArgs) Handles pbNoReturn.MouseClick
            ' The tooltip is hidden before it is shown again, so each left click moves it to 10
            ' pixels right of and below the pointer. It stays up for 10000 ms or until the pointer
            ' leaves the control.
            If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
                Dim control = TryCast(sender, Control)

                If Not control Is Nothing Then
                    Dim tooltip = ttHelp.GetToolTip(control)

                    If Not String.IsNullOrEmpty(tooltip) Then
                        Me.ttHelp.Hide(Me)
                        Me.ttHelp.Show(tooltip, control, e.X + 10, e.Y + 10, 10000)
                    End If

                End If
            End If

        End Sub


        Private Sub HideHelpTooltip(sender As Object, e As EventArgs) Handles pbNoReturn.MouseLeave
            Me.ttHelp.Hide(Me)
        End Sub


        ''' <summary>
        ''' Marking the key press as handled discards the typed character, which makes any control
        ''' using this handler read-only from the keyboard.
        ''' </summary>
        Private Sub SuppressKeyPress(sender As Object, e As KeyPressEventArgs)
            e.Handled = True
        End Sub


        Private Sub OnTypeMailChanged(sender As Object, e As EventArgs) Handles cmbTypeMail.SelectionChangeCommitted
            ' Weights are checked again for the new mail type before the notice and return
            ' controls are switched. Both views are updated only when a mail type is actually
            ' selected.
            ValidateWeights(New ValidationContext(tolValidation))

            If cmbTypeMail.SelectedValue IsNot Nothing Then
                UpdateNoticeTypeView(GetSelectedMailType())

                UpdateNoReturnView(GetSelectedMailType())
            End If

        End Sub

        ''' <summary>
        ''' Builds a warning that names the selected mail type, the envelope types allowed for the
        ''' given category, and the outgoing mail number passed as warningText.
        ''' </summary>
        Private Sub ShowEnvelopeTypeWarning(applicableMailoutTypes As PostalMailHelper.MailCategory,
                                            warningText As String)
            Dim applicableMailoutTypeNames As String = GetAllowedEnvelopeTypes(applicableMailoutTypes)

            Dim msg As New StringBuilder

            msg.Append("На сайте Почты России, для писем с типом отправления ")
            msg.AppendFormat("""{0}"" ", PostalMailHelper.GetMailTypeName(GetSelectedMailType()))
            msg.Append("могут быть указаны только конверты с типами: ")
            msg.AppendFormat("{0}.", applicableMailoutTypeNames).AppendLine.AppendLine()
            msg.AppendFormat("Исправьте тип конверта у исходящего номер ""{0}"", ", warningText)
            msg.Append("на один из представленных выше, либо укажите другой тип отправления.")

            Alert.Warning(Me, msg.ToString())
        End Sub


        ''' <summary>
        ''' Returns display text that mirrors the arrays in IsEnvelopeAllowed, so the two must
        ''' change together. An unknown category throws NotSupportedException here, while
        ''' IsEnvelopeAllowed accepts any envelope for such a category.
        ''' </summary>
        Private Function GetAllowedEnvelopeTypes(applicableMailoutTypes As PostalMailHelper.MailCategory) As String

            Select Case applicableMailoutTypes
                Case PostalMailHelper.MailCategory.SimpleLetter
                    Return "C4, C5, C6, A6, A7, DL"
                Case PostalMailHelper.MailCategory.OrderedLetter
                    Return "C4, C5, C6, A6, A7, DL"
                Case PostalMailHelper.MailCategory.PremiumOrderedLetter
                    Return "C4, C5, DL"
                Case PostalMailHelper.MailCategory.SimpleParcel
                    Return "C4, C5, A7"
                Case PostalMailHelper.MailCategory.OrderedParcel
                    Return "C4, C5, A7"
                Case Else
                    Throw New NotSupportedException("Тип отправления не поддерживается")
            End Select

        End Function


        Private Function IsEnvelopeAllowed(row As MailOutDS.MailOutRow, applicableMailoutTypes As PostalMailHelper.MailCategory) As Boolean

            ' An empty envelope type is treated as C4. C4 appears in every list below, so a row
            ' without a type always passes.
            Dim mailoutTypeValue As String = row.type_envelope
            If String.IsNullOrEmpty(mailoutTypeValue) Then
                mailoutTypeValue = EnvelopeCodes.EnvelopeC4
            End If

            Dim availableTypeEnvelopesForSimpleLetter = New String() {EnvelopeCodes.EnvelopeC4, EnvelopeCodes.EnvelopeC5,
                EnvelopeCodes.EnvelopeC6, EnvelopeCodes.EnvelopeA6, EnvelopeCodes.EnvelopeA7, EnvelopeCodes.EnvelopeDL}

            Dim availableTypeEnvelopesForPremiumOrderdLetter = New String() {EnvelopeCodes.EnvelopeC4, EnvelopeCodes.EnvelopeC5,
                EnvelopeCodes.EnvelopeDL}

            Dim availableTypeEnvelopesForParcel = New String() {EnvelopeCodes.EnvelopeC4, EnvelopeCodes.EnvelopeC5, EnvelopeCodes.EnvelopeA7}


            ' Worked cases: a PremiumOrderedLetter row with A6 returns False because only C4, C5
            ' and DL are listed; a SimpleParcel row with DL returns False; any category not
            ' handled here returns True.
            Select Case applicableMailoutTypes
                Case PostalMailHelper.MailCategory.SimpleLetter
                    Return availableTypeEnvelopesForSimpleLetter.Contains(mailoutTypeValue)
                Case PostalMailHelper.MailCategory.OrderedLetter
                    Return availableTypeEnvelopesForSimpleLetter.Contains(mailoutTypeValue)
                Case PostalMailHelper.MailCategory.PremiumOrderedLetter
                    Return availableTypeEnvelopesForPremiumOrderdLetter.Contains(mailoutTypeValue)
                Case PostalMailHelper.MailCategory.SimpleParcel
                    Return availableTypeEnvelopesForParcel.Contains(mailoutTypeValue)
                Case PostalMailHelper.MailCategory.OrderedParcel
                    Return availableTypeEnvelopesForParcel.Contains(mailoutTypeValue)
                Case Else
                    Return True
            End Select

        End Function


        Private Function IsDeclaredValueAllowed() As Boolean
            ' A null or zero declared_amount does not count as a declared value. Only included,
            ' non-deleted rows are checked.
            Dim hasDeclaredValue = NotDeletedIncludedMail.Where(
                Function(row) Not row.Isdeclared_amountNull() AndAlso row.declared_amount <> 0).Any()

            ' With no declared value on any row, every mail type is accepted.
            If Not hasDeclaredValue Then
                Return True
            End If

            Dim orderedLetter = PostalMailHelper.MailCategory.OrderedLetter
            Dim premiumOrderedLetter = PostalMailHelper.MailCategory.PremiumOrderedLetter
            Dim orderedParcel = PostalMailHelper.MailCategory.OrderedParcel
            Dim selectedMailoutType = GetSelectedMailType()

            ' Only the three ordered categories accept declared values. For example, a
            ' SimpleParcel registry with one row declaring 500 returns False.
            Return selectedMailoutType = orderedLetter OrElse selectedMailoutType = premiumOrderedLetter OrElse selectedMailoutType = orderedParcel
        End Function

        Private Sub ShowDeclaredValueWarning()
            Dim orderedLetterName As String = PostalMailHelper.GetMailTypeName(PostalMailHelper.MailCategory.OrderedLetter)
            ' The premium category's name is written out here, while the other two names come from
            ' PostalMailHelper.GetMailTypeName.
            Dim premiumOrderedLetterName As String = "Письмо 1 кл. заказное"
            Dim orderedParcelName As String = PostalMailHelper.GetMailTypeName(PostalMailHelper.MailCategory.OrderedParcel)

            Dim msg As New StringBuilder

            msg.Append("Письма с объявленной ценностью можно отправлять ")
            msg.AppendLine("на сайт Почты России только если указаны типы отправления:")
            msg.AppendFormat(" - {0};", orderedLetterName).AppendLine()
            msg.AppendFormat(" - {0};", premiumOrderedLetterName).AppendLine()
            msg.AppendFormat(" - {0}.", orderedParcelName).AppendLine()
            msg.AppendLine()
            msg.Append("Исправьте тип отправления на один из представленных выше, ")
            msg.Append("либо уберите объявленную у исходящих писем.")

            Alert.Warning(Me, msg.ToString())
        End Sub

        ''' <summary>
        ''' The editable combo and the read-only text box take turns being visible. For simple
        ''' categories the text box shows the display text for the "without_notice" key. Otherwise
        ''' it copies the combo's text, which is the case when editing is locked because the
        ''' registry already has a russian_post_id.
        ''' </summary>
        Private Sub UpdateNoticeTypeView(selectedMailoutType As PostalMailHelper.MailCategory)
            Dim isVisible As Boolean = CanEditNoticeType()

            cmbTypeNotice.Visible = isVisible
            txtTypeNoticeReadOnly.Visible = Not isVisible

            If selectedMailoutType = PostalMailHelper.MailCategory.SimpleLetter OrElse selectedMailoutType = PostalMailHelper.MailCategory.SimpleParcel Then
                txtTypeNoticeReadOnly.Text = MailOutNotificationTypes("without_notice")
            Else
                txtTypeNoticeReadOnly.Text = cmbTypeNotice.Text
            End If
        End Sub

        ''' <summary>
        ''' Returns False once the registry has a russian_post_id, when no mail type is selected, or
        ''' when the category is SimpleLetter or SimpleParcel; otherwise returns True.
        ''' </summary>
        Private Function CanEditNoticeType() As Boolean

            If (Not String.IsNullOrEmpty(_currentRegistryRow.russian_post_id)) Then
                Return False
            End If

            If cmbTypeMail.SelectedValue = Nothing Then
                Return False
            End If

            Dim selectedMailoutType = GetSelectedMailType()

            If selectedMailoutType = PostalMailHelper.MailCategory.SimpleLetter OrElse selectedMailoutType = PostalMailHelper.MailCategory.SimpleParcel Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Matches UpdateNoticeTypeView: simple categories always yield the "without_notice" key
        ''' whatever the combo holds, so the stored value agrees with what is displayed.
        ''' </summary>
        Private Function GetNoticeTypeValue() As String
            Dim mailType = GetSelectedMailType()

            If mailType = PostalMailHelper.MailCategory.SimpleLetter OrElse mailType = PostalMailHelper.MailCategory.SimpleParcel Then
                Return "without_notice"
            Else
                Return cmbTypeNotice.SelectedValue.ToString()
            End If

        End Function

        ''' <summary>
        ''' Same switch as UpdateNoticeTypeView, but for the no-return setting. Simple categories
        ''' show the text for ReturnOption.None.
        ''' </summary>
        Private Sub UpdateNoReturnView(selectedMailoutType As PostalMailHelper.MailCategory)
            Dim isVisible As Boolean = CanEditNoReturn()
            cmbNoReturn.Visible = isVisible
            txtNoReturnReadonly.Visible = Not isVisible

            If selectedMailoutType = PostalMailHelper.MailCategory.SimpleLetter OrElse selectedMailoutType = PostalMailHelper.MailCategory.SimpleParcel Then
                txtNoReturnReadonly.Text = NoReturnTypes(PostalMailHelper.ReturnOption.None)
            Else
                txtNoReturnReadonly.Text = cmbNoReturn.Text
            End If

        End Sub

        ''' <summary>
        ''' Follows the same rules as CanEditNoticeType: a sent registry, no selected mail type, or
        ''' a simple category all lock the control.
        ''' </summary>
        Private Function CanEditNoReturn() As Boolean

            If (Not String.IsNullOrEmpty(_currentRegistryRow.russian_post_id)) Then
                Return False
            End If

            If cmbTypeMail.SelectedValue = Nothing Then
                Return False
            End If

            Dim selectedMailoutType As PostalMailHelper.MailCategory = GetSelectedMailType()

            'Возврат можно указать только для писем, которые вернуться.
            If selectedMailoutType = PostalMailHelper.MailCategory.SimpleLetter OrElse selectedMailoutType = PostalMailHelper.MailCategory.SimpleParcel Then
                Return False
            End If

            Return True

        End Function


        ''' <summary>
        ''' Simple categories always yield ReturnOption.None. Any other category takes the enum
        ''' value from the combo's SelectedValue.
        ''' </summary>
        Private Function GetNoReturnValue() As PostalMailHelper.ReturnOption
            Dim mailType = GetSelectedMailType()

            If mailType = PostalMailHelper.MailCategory.SimpleLetter OrElse mailType = PostalMailHelper.MailCategory.SimpleParcel Then
                Return PostalMailHelper.ReturnOption.None
            Else
                Return CType(cmbNoReturn.SelectedValue, PostalMailHelper.ReturnOption)
            End If

        End Function


        Private Function GetSelectedMailType() As PostalMailHelper.MailCategory
            ' With nothing selected, SimpleLetter is returned, so callers then apply simple-letter
            ' rules such as no notice and no return.
            Dim selectedValue As PostalMailHelper.MailCategory = PostalMailHelper.MailCategory.SimpleLetter

            If Not cmbTypeMail.SelectedValue Is Nothing Then
                selectedValue = CType(cmbTypeMail.SelectedValue, PostalMailHelper.MailCategory)
            End If

            Return selectedValue
        End Function

        Private Sub OpenGridRowMail(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
            ' RowIndex -1 is the column header row, so double-clicking a header does not open a
            ' mail.
            If e.RowIndex > -1 AndAlso DataGridView1.CurrentRow IsNot Nothing Then
                Dim mailId As Object = DataGridView1.CurrentRow.Cells("mail_id").Value
                If mailId IsNot Nothing Then
                    OpenMailById(mailId)
                End If
            End If
        End Sub

        Private Sub OnEditMailClick(sender As Object, e As EventArgs) Handles btnEditMailOut.Click
            If DataGridView1.CurrentRow IsNot Nothing Then
                Dim mailId As Object = DataGridView1.CurrentRow.Cells("mail_id").Value
                If mailId IsNot Nothing Then
                    OpenMailById(mailId)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any failure inside the Try is shown to the user with its error, not only a bad cast.
        ''' This includes the statistics call and EditMailRow. A DBNull id also fails the unboxing
        ''' to Guid.
        ''' </summary>
        Private Sub OpenMailById(id As Object)
            Try
                ' The id is unboxed before the statistic is sent, so an id that is not a Guid
                ' stops the method before any statistic or editing takes place.
                Dim idStr As Guid = CType(id, Guid)

                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId,
                    DMStatisticSections.ManagerPrint, Nothing)

                EditMailRow(idStr)
            Catch ex As Exception
                Alert.Error(Me, "Произошла ошибка при открытии исходящего.", ex)
            End Try
        End Sub

        Private Sub EditMailRow(mailId As Guid)
            ' VB string equality treats Nothing as equal to String.Empty, so both a null and an
            ' empty russian_post_id allow editing. Once the registry has an id, the method does
            ' nothing.
            If _currentRegistryRow.russian_post_id = String.Empty Then

                Dim rowOfEditableMailout = NotDeletedIncludedMail.FirstOrDefault(
                    Function(row) row.mail_id = mailId)

                ' Сохранить изменения в случае, если грид находится в состоянии редактирования.
                If Me.DataGridView1.IsCurrentRowDirty Then

                    Dim activeRow = Me.DataGridView1.CurrentRow

                    For Each cell As DataGridViewCell In activeRow.Cells

                        If cell.IsInEditMode Then

                            If cell.ColumnIndex = Me.DataGridView1.Columns("weight").Index Then
                                ' While a weight cell is still being edited, the mail is not
                                ' opened at all; the weight edit has to end first.
                                Return
                            End If

                            If cell.ColumnIndex = Me.DataGridView1.Columns("type_envelope").Index Then

                                ' The envelope value is copied from the active combo editor
                                ' straight into the row, then the edit is committed and ended, so
                                ' the save below sees the new value.
                                rowOfEditableMailout.type_envelope = CStr(_activeTypeEditor.SelectedValue)

                                Me.DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                Me.DataGridView1.EndEdit()

                                Exit For
                            End If

                        End If

                    Next

                End If

                If rowOfEditableMailout.RowState = DataRowState.Modified Then

                    Dim mailOutUpdates = New MailOutDS
                    ' The changed row is copied into a new dataset. AcceptChanges followed by
                    ' SetModified moves the copy from Added through Unchanged to Modified, so
                    ' MailOutBO.Update receives it as an update of an existing record rather than
                    ' an insert.
                    Dim mailOutUpdate = mailOutUpdates.MailOut.NewMailOutRow()

                    mailOutUpdate.ItemArray = rowOfEditableMailout.ItemArray

                    mailOutUpdates.MailOut.AddMailOutRow(mailOutUpdate)
                    mailOutUpdate.AcceptChanges()
                    mailOutUpdate.SetModified()

                    Try

                        MailOutBO.Update(mailOutUpdates, Nothing, Nothing)
                        ' After a successful save, the local row is marked unchanged so it no
                        ' longer counts as modified.
                        rowOfEditableMailout.AcceptChanges()

                    Catch ex As Exception

                        Alert.Error(Me, String.Format("Произошла ошибка при сохранении исходящего номер ""{0}"".", mailOutUpdate.mail_number), ex)
                        ' If the save fails, the error names the mail number and the edit dialog
                        ' is not opened.
                        Return

                    End Try

                End If

                Dim editAddressesDlg = New MailOutForm(_manprocId, mailId, WorkspaceState.CurrentUser.Id, Nothing, False, False, Nothing, 0)
                Dim dlgResult As DialogResult = editAddressesDlg.ShowDialog(Me)
                ' The dialog is disposed as soon as its result has been read.
                editAddressesDlg.Dispose()

                If dlgResult = Windows.Forms.DialogResult.OK Then

                    ' After OK, the row is read again from the store and copied over the local
                    ' row. Accepting the changes keeps the reloaded values from counting as local
                    ' edits.
                    Dim singleMailOut = MailOutBO.GetById(mailId)

                    If singleMailOut.MailOut.Any Then

                        Dim updatedMailOutRow = singleMailOut.MailOut(0)

                        rowOfEditableMailout.ItemArray = updatedMailOutRow.ItemArray
                        rowOfEditableMailout.AcceptChanges()

                        ' The edit may have changed the payment types in use, so the list is
                        ' rebuilt from the included mail. The previous choice is restored, or the
                        ' first item is selected when that value no longer exists.
                        Dim previousSelectedValue As String = CStr(cmbTypePayment.SelectedValue)
                        Dim bindingSource = New BindingSource(
                            GetPaymentTypes(NotDeletedIncludedMail), Nothing)
                        cmbTypePayment.DataSource = bindingSource
                        cmbTypePayment.DisplayMember = "Value"
                        cmbTypePayment.ValueMember = "Key"

                        cmbTypePayment.SelectedValue = previousSelectedValue
                        If cmbTypePayment.SelectedIndex = -1 AndAlso cmbTypePayment.Items.Count > 0 Then
                            cmbTypePayment.SelectedIndex = 0
                        End If

                        ' The reloaded row can change the shared envelope, the shared weight and
                        ' the totals, so all three are recomputed.
                        SelectCommonEnvelope()
                        ShowCommonWeight()
                        UpdateTotals()

                    End If


                End If
            End If

        End Sub

        ''' <summary>
        ''' Entering the send-date box runs the same handler as a completed mask.
        ''' </summary>
        Private Sub ForwardMaskedTextEvent(sender As Object, e As EventArgs) Handles mtbSendDate.Enter
            OnSendDateMaskComplete(DirectCast(sender, MaskedTextBox), e)
        End Sub

    End Class

End Namespace
