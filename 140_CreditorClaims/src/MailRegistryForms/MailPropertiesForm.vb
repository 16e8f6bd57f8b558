' A modal WinForms editor that registers or edits a mail record of one of three kinds (agreement,
' order or other document) and manages the files stored in that record's case folder. Load builds
' or fetches a MailOtherDS row, and FillControls adapts the layout to the type and copies the row
' into the controls. While the user edits, every change re-runs ValidateForm to enable OK; OK
' checks permissions, builds a log text by comparing the row with the controls, writes the
' controls back with ApplyValues, saves the row and then copies pending files. Added files wait in
' _addedFiles until OK, while deleting a stored file removes it from disk at once; FormClosing
' then records whether any file is attached.
Imports System.Runtime.InteropServices
Imports System.IO

Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase

Namespace MailRegistryForms
Public Class MailPropertiesForm

#Region "Declarations"
    ''' <summary>
    ''' Empty means no record yet; for a new record Load replaces it with the new row's mail_id, so
    ''' GetFolderPath and FormClosing can use it.
    ''' </summary>
    Private _mailId As Guid = Guid.Empty
    ''' <summary>
    ''' Case the record belongs to; used for numbering, the file folder, permission lookup and the
    ''' log.
    ''' </summary>
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' Compared with DBCommon.MailTypeEnum values; it picks the number source, the layout, the
    ''' validation rules and the stored document_type.
    ''' </summary>
    Private ReadOnly _mailType As Integer
    Private _dataSet As MailOtherDS
    ''' <summary>
    ''' True when the constructor got Guid.Empty as mailId; decides between the creation and change
    ''' log texts and the permission checked on OK.
    ''' </summary>
    Private ReadOnly _isNew As Boolean
    ''' <summary>
    ''' When set, Load creates a fresh row but keeps the given mailId, so files already in that
    ''' record's folder are loaded as pending additions.
    ''' </summary>
    Private ReadOnly _attachExisting As Boolean
    Private _linkedId As Guid
    Private _row As MailOtherDS.MailOtherRow
    ''' <summary>
    ''' Files picked in this session that are not yet copied into the case folder; btnOk_Click saves
    ''' and clears them, and FormClosing skips its flag update while any remain.
    ''' </summary>
    Private _addedFiles As New List(Of ItemListFile)
    ''' <summary>
    ''' Stays empty unless logging is enabled in settings; then it holds the "created" or "changed"
    ''' action text passed to SaveLog.
    ''' </summary>
    Private _logAction As String = String.Empty
    Private _logDescription As String = String.Empty
    ''' <summary>
    ''' Concatenated "file name, location" texts of files added this session; lblDelete_Click cuts a
    ''' file's text back out if that file is removed before saving.
    ''' </summary>
    Private _addedAttachments As String = String.Empty
    Private _deletedAttachments As String = String.Empty
    ''' <summary>
    ''' Set by the description builders when a logged field differs, or always for a new record;
    ''' SaveLog writes nothing while it is False.
    ''' </summary>
    Private _hasChanges As Boolean = False
    Private _isReady As Boolean = True
    ''' <summary>
    ''' Filled only in enterprise mode; every permission check in this form passes it together with
    ''' the current user.
    ''' </summary>
    Private ReadOnly _projectGroup As Global.GARTARO.Domain.ProjectGroup
#End Region

#Region "Constructor"
    Public Sub New(ByVal manProcId As Guid, ByVal mailId As Guid, ByVal mailType As Integer, ByVal linkedId As Guid, Optional ByVal attachExisting As Boolean = False)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' 96 by 96 with Dpi mode makes the designer sizes scale with the screen DPI.
        AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        'Add any initialization after the InitializeComponent() call.

        'Initialize the relevant private variables
        _manProcId = manProcId
        _mailId = mailId
        _mailType = mailType
        _linkedId = linkedId

        ' A record counts as new exactly when no id was passed, whatever attachExisting says.
        _isNew = mailId = Guid.Empty
        _attachExisting = attachExisting

        If Global.OBVEVO.Common.Settings.Instance.ASaveLog Then
            If _isNew Then
                _logAction = "Создана запись "
            Else
                _logAction = "Изменена запись "
            End If
        End If

        ' The recipient picker is set up for every type, although FillControls hides it for orders
        ' and other documents.
        linkRecipient.Init(New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup), False)

        If Global.OBVEVO.Common.Common.g_IsEnterprise Then
            ' Looked up once here, so later permission checks use the project group of the case as
            ' it was when the form opened.
            _projectGroup = Global.GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)

        End If

        'Send AnalyticsScreen
        Global.OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)

    End Sub
#End Region

    Private Sub FormMailProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs in two modes: a new or attach-existing record gets a fresh row with the next
        ' number, while an existing record is fetched by id and type.
        CenterToParent()
        _dataSet = New MailOtherDS
        Dim nextNumber As Long
        If _isNew OrElse _attachExisting Then
            ' The new row is added to _dataSet only after manproc_id and mail_number are set, so
            ' the saved row already carries both.
            _row = BO.MailOtherBO.NewMailOtherRow(_dataSet)

            If _attachExisting Then
                ' _mailId still holds the id passed in here, so the folder read is that of the
                ' existing record, and its files will be copied again on OK.
                _addedFiles.AddRange(LoadFiles(GetFolderPath(True)))
                lstItems.Items.AddRange(_addedFiles.ToArray)
            Else
                ' Taking the id from the new row ties the case folder and FormClosing to the
                ' record about to be created.
                _mailId = _row.mail_id
            End If
            ' Only MailAgreement, MailOrder and MailOther get a number. Any other type leaves nextNumber at 0, which is
            ' stored as the number.
            Select Case _mailType
                Case DBCommon.MailTypeEnum.MailAgreement
                    nextNumber = BO.Mail.MailAgreementBO.GetNextMailNumber(_manProcId)
                Case DBCommon.MailTypeEnum.MailOrder
                    nextNumber = BO.MailOrderBO.GetNextMailNumber(_manProcId)
                Case DBCommon.MailTypeEnum.MailOther
                    nextNumber = BO.MailOtherBO.GetNextMailNumber(_manProcId)
            End Select
            DBCommon.SetDbValue(_row, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
            ' The Long from GetNextMailNumber is stored as text, so the number box starts with,
            ' for example, "15".
            DBCommon.SetDbValue(_row, "mail_number", nextNumber, DBCommon.DBTypeEnum.String)
            _dataSet.MailOther.AddMailOtherRow(_row)

        Else
            _dataSet = BO.MailOtherBO.GetByIdAndType(_mailId, _mailType)
            ' Only the first row of the fetched set is edited.
            _row = _dataSet.MailOther.Item(0)

            ' Stored files only populate the list here, not _addedFiles, so they are not copied
            ' again on OK.
            lstItems.Items.AddRange(LoadFiles(GetFolderPath(True)).ToArray)
            AccessInspector.GetRowAuthor(_row)
        End If
        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        FillControls()

        ' Validating at once disables OK when the loaded or new record lacks required values, such
        ' as an empty name on a new record.
        btnOk.Enabled = ValidateForm()

        txtMailNumber.Select()
    End Sub

    ''' <summary>
    ''' Moves target to source's vertical position plus offset; only Top changes, Left and size stay
    ''' as designed.
    ''' </summary>
    Private Sub AlignTop(ByVal target As Control, ByVal source As Control, Optional ByVal offset As Integer = 0)
        target.Top = source.Top + offset
    End Sub

    ''' <summary>
    ''' Adapts titles, labels and layout to the mail type and then copies the row's fields into the
    ''' controls; any other type keeps the designer layout and title.
    ''' </summary>
    Private Sub FillControls()

        '
        '   Получаем данные договора или приказа или запроса
        '
        Select Case _mailType

            '   Договор
            Case DBCommon.MailTypeEnum.MailAgreement
                Text = "Регистрация договора"

                ' Only agreements show the amount and recipient row; the other two types hide them
                ' and close the gap.
                lblDogovorSumma.Visible = True
                lblContact.Visible = True
                linkRecipient.Visible = True
                txtAmount.Visible = True
                lblNumber.Text = "№ Договора:"
                lblDocumentName.Text = "Предмет договора:"
                '
                '   Приказ
                '
            Case DBCommon.MailTypeEnum.MailOrder
                Text = "Регистрация приказа"

                linkRecipient.Visible = False
                txtAmount.Visible = False
                lblNumber.Text = "№ Приказа:"
                lblDocumentName.Text = "Наименование:"

                AlignTop(lblSendDate, lblContact)
                ' MailOrder and MailOther hide the recipient row, so the date moves up into its place. This
                ' reads linkRecipient.Top, so it must run before linkRecipient is moved below.
                ' With the designer values the date label and box go to 67 and 64, and the picker
                ' button to 66.
                AlignTop(mtbSendDate, linkRecipient)
                AlignTop(dtpSendDate, linkRecipient, 2)

                ' The vertical distance between the number row and the name row, reused so notes
                ' sit one row below the moved date, just as the name sits below the number.
                Dim orderOffset As Integer = txtDocumentName.Top - txtMailNumber.Top
                AlignTop(lblNotes, lblSendDate, orderOffset)
                AlignTop(txtNotes, mtbSendDate, orderOffset)

                ' The hidden picker is parked at a fixed position after its old Top has been used
                ' to place the date controls.
                linkRecipient.Top = 104

            Case DBCommon.MailTypeEnum.MailOther
                Text = "Прочие документы"

                linkRecipient.Visible = False
                txtAmount.Visible = False
                lblNumber.Text = "№ :"
                lblDocumentName.Text = "Наименование:"

                AlignTop(lblSendDate, lblContact)
                AlignTop(mtbSendDate, linkRecipient)
                AlignTop(dtpSendDate, linkRecipient, 2)

                ' Same row spacing as for orders, so both types share one compact layout.
                Dim otherOffset As Integer = txtDocumentName.Top - txtMailNumber.Top
                AlignTop(lblNotes, lblSendDate, otherOffset)
                AlignTop(txtNotes, mtbSendDate, otherOffset)

                linkRecipient.Top = 104

        End Select

        txtMailNumber.Text = DBCommon.StringDBValue(_row, "mail_number", DBCommon.DBTypeEnum.String)
        txtDocumentName.Text = DBCommon.StringDBValue(_row, "document_name", DBCommon.DBTypeEnum.String)
        ' Read with the Decimal type, so the box shows the same text form that
        ' BuildChangeDescription later compares against.
        txtAmount.Text = DBCommon.StringDBValue(_row, "summ", DBCommon.DBTypeEnum.Decimal)
        txtNotes.Text = DBCommon.StringDBValue(_row, "notes", DBCommon.DBTypeEnum.String)
        linkRecipient.txtText.Text = DBCommon.StringDBValue(_row, "contact_name", DBCommon.DBTypeEnum.String)
        ' A null send date leaves the masked box empty, so the date can stay unset.
        If _row.Issend_dateNull() Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = _row.send_date.ToShortDateString
        End If
    End Sub

#Region " Control event handlers "

    ''' <summary>
    ''' Fills the recipient text from a picked contact or debtor row; other row types leave the name
    ''' empty.
    ''' </summary>
    Private Sub linkRecipient_Selected(ByVal sender As OBVEVO.UIBase.UCObjectPicker, ByVal row As DataRow) Handles linkRecipient.Selected
        Dim address As String = String.Empty
        Dim recipientName As String = String.Empty
        If TypeOf row Is ContactDS.ContactRow Then
            Dim contact As ContactDS.ContactRow = row

            recipientName = GetContactName(contact)
            ' The second address is preferred when it is non-null and non-empty, and the first is
            ' used otherwise; debtors follow the same rule.
            If contact.Isa_address2Null = False AndAlso contact.a_address2.Length > 0 Then
                address = StringUtils.Address(contact.post_index2, contact.region2, contact.city2, contact.a_address2, AddressForm.Full)
            Else
                address = StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, AddressForm.Full)
            End If
        ElseIf TypeOf row Is DeptorDS.DeptorRow Then
            Dim debtor As DeptorDS.DeptorRow = row

            recipientName = debtor.fullname

            If debtor.Isa_address2Null = False AndAlso debtor.a_address2.Length > 0 Then
                address = StringUtils.Address(debtor.post_index2, debtor.region2, debtor.city2, debtor.a_address2, AddressForm.Full)
            Else
                address = StringUtils.Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, AddressForm.Full)
            End If
        End If
        ' Collapses one empty address part, for example "123, , City" becomes "123, City".
        address = address.Replace(", , ", ", ")
        linkRecipient.txtText.Text = recipientName
        ' Validation reruns because the picker's text just changed.
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Function GetContactName(ByVal contact As ContactDS.ContactRow) As String
        ' A null or empty short name falls back to the full name that ContactBO builds from the
        ' row.
        If (contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname)) Then
            Return BO.ContactBO.GetFullName(contact)
        Else
            Return contact.shortname
        End If
    End Function

#End Region

#Region " Control validation methods "

    ''' <summary>
    ''' Returns True only when every check registered for the current type passes; failures are
    ''' reported through tolValidation.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim context As New ValidationContext(tolValidation)
        context.ValidateRequired(txtMailNumber, -1, False)
        Select Case _mailType
            Case 6
                ' Type 6 is refused with an exception, so a form opened with it fails on its first
                ' validation in Load.
                Throw New Exception("Устарело")
            Case DBCommon.MailTypeEnum.MailAgreement
                ' Agreements need an amount of at least 0.01, plus a name and a valid send date.
                context.ValidateCurrency(txtAmount, 0.01, Double.MaxValue)
                context.ValidateRequired(txtDocumentName, -1, False)
                context.ValidateDate(mtbSendDate, False)
            Case DBCommon.MailTypeEnum.MailOrder, DBCommon.MailTypeEnum.MailOther
                context.ValidateRequired(txtDocumentName, -1, False)
                context.ValidateDate(mtbSendDate, False)
            ' Types 1 and 2 add no checks beyond the required number.
            Case 1
            Case 2
        End Select
        Return context.Validated
    End Function

    ''' <summary>
    ''' One handler for all edited fields keeps OK's enabled state current after every keystroke or
    ''' pick.
    ''' </summary>
    Private Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmount.TextChanged, txtDocumentName.TextChanged, txtMailNumber.TextChanged, mtbSendDate.TextChanged, linkRecipient.TextChanged
        btnOk.Enabled = ValidateForm()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: permissions, then the log text from the unchanged row, then ApplyValues,
    ''' then the database write, then the file copy.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim isAllowed As Boolean
        Try
            If Global.OBVEVO.Common.Common.g_IsEnterprise Then

                ' Denied by default, so a failing lookup never counts as allowed; new records need
                ' Create and existing ones Update.
                isAllowed = False
                If _isNew Then
                    isAllowed = Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else
                    isAllowed = Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Update)

                End If
                If isAllowed = False Then
                    Alert.Warning(Me, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If

            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Clearing the dialog result keeps a modal form open after the error.
            DialogResult = DialogResult.None
            Exit Sub
        End Try
        If _isNew Then
            ' The log text must be built before ApplyValues, because it compares the row's stored
            ' values with the controls, and after ApplyValues they would always match.
            _logDescription = BuildCreationDescription()
        Else
            _logDescription = BuildChangeDescription()
        End If

        ApplyValues(sender, e)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Attach-existing records are inserted as new rows even though their id was supplied.
            If _isNew OrElse _attachExisting Then
                BO.MailOtherBO.Create(_dataSet, Nothing)
            Else
                BO.MailOtherBO.Update(_dataSet)
            End If
            ' Logging happens only when enabled in settings and MaxDebtors is 0, and SaveLog
            ' itself also requires _hasChanges.
            If Global.OBVEVO.Common.Settings.Instance.ASaveLog AndAlso Global.CreditorClaims.Launcher.Host.MaxDebtors = 0 Then
                SaveLog()
            End If
            For Each fileInfo As ItemListFile In _addedFiles
                ' Files are copied only after the row is saved; if the save throws, the list stays
                ' filled and the user can retry.
                fileInfo.Save(GetFolderPath(True))
            Next
            ' An empty list tells FormClosing that all files are stored, so it may update the
            ' pinned-file flag.
            _addedFiles.Clear()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            DialogResult = DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub ApplyValues(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Values are written only when the form validates, so an invalid form leaves the row as
        ' loaded.
        If ValidateForm() = True Then

            DBCommon.SetDbValue(_row, "mail_number", txtMailNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_row, "document_name", txtDocumentName.Text, DBCommon.DBTypeEnum.String)

            DBCommon.SetDbValue(_row, "contact_name", linkRecipient.txtText.Text, DBCommon.DBTypeEnum.String)
            ' An empty or invalid date is stored as null instead of leaving the old value.
            If ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(_row, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.DateTime)
            Else
                DBCommon.SetDbValue(_row, "send_date", Nothing, DBCommon.DBTypeEnum.DateTime)
            End If

            ' The amount is written even for types that hide it, from whatever the hidden box
            ' holds.
            DBCommon.SetDbValue(_row, "summ", txtAmount.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(_row, "notes", txtNotes.Text, DBCommon.DBTypeEnum.String)
            ' document_type records the mail type the form was opened with.
            DBCommon.SetDbValue(_row, "document_type", _mailType, DBCommon.DBTypeEnum.Integer)
        End If
    End Sub


    ''' <summary>
    ''' Lists every file directly in the folder; a null or empty path, or a missing folder, gives an
    ''' empty list, and subfolders are not read.
    ''' </summary>
    Private Function LoadFiles(ByVal folderPath As String) As List(Of ItemListFile)
        Dim files As New List(Of ItemListFile)
        If Not [String].IsNullOrEmpty(folderPath) Then
            Dim folder As New DirectoryInfo(folderPath)
            If folder.Exists Then
                For Each file As FileInfo In folder.GetFiles()
                    files.Add(New ItemListFile(file.FullName))
                Next
            End If
        End If
        Return files
    End Function

    Private Sub lstItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItems.SelectedIndexChanged
        Dim list As ListBox = CType(sender, ListBox)
        If list.SelectedItem IsNot Nothing Then
            Dim item As ItemListFile = CType(list.SelectedItem, ItemListFile)
            ' Only TEXTUAL items that are not ".gif" are shown as their own image; every other
            ' item shows the generic preview icon.
            If item.FileType = ItemListFile.FileTypes.TEXTUAL AndAlso Path.GetExtension(item.FullFilePath) <> ".gif" Then
                PreviewBox.Image = item.AFile
            Else
                PreviewBox.Image = IconList.GetImage("preview.png")
            End If
        End If
    End Sub

    Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem IsNot Nothing Then
            ' Opens the file with the shell's default program for its type.
            Process.Start(CType(lstItems.SelectedItem, ItemListFile).FullFilePath)
        End If

    End Sub

    ''' <summary>
    ''' Needs the Delete permission in enterprise mode before removing anything.
    ''' </summary>
    Private Sub lblDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDelete.Click
        Try
            If Global.OBVEVO.Common.Common.g_IsEnterprise Then
                If Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) = False Then

                    Alert.Warning(Me, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try
        If lstItems.SelectedItem IsNot Nothing Then
            Dim target As ItemListFile = CType(lstItems.SelectedItem, ItemListFile)
            ' A file added this session only leaves the pending list, and its text is cut out of
            ' _addedAttachments so the log does not report it.
            If _addedFiles.Contains(target) Then
                _addedFiles.Remove(target)
                Dim addedText As String = "файл с именем " & target.FileName & ", расположен: " & target.FilePath
                Dim addedPos As Integer = _addedAttachments.IndexOf(addedText)
                If addedPos >= 0 Then
                    _addedAttachments = _addedAttachments.Remove(addedPos, addedText.Length)
                End If
            Else
                If Not Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", CType(lstItems.SelectedItem, ItemListFile).FileName)) Then
                    Exit Sub
                End If
                ' A stored file is deleted from disk at once, after confirmation, even if the form
                ' is later cancelled.
                IO.File.Delete(target.FullFilePath)
                _deletedAttachments &= target.FullFilePath
            End If

            lstItems.Items.Remove(target)

        End If
    End Sub


    ''' <summary>
    ''' Adding files needs the Update permission, not Create, even on a new record.
    ''' </summary>
    Private Sub lblAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAdd.Click
        Try
            If Global.OBVEVO.Common.Common.g_IsEnterprise Then
                If Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Update) = False Then

                    Alert.Warning(Me, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try
        Using fileDialog As New OpenFileDialog()
        fileDialog.Multiselect = True
        If fileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            For Each fname As String In fileDialog.FileNames
                Dim item As New ItemListFile(fname)
                _addedFiles.Add(item)
                ' Each added file appends the same text that lblDelete_Click looks for when
                ' removing it.
                _addedAttachments &= "файл с именем " & item.FileName & ", расположен: " & item.FilePath
                lstItems.Items.Add(item)
            Next
            ' Selecting the last added file raises SelectedIndexChanged, which shows its preview.
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
        End Using
    End Sub

    Private Sub lblDelete_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDelete.MouseEnter
        Dim label As Label = CType(sender, Label)
        label.Image = IconList.GetImage("TDelete2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblAdd_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAdd.MouseEnter
        Dim label As Label = CType(sender, Label)
        label.Image = IconList.GetImage("TAddElement2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblAdd_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAdd.MouseLeave
        Dim label As Label = CType(sender, Label)
        label.Image = IconList.GetImage("TAddElement.png")
        label.ForeColor = Color.Black
    End Sub

    Private Sub lblDelete_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDelete.MouseLeave
        Dim label As Label = CType(sender, Label)
        label.Image = IconList.GetImage("TDelete.png")
        label.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' "  .  ." is how the date mask looks when empty.
    ''' </summary>
    Private Sub mtbSendDate_Enter(ByVal sender As MaskedTextBox, ByVal e As System.EventArgs) Handles mtbSendDate.Enter
        If sender.Text = "  .  ." Then
            ' Deferred with BeginInvoke so the caret goes to the start after focus handling
            ' finishes, instead of where the click placed it.
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Builds the change log text field by field: an unchanged field adds a plain "label value"
    ''' part, while a changed one adds "changed from old to new"; a name, recipient, date, amount or
    ''' notes change, or any added attachment, sets _hasChanges.
    ''' </summary>
    Public Function BuildChangeDescription() As String
        Dim description As String = String.Empty
        Dim typeText As String = String.Empty
        Dim nameText As String = "изменено наименование"

        If _mailType = DBCommon.MailTypeEnum.MailAgreement Then
            typeText = "договора "
            nameText = "изменен предмет договора"
        ElseIf _mailType = DBCommon.MailTypeEnum.MailOrder Then
            typeText = "приказа "
        End If

        ' For example, a stored number 12 with 12a typed gives "Изменен номер договора с 12 на
        ' 12a" for an agreement.
        If _row.mail_number.Equals(txtMailNumber.Text) Then
            description &= "Номер " & typeText & txtMailNumber.Text
        Else
            description &= "Изменен номер " & typeText & "с " & _row.mail_number & " на " & txtMailNumber.Text
        End If

        If (_row.document_name.Equals(txtDocumentName.Text)) Then
            description &= ", " & txtDocumentName.Text
        Else
            description &= ", " & nameText & " с " & _row.document_name & " на " & txtDocumentName.Text
            _hasChanges = True
        End If

        If (_row.contact_name.Equals(linkRecipient.txtText.Text)) Then
            description &= ", отправитель " & linkRecipient.txtText.Text
        Else
            description &= ", изменен отправитель с " & _row.contact_name & " на " & linkRecipient.txtText.Text
            _hasChanges = True
        End If

        ' Three cases: a valid date equal to the stored one, a valid date replacing a stored one,
        ' and a valid date where none was stored; an invalid or empty date adds nothing.
        If ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not _row.Issend_dateNull AndAlso _row.send_date.ToShortDateString.Equals(mtbSendDate.Text) Then
            description &= ", дата отправления " & mtbSendDate.Text
        ElseIf Not _row.Issend_dateNull AndAlso ValidationContext.DateIsValid(mtbSendDate, False) Then
            description &= ", изменена дата получания с " & _row.send_date.ToShortDateString & " на " & mtbSendDate.Text
            _hasChanges = True
        ElseIf ValidationContext.DateIsValid(mtbSendDate, False) Then
            description &= ", изменена дата получания на " & mtbSendDate.Text
            _hasChanges = True
        End If

        ' The amount is compared only when one is stored, using the same Decimal text form that
        ' FillControls put in the box.
        If (Not _row.IssummNull) Then
            If (DBCommon.StringDBValue(_row, "summ", DBCommon.DBTypeEnum.Decimal).Equals(txtAmount.Text)) Then
                description &= ", сумма " & txtAmount.Text
            Else
                description &= ", изменене сумма с " & _row.summ & " на " & txtAmount.Text
                _hasChanges = True
            End If
        End If

        If (_row.notes.Equals(txtNotes.Text)) Then
            description &= ", заметки " & txtNotes.Text
        Else
            description &= ", изменены заметки с " & _row.notes & " на " & txtNotes.Text
            _hasChanges = True
        End If

        If Not _addedAttachments.Equals(String.Empty) Then
            description &= ", добавлено вложение: " & _addedAttachments
            _hasChanges = True
        End If

        If Not _deletedAttachments.Equals(String.Empty) Then
            description &= ", удалено вложение: " & _deletedAttachments
        End If
        Return description
    End Function

    ''' <summary>
    ''' Creation always counts as a change, so a new record is logged whenever logging runs; only
    ''' non-empty fields and a valid date are listed.
    ''' </summary>
    Public Function BuildCreationDescription() As String
        Dim description As String = String.Empty
        _hasChanges = True
        Dim typeText As String = String.Empty
        Dim nameText As String = "наименование"
        If _mailType = DBCommon.MailTypeEnum.MailAgreement Then
            typeText = "договора "
            nameText = "предмет договора"

        ElseIf _mailType = DBCommon.MailTypeEnum.MailOrder Then
            typeText = "приказа "
        End If

        If txtMailNumber.Text <> String.Empty Then
            description &= "Номер " & typeText & txtMailNumber.Text
        End If

        If (txtDocumentName.Text <> String.Empty) Then
            description &= ", " & nameText & txtDocumentName.Text
        End If

        If (linkRecipient.txtText.Text <> String.Empty) Then
            description &= ", получатель " & linkRecipient.txtText.Text
        End If

        If ValidationContext.DateIsValid(mtbSendDate, False) Then
            description &= ", дата отправки " & mtbSendDate.Text
        End If

        If (txtAmount.Text <> String.Empty) Then
            description &= ", сумма " & txtAmount.Text
        End If

        If (txtNotes.Text <> String.Empty) Then
            description &= ", заметки " & txtNotes.Text
        End If

        If Not _addedAttachments.Equals(String.Empty) Then
            description &= ", добавлено вложение: " & _addedAttachments
            _hasChanges = True
        End If
        Return description
    End Function

    Private Sub SaveLog()
        ' Writes one log entry for the row with the action and description built in btnOk_Click,
        ' under the current user and case.
        If _hasChanges Then
            Dim logs As New LogsController
            logs.AddLogsToRow(_row, _logAction, _logDescription, Global.CreditorClaims.WorkspaceState.CurrentUser.Id, _manProcId)
            logs.SaveLogsToDB(Nothing)

        End If
    End Sub

    Private Sub FormMailProps_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Skipped when no id exists or when added files were never stored, such as after cancel,
        ' so the flag only changes when the folder matches the list.
        If _mailId = Guid.Empty OrElse _addedFiles.Any Then
            Exit Sub
        End If


        ' The flag follows the visible list, so deleting the last stored file clears it.
        BO.MailOtherBO.UpdateHasPinnedFile(_mailId, lstItems.Items.Count > 0, Nothing)

    End Sub

    ''' <summary>
    ''' Resolves the case folder from the case, record id and type; every call here passes True, so
    ''' the folder is created if it is missing.
    ''' </summary>
    Private Function GetFolderPath(Optional ByVal create As Boolean = True) As String
        Return Global.App.Interop.CorrespondenceFolders.GetOrCreateCaseFolder(_manProcId, _mailId, CType(_mailType, DBCommon.MailTypeEnum), create)
    End Function


End Class
End Namespace
