' Dialog for creating, editing or cloning a user document template: it fills the category, mail
' type and blank selectors from the business objects, prepares the template file and writes the
' database record. The constructor taking a TemplateRequest stores the request and runs DoInit,
' which loads the source document for edit and clone modes and clears _canShow when it is missing,
' so the Load handler closes the form. On either confirm button, PrepareTemplateFile runs first to
' set _templateFile or _createFailed, then Save writes the record, and the form stays open if
' either step fails. ValidateInput reruns on relevant edits and enables both confirm buttons only
' when every check passes.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Reports
Imports OBVEVO.FM
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class DocumentTemplateForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Bundles what the caller passes in: the source values row (its document id, group, procedure
    ''' and action), the mode, and an optional category name that InitCategorySelector preselects
    ''' when it is not empty.
    ''' </summary>
    Public Class TemplateRequest

        Public Row As DocumentGroupValuesDS.DocumentGroupValuesRow
        Public Mode As TemplateMode
        Public GroupName As String = String.Empty
        Public Sub New(valuesRow As DocumentGroupValuesDS.DocumentGroupValuesRow _
            , templateMode As TemplateMode _
            , Optional categoryName As String = "")
            Row = valuesRow
            Mode = templateMode
            GroupName = categoryName
        End Sub
    End Class


    Public Enum TemplateMode
        NewTemplate = 0
        EditTemplate = 1
        CloneTemplate = 2
    End Enum


    ''' <summary>
    ''' Fixed by DoInit; it decides whether Save updates or inserts and whether PrepareTemplateFile
    ''' touches the file at all.
    ''' </summary>
    Private _mode As TemplateMode

    Private _documentId As Guid = Guid.Empty
    ''' <summary>
    ''' Cleared when the source document is not found during construction; the form cannot close
    ''' itself from the constructor, so EnsureShowDefault closes it on Load.
    ''' </summary>
    Private _canShow As Boolean = True
    ''' <summary>
    ''' Stored path of the template file: taken from the existing row in edit mode, set by
    ''' PrepareTemplateFile otherwise, then passed to CreateTemplate.
    ''' </summary>
    Private _templateFile As String
    ''' <summary>
    ''' Set only by the Save-and-edit button so the caller, through IsOpenDocument, knows to open
    ''' the saved document.
    ''' </summary>
    Private _openDocument As Boolean = False
    ''' <summary>
    ''' Reset at the start of each PrepareTemplateFile and set when CreateFile throws, so a confirm
    ''' click stops before Save.
    ''' </summary>
    Private _createFailed As Boolean = False

    Private _request As TemplateRequest = Nothing

    ''' <summary>
    ''' Sentinel first item of the blank selector meaning the template is not placed on a blank;
    ''' Save compares against it to decide onblank.
    ''' </summary>
    Private Const NoBlankText As String = "Без бланка"

    Public Sub New()
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub


#Region " СОЗДАНИЕ И ИНИЦИАЛИЗАЦИЯ "
    Public ReadOnly Property TemplateFile() As String
        Get
            Return _templateFile
        End Get
    End Property

    Public ReadOnly Property IsOpenDocument() As Boolean
        Get
            Return _openDocument
        End Get
    End Property

    Public ReadOnly Property DocumentID() As Guid
        Get
            Return _documentId
        End Get
    End Property

    Private Sub New(valuesRow As DocumentGroupValuesDS.DocumentGroupValuesRow _
        , mode As TemplateMode _
        , Optional request As TemplateRequest = Nothing)
        ' _request must be assigned before DoInit, because InitCategorySelector reads its
        ' GroupName.
        Me.New()

        _request = request

        DoInit(valuesRow, mode)
    End Sub

    Public Sub New(request As TemplateRequest)
        Me.New(request.Row, request.Mode, request)
    End Sub

    Private ReadOnly Property TemplateName() As String
        Get
            Return tbName.Text.Trim
        End Get
    End Property
    ''' <summary>
    ''' Preview name shown in tbFileName while the user types, built from the trimmed name with a
    ''' .doc extension.
    ''' </summary>
    Private ReadOnly Property TemplateFileFullName() As String
        Get
            Return _
                TemplatesFM.VisibleTemplateFileName(TemplateName) + ".doc"
        End Get
    End Property

    Private Sub DoInit(valuesRow As DocumentGroupValuesDS.DocumentGroupValuesRow _
        , mode As TemplateMode)

        ' Lets a successful OK click close the dialog with an OK result; btnOK_Click sets None to
        ' keep it open on failure.
        btnOK.DialogResult = DialogResult.OK

        _mode = mode

        ' The selectors are filled before the document row is read so that the SelectedItem and
        ' SelectedIndex assignments below can find their items.
        InitBlankSelector()
        InitCategorySelector()
        InitMailTypeSelector()

        If _mode = TemplateMode.EditTemplate Then

            _documentId = valuesRow.document_id
            Dim ds As DocumentDS = DocumentBO.GetById(_documentId)
            Dim row As DocumentDS.DocumentRow = Nothing
            If ds.Document.Rows.Count > 0 Then
                row = CType(ds.Document.Rows(0), DocumentDS.DocumentRow)
            Else
                Alert.Warning(Me, "Шаблон пользовательского документа не найден в базе.")
                _canShow = False
                Return
            End If
            Text &= " – " & row.name
            tbName.Text = row.name
            tbFileName.Text = TemplatesFM.VisibleTemplateFileName(row.template)
            _templateFile = row.template

            ' IndexOf returns -1 when the group is not among the visible categories, which leaves
            ' the category unselected.
            cbCategory.SelectedIndex = cbCategory.Items.IndexOf(valuesRow.groupname)

            SetMailType(row)
            tbComments.Text = row.description
            If row.onblank Then cbBlanks.SelectedItem = DocumentBO.GetNameById(row.blank_id)

        Else
            If _mode = TemplateMode.CloneTemplate Then

                Dim ds As DocumentDS = DocumentBO.GetById(valuesRow.document_id)
                If ds.Document.Rows.Count > 0 Then
                    Dim row As DocumentDS.DocumentRow = CType(ds.Document.Rows(0), DocumentDS.DocumentRow)

                    ' The clone gets a fresh unique name derived from the source name; the source
                    ' file itself is copied later in PrepareTemplateFile.
                    tbName.Text = DocumentBO.GenerateNewTemplateName(row.name, 1000, True)
                    If row.onblank Then cbBlanks.SelectedItem = DocumentBO.GetNameById(row.blank_id)
                    SetMailType(row)
                    cbCategory.SelectedIndex = cbCategory.Items.IndexOf(valuesRow.groupname)

                Else
                    Alert.Warning(Me, "Шаблон системного документа не найден в базе.")
                    _canShow = False
                End If

            Else
                tbName.Text = DocumentBO.GenerateNewTemplateName("Новый шаблон", 1000, False)
            End If
            ' Both new and clone modes end up with this title suffix, which
            ' DocumentTemplateForm_Shown checks before offering the add-in install.
            Text &= " – Новый шаблон"
        End If


        ' Only a brand-new template keeps the panel for choosing between a blank file and an
        ' existing file.
        SetOpeningMode(_mode = TemplateMode.NewTemplate)

        ' Runs once at start so the confirm buttons reflect the prefilled values before the user
        ' edits anything.
        ValidateInput(False)
    End Sub

    ''' <summary>
    ''' Maps the stored mail type code to the selector index: 2 goes to 0, 4 to 1, 5 to 2; a null or
    ''' any other code keeps the default index 0 set by InitMailTypeSelector. Save applies the
    ''' reverse mapping.
    ''' </summary>
    Private Sub SetMailType(documentRow As DocumentDS.DocumentRow)
        If documentRow.Ismail_typeNull Then Return
        Select Case documentRow.mail_type
            Case 2
                'Исходящая корреспонденция
                cbMailType.SelectedIndex = 0
            Case 4
                'Реестр приказов
                cbMailType.SelectedIndex = 1
            Case 5
                'Реестр прочих документов
                cbMailType.SelectedIndex = 2
            Case Else
                'Не является корреспонденцией
                Return
        End Select
    End Sub

    ''' <summary>
    ''' In edit and clone modes the file-creation panel is removed and the form shrinks by its
    ''' height; checking rbCreateNew fires its CheckedChanged handler, which disables the base-file
    ''' path and link.
    ''' </summary>
    Private Sub SetOpeningMode(Optional isNew As Boolean = True)
        If Not isNew Then
            pnlMain.Controls.Remove(pnlCreateFile)
            Height -= pnlCreateFile.Height
        End If
        rbCreateNew.Checked = True
    End Sub

    Private Sub InitBlankSelector()
        cbBlanks.Items.Add(NoBlankText)
        Dim blanks As ArrayList = _
                DocumentGroupValuesBO.GetBlankNames()
        Dim blankStr As String

        For Each blankStr In blanks
            cbBlanks.Items.Add(blankStr)
        Next
        cbBlanks.SelectedItem = NoBlankText
    End Sub

    ''' <summary>
    ''' Only groups marked visible are offered; without a requested group name the first visible
    ''' group is selected.
    ''' </summary>
    Private Sub InitCategorySelector()
        Dim ds As DocumentGroupDS = _
            DocumentGroupBO.GetAll()

        For Each row As DocumentGroupDS.DocumentGroupRow In ds.DocumentGroup
            If row.visible Then
                cbCategory.Items.Add(row.name)
            End If
        Next
        If Not String.IsNullOrEmpty(_request.GroupName) Then
            cbCategory.SelectedIndex = cbCategory.Items.IndexOf(_request.GroupName)
        Else
            cbCategory.SelectedIndex = 0
        End If
    End Sub

    Private Sub InitMailTypeSelector()
        cbMailType.Items.Add("Исходящая корреспонденция")
        cbMailType.Items.Add("Реестр приказов")
        cbMailType.Items.Add("Реестр прочих документов")
        cbMailType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Resolves the category and blank names back to ids, turns the mail type index into its code
    ''' (for example index 1 becomes 4), then updates the existing record or inserts a new one. Any
    ''' exception is shown to the user and reported as False so the caller keeps the dialog open.
    ''' </summary>
    Private Function Save() As Boolean
        Cursor = Cursors.WaitCursor

        Try
            Dim groupId As Guid = DocumentGroupBO.GetGroupIdByName( _
                                        Convert.ToString(cbCategory.SelectedItem))

            ' Stays 0 when no mail type index matches the cases below.
            Dim mailType As Integer

            Select Case cbMailType.SelectedIndex
                Case 0
                    'Исходящая корреспонденция
                    mailType = 2
                Case 1
                    'Реестр приказов
                    mailType = 4
                Case 2
                    'Реестр прочих документов
                    mailType = 5
            End Select

            Dim onblank As Boolean
            Dim blankid As Guid = Guid.Empty
            If cbBlanks.SelectedItem.ToString = NoBlankText Then
                onblank = False
            Else
                onblank = True
                blankid = DocumentBO.GetIdByName(CStr(cbBlanks.SelectedItem))
            End If

            If _mode = TemplateMode.EditTemplate Then
                DocumentBO.UpdateTemplate(_documentId, TemplateName, tbComments.Text, groupId, _
                                            onblank, blankid, "word", True, mailType)

            Else
                _documentId = DocumentBO.CreateTemplate(TemplateName, _templateFile, tbComments.Text, groupId, _
                                                onblank, blankid, "word", True, mailType)
                ' A clone of a document tied to an action is also linked to the same procedure and
                ' action under its new id.
                If _mode = TemplateMode.CloneTemplate _
                AndAlso _request.Row.action_id <> Guid.Empty Then

                    ActionDocumentBO.Insert(_request.Row.procedure_id, _request.Row.action_id, _
                                            _documentId, True)
                End If
            End If

            Return True

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty template file named after the template and shows its visible name; failure
    ''' is recorded in _createFailed rather than thrown.
    ''' </summary>
    Private Sub CreateFile()
        Cursor = Cursors.WaitCursor

        Try
            _templateFile = TemplatesFM.CreateNewTemplateFile(TemplateName)
            tbFileName.Text = TemplatesFM.VisibleTemplateFileName(_templateFile)

        Catch ex As Exception
            _createFailed = True
            Alert.ShowErrorBox(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub LoadFromFile()
        _templateFile = TemplatesFM.LoadTemplate(tbBaseFileName.Text, TemplateName)
    End Sub

    Private Sub lnkLoad_LinkClicked(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
            Handles lnkLoad.LinkClicked
        Try
            tbBaseFileName.Text = TemplatesFM.SelectWordFile()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            ValidateInput(False)
        End Try
    End Sub


    Private Sub SwitchBaseFileSection(createNew As Boolean)
        tbBaseFileName.Enabled = Not createNew
        lnkLoad.Enabled = Not createNew
    End Sub
#End Region

#Region " ЗАГОЛОВОК И БЛАНКИ "
    ''' <summary>
    ''' Makes sure a template file exists before Save: clone mode copies the source row's file under
    ''' the new name, new mode creates an empty file or loads the chosen one, and edit mode leaves
    ''' the existing file as it is.
    ''' </summary>
    Private Sub PrepareTemplateFile()
        _createFailed = False

        If _mode = TemplateMode.CloneTemplate Then
            _templateFile = TemplatesFM.CloneTemplate(TemplateName, _request.Row)
            Return
        End If

        If _mode <> TemplateMode.EditTemplate Then
            If rbCreateNew.Checked Then
                CreateFile()
            Else
                LoadFromFile()
            End If
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles btnOK.Click
        PrepareTemplateFile()

        If _createFailed OrElse Not Save() Then
            Me.DialogResult = DialogResult.None
            Return

        End If

        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Each ValidateIf names a control and the condition under which its message applies; the
    ''' context's overall result drives both confirm buttons.
    ''' </summary>
    Private Function ValidateInput(Optional ByVal skipUniqueCheck As Boolean = False) As Boolean

        Dim context As New ValidationContext(ttValidation)

        context.ValidateIf(tbName, _
                            Not CommonFM.IsValidFileName(TemplateName), _
            "Название шаблона не должно быть пустым, содержать недопустимые символы или заканчиваться точкой.")

        If Not skipUniqueCheck Then
            ' A name counts as taken when some document already has it, unless in edit mode the
            ' edited document's stored name equals the typed one; for example, editing "Letter"
            ' and keeping "Letter" is not flagged, but renaming it to another existing name is.
            context.ValidateIf(tbName, _
                                DocumentBO.GetIdByName(TemplateName) <> Guid.Empty AndAlso _
                                (Not _mode = TemplateMode.EditTemplate _
                                Or (_mode = TemplateMode.EditTemplate _
                                    And DocumentBO.GetNameById(_documentId) <> TemplateName)), _
                "Шаблон с таким именем уже существует. Введите другое название.")
        End If

        context.ValidateIf(cbBlanks, Not _
                            CheckBlankIsNotTemplate(), _
                            "Шаблон документа не может быть бланком для самого себя.")

        context.ValidateIf(tbBaseFileName, _
            lnkLoad.Enabled AndAlso tbBaseFileName.Text = "", _
            "Не указан путь к файлу")
        context.MarkValid(tbBaseFileName)

        context.ValidateRequired(tbName, -1, False)
        context.ValidateRequired(cbBlanks, -1, False)

        btnOK.Enabled = context.Validated
        btnSaveAdnEdit.Enabled = context.Validated

        Return context.Validated
    End Function

    Private Sub EnsureShowDefault(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles Me.Load
        If Not _canShow Then Close()
    End Sub

    ''' <summary>
    ''' Same save path as OK, but also flags the document to be opened by the caller; on failure it
    ''' just returns, so the form stays open.
    ''' </summary>
    Private Sub btnSaveAdnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles btnSaveAdnEdit.Click
        PrepareTemplateFile()

        If _createFailed OrElse Not Save() Then Return

        DialogResult = DialogResult.OK
        _openDocument = True
        Close()
    End Sub

    Private Sub tbName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                            Handles tbName.TextChanged

        ' And evaluates both sides, so validation always runs; the file-name preview is refreshed
        ' only outside edit mode, where the file already exists.
        If ValidateInput() And _mode <> TemplateMode.EditTemplate Then
            tbFileName.Text = TemplateFileFullName
        End If
    End Sub

    Private Sub rbCreateNew_CheckedChanged(ByVal sender As Object, _
                ByVal e As System.EventArgs) _
                Handles rbCreateNew.CheckedChanged
        ' Checking "create new" disables the base-file path and its browse link; the opposite
        ' button below does the reverse and revalidates, since the path check depends on the link
        ' being enabled.
        SwitchBaseFileSection(CType(sender, RadioButton).Checked)
    End Sub

    Private Sub rbCreateFromFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles rbCreateFromFile.CheckedChanged
        SwitchBaseFileSection(Not CType(sender, RadioButton).Checked)
        ValidateInput()
    End Sub

    ''' <summary>
    ''' Returns False only when both the edited document id and the selected blank's id are set and
    ''' equal; a new template has an empty id, so any blank passes.
    ''' </summary>
    Private Function CheckBlankIsNotTemplate() As Boolean
        Dim blankId As Guid = DocumentBO.GetIdByName(CStr(cbBlanks.SelectedItem))
        If _documentId <> Guid.Empty AndAlso blankId <> Guid.Empty AndAlso _documentId = blankId Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub cbBlanks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cbBlanks.SelectedIndexChanged
        ValidateInput()
    End Sub

    Private Sub cbCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cbCategory.SelectedIndexChanged
        ' A template in the document-blanks category cannot itself sit on a blank, so the blank
        ' selector is reset to the no-blank item and locked.
        If CStr(cbCategory.SelectedItem) = "Бланки документов" Then
            cbBlanks.SelectedItem = NoBlankText
            cbBlanks.Enabled = False
            cbBlanks.BackColor = System.Drawing.SystemColors.Control
        Else
            cbBlanks.Enabled = True
            cbBlanks.BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub
#End Region

    Private Sub DocumentTemplateForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Shown

        ' For new or cloned templates, offers to install the add-in when it is missing and the
        ' user agrees, via the controller command.
        If _canShow AndAlso Text.EndsWith("Новый шаблон") AndAlso Not New Addin.OfficeConnection().IsInstalled _
            AndAlso Alert.YesNo(Me, "Для создания собственных шаблонов документов потребуется установка надстройки LORDATEC для Microsoft Word" & vbCrLf & vbCrLf & "Установить надстройку?") _
        Then AMABaseController.Instance.DoCommand("InstallWordAddin")

    End Sub
End Class
End Namespace
