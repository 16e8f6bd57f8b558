' Sets up the mail registry form and fills it from a saved registry and its mail items. The
' constructors set the layout scaling, build the weight suggestion menu and store the record
' identifiers. LoadMailOutGrid then loads the data, fills in default values, binds the grid, and
' fills the payment, envelope and notice combos and the summary fields. Grid weight edits go
' through OnEditingControlShowing, then OnCellValidatingWeight, ValidateCellValue,
' IsValidWeightText and IsValidWeight, whose allowed range depends on the category selected in
' cmbTypeMail. When the registry row has a non-empty russian_post_id, weight checks are skipped
' and ConfigureReadOnlyView swaps the editors for read-only copies.
Imports CommonLib = Accounting.PostalMailHelper
Imports Accounting
Imports CreditorClaims
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.UI.Controls

Namespace MailRegistryForms
Partial Public Class MailRegistryForm

    Inherits System.Windows.Forms.Form

    Private ReadOnly _addressPrefixes As String() = {"ГСП", "Г", "НГС"}

    'ID дочернего элемента
    Private ReadOnly _registryId As Guid = Guid.Empty

    'ID родительского элемента
    Private ReadOnly _manprocId As Guid = Guid.Empty

    'ID новой записи почтового реестра
    Public PublicRecordId As Guid = Guid.Empty

    ''' <summary>
    ''' Set from projectGroupId by the parameterised constructor.
    ''' </summary>
    Private _contextId As Guid = Guid.Empty

    'признак того что открыто из окна почтового реестра

    'признак того что добавляется новая запись

    ''Строка для отображения в логе
    Private _logActionName As String = String.Empty

    Private _batchName As String = String.Empty

    Private _addedAttachment As String = String.Empty

    Private _noReturnText As String = String.Empty

    Private _hasAttachments As Boolean = False

    Private _defaultTemplateExtension As String = ".rtf"

    Private _isAutoFillEnabled As Boolean = True

    ''' <summary>
    ''' Holds the envelope key shared by all included mail items, or "MULTIPLE" when they differ.
    ''' SelectCommonEnvelope sets it.
    ''' </summary>
    Private _commonEnvelopeType As String = String.Empty

    ''' <summary>
    ''' Holds the weight shared by all included items, or -1 when they differ. It stays 0 until
    ''' ShowCommonWeight finds at least one included item.
    ''' </summary>
    Private _commonWeight As Integer = 0

    Public IsSaveRequired As Boolean = False

    Private _pendingMailNumbers As New List(Of String)

    Private _nameByGuid As New Dictionary(Of Guid, String)

    Public IsNoReturnEnabled As Boolean = False

    Private _controlStack As New Stack(Of Control)

    ''' <summary>
    ''' Read once when the form is built and used to mark weight text that fails IsValidWeightText.
    ''' </summary>
    Private ReadOnly _badValueColor As Color = OBVEVO.Common.Validation.ValidationContext.GetBadValueColor()

#Region " Код, автоматически созданный конструктором форм Windows "

    Public Sub New()
        InitializeComponent()
        ' Declares the layout as designed at 120 DPI and scales it by DPI. On a 96 DPI screen,
        ' controls are drawn at 96/120 = 0.8 of their designed size.
        Me.AutoScaleDimensions = New SizeF(120.0F, 120.0F)
        Me.AutoScaleMode = AutoScaleMode.Dpi

        ' Создание контекстного меню для веса
        _autocomplete = New AutocompleteMenu
        ' Each entry shows a label with a sheet estimate and puts only the gram number into the
        ' box. The values 20 to 100 suit letters and 100 to 500 suit parcels, so choosing 500 for
        ' a simple letter still fails IsValidWeight. Grid weight editors are attached to this same
        ' menu in OnEditingControlShowing.
        With _autocomplete
            .AddMenuItem("20 г. ≈ 1-2 листа А4", "20")
            .AddMenuItem("30 г. ≈ 2-5 листов А4", "30")
            .AddMenuItem("60 г. ≈ 5-10 листов А4", "60")
            .AddMenuItem("80 г. ≈ 12 листов А4", "80")
            .AddMenuItem("100 г. ≈ 15 листов А4", "100")
            .AddMenuItem("500 г. ≈ 100 листов А4", "500")

            .AttachTextBox(txtWeightType)
        End With

        lblShippingNameValue.Text = ""
    End Sub

    'Форма вызывается в режиме добавления новой записи
    Public Sub New(ByVal parentId As Guid, ByVal ID As Guid, projectGroupId As Guid, Optional ByVal isInitializing As Boolean = False, Optional ByVal isNew As Boolean = True)
        Me.New()
        _manprocId = parentId
        _registryId = ID
        _contextId = projectGroupId
        _isInitializing = isInitializing
        'Добавление или редактирование записи
        AllowEditing = isNew

        ' The log label is only set when log saving is on; otherwise it stays empty.
        If OBVEVO.Common.Settings.Instance.ASaveLog = True Then
            If isNew Then
                _logActionName = "Создана запись "
            Else
                _logActionName = "Изменена запись "
            End If
        End If

        ' The project group is only looked up in enterprise mode, keyed by the parent id just
        ' stored.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manprocId)
        End If

    End Sub
#End Region

#Region "Derivatives"

    ''' <summary>
    ''' RowState is checked first with AndAlso, so the deleted column is never read on a row marked
    ''' Deleted. The query is deferred, so each enumeration reflects the current rows. Before the
    ''' dataset is loaded, an empty list is returned.
    ''' </summary>
    Private ReadOnly Property NotDeletedIncludedMail() As IEnumerable(Of MailOutDS.MailOutRow)
        Get
            If _mailOutDataSet IsNot Nothing Then
                Return (From mo As MailOutDS.MailOutRow In _mailOutDataSet.MailOut Where mo.RowState <> DataRowState.Deleted AndAlso (mo.IsdeletedNull OrElse mo.deleted = 0))
            End If
            Return New List(Of MailOutDS.MailOutRow)
        End Get
    End Property

#End Region

#Region "Типы отправки и уведомления"

    ''' <summary>
    ''' Backing cache for MailOutNotificationTypes; it is built on first read.
    ''' </summary>
    Private Property _mailOutNotificationTypes As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Keys are the codes stored in type_notification and values are the display labels. The code
    ''' "without_notice" also disables the notifications button in ConfigureReadOnlyView.
    ''' </summary>
    Private ReadOnly Property MailOutNotificationTypes As Dictionary(Of String, String)
        Get
            If _mailOutNotificationTypes Is Nothing Then

                _mailOutNotificationTypes = New Dictionary(Of String, String)
                _mailOutNotificationTypes.Add("without_notice", "Без уведомления")
                _mailOutNotificationTypes.Add("simple_notice", "Простое")
                _mailOutNotificationTypes.Add("order_notice", "Заказное")

            End If
            Return _mailOutNotificationTypes
        End Get
    End Property

    ''' <summary>
    ''' Built once into _valueLookup. Keys are the values stored in type_envelope; the grid's
    ''' envelope combo column uses this as its source.
    ''' </summary>
    Private ReadOnly Property MailOutEnvelopeTypes As Dictionary(Of String, String)
        Get
            If _valueLookup Is Nothing Then
                _valueLookup = New Dictionary(Of String, String)
                _valueLookup.Add("C4", "C4")
                _valueLookup.Add("C5", "C5")
                _valueLookup.Add("C6", "C6")
                _valueLookup.Add("DL", "DL")
                _valueLookup.Add("A6", "A6")
                _valueLookup.Add("A7", "А7")
            End If
            Return _valueLookup
        End Get
    End Property

    ''' <summary>
    ''' Display labels for each ReturnOption, built once into _noReturnLabels.
    ''' </summary>
    Private ReadOnly Property NoReturnTypes As Dictionary(Of CommonLib.ReturnOption, String)
        Get
            If _noReturnLabels Is Nothing Then
                _noReturnLabels = New Dictionary(Of CommonLib.ReturnOption, String) From {
                    {CommonLib.ReturnOption.None, "По умолчанию"},
                    {CommonLib.ReturnOption.NoReturn, "Возврату не подлежат"},
                    {CommonLib.ReturnOption.[Return], "Возврату подлежат"}}
            End If
            Return _noReturnLabels
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The combo shows the label (Key) and yields the MailCategory (Value). IsValidWeight returns
    ''' False while cmbTypeMail has no selected value, so every weight fails validation until this
    ''' binding and a selection are in place.
    ''' </summary>
    Private Sub FillMailTypes()
        Dim mailTypes As New Dictionary(Of String, CommonLib.MailCategory)
        mailTypes.Add("Письмо простое", CommonLib.MailCategory.SimpleLetter)
        mailTypes.Add("Письмо заказное", CommonLib.MailCategory.OrderedLetter)
        mailTypes.Add("Письмо 1 кл. заказное", CommonLib.MailCategory.PremiumOrderedLetter)
        mailTypes.Add("Бандероль простая", CommonLib.MailCategory.SimpleParcel)
        mailTypes.Add("Бандероль заказная", CommonLib.MailCategory.OrderedParcel)

        Dim mailTypesSource As New BindingSource()
        mailTypesSource.DataSource = mailTypes

        cmbTypeMail.DisplayMember = "Key"
        cmbTypeMail.ValueMember = "Value"
        cmbTypeMail.DataSource = mailTypesSource
    End Sub

    ''' <summary>
    ''' Selects the stored mail_type as a category. When a Russian Post id exists, the combo is
    ''' hidden and replaced by a read-only text box.
    ''' </summary>
    Private Sub BindRegistryRow(ByVal row As MailRegistryDS.MailRegistryRow)
        cmbTypeMail.SelectedValue = CType(_currentRegistryRow.mail_type, CommonLib.MailCategory)

        Dim isRussianPostID = Not row.Isrussian_post_idNull() AndAlso
                              Not String.IsNullOrEmpty(row.russian_post_id)

        ' Copied after the selection so that the text box shows the label of the chosen category.
        txtTypeMailReadonly.Text = cmbTypeMail.Text

        cmbTypeMail.Enabled = Not isRussianPostID
        cmbTypeMail.Visible = Not isRussianPostID
        txtTypeMailReadonly.Visible = isRussianPostID
        txtTypeMailReadonly.Enabled = isRussianPostID
    End Sub

#Region "Mail Out Operations"

    ''' <summary>
    ''' _currentRegistryRow is set here, and the weight checks, payment binding and read-only view
    ''' all dereference it, so this must run before any of them.
    ''' </summary>
    Private Sub LoadMailOutGrid()
        _registryDataSet = BO.Mail.MailRegistryBO.GetById(_manprocId, _registryId)
        _mailOutDataSet = BO.MailOutBO.GetMailByMailRegistryID(_manprocId, _registryId)

        _currentRegistryRow = _registryDataSet.MailRegistry.Item(0)

        For Each mo As MailOutDS.MailOutRow In _mailOutDataSet.MailOut

            ' Items saved without a weight or envelope get 20 g and C4. These assignments change
            ' the loaded rows themselves, so they count as edits in the dataset.
            If mo.weight = 0 Then
                mo.weight = 20
            End If

            If mo.type_envelope = String.Empty Then
                mo.type_envelope = "C4"
            End If
        Next

        Dim mailOuts As New GARTARO.Data.CS.Mails.Models.MailOutSortableBindingList(Of MailOutDS.MailOutRow)(
            _mailOutDataSet.MailOut.ToList())

        '' Устанавливаем FALSE если как минимум один из номеров не числовой
        Dim allMailNumberIsInteger As Boolean = True
        For Each mo As MailOutDS.MailOutRow In mailOuts
            Dim number As Integer
            If Not Integer.TryParse(mo.mail_number, number) Then
                allMailNumberIsInteger = False
                Exit For
            End If
        Next
        mailOuts.AllMailNumberIsInteger = allMailNumberIsInteger

        DataGridView1.DataSource = mailOuts

        ' All columns are hidden first, then only the listed ones are shown in a fixed order.
        ' Display positions 3 and 4 are not assigned here.
        For Each column As DataGridViewColumn In DataGridView1.Columns
            column.Visible = False
        Next

        With DataGridView1.Columns("mail_number")
            .Visible = True
            .DisplayIndex = 0
            .ReadOnly = True
        End With

        With DataGridView1.Columns("sender")
            .Visible = True
            .DisplayIndex = 1
            .ReadOnly = True
        End With

        With DataGridView1.Columns("post_track_number")
            .Visible = True
            .DisplayIndex = 2
            .ReadOnly = True
        End With

        With DirectCast(DataGridView1.Columns("weight"), DataGridViewTextBoxColumn)
            .Visible = True
            .DisplayIndex = 5
            ' Weight can only be edited while the registry has no Russian Post id.
            .ReadOnly = Not _currentRegistryRow.russian_post_id = String.Empty
            .ValueType = GetType(Integer)
            ' Removing before adding keeps exactly one subscription even if LoadMailOutGrid runs
            ' again. RemoveHandler on a handler that is not attached does nothing.
            RemoveHandler DataGridView1.CellValidating, AddressOf OnCellValidatingWeight
            RemoveHandler DataGridView1.EditingControlShowing, AddressOf OnEditingControlShowing
            AddHandler DataGridView1.CellValidating, AddressOf OnCellValidatingWeight
            AddHandler DataGridView1.EditingControlShowing, AddressOf OnEditingControlShowing
        End With

        With DataGridView1.Columns("declared_amount")
            .Visible = True
            .DisplayIndex = 6
            .ReadOnly = True
        End With

        ' The envelope cells store the key and show the value from MailOutEnvelopeTypes.
        With DirectCast(DataGridView1.Columns("type_envelope"), DataGridViewComboBoxColumn)
            .DataSource = New BindingSource(MailOutEnvelopeTypes, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .DisplayIndex = 7
            .Visible = True
            .ReadOnly = Not _currentRegistryRow.russian_post_id = String.Empty
        End With

        ' Selected by the stored notification code. The read-only text box copies the combo's
        ' display text, and CanEditNoticeType decides which of the two is visible.
        cmbTypeNotice.DisplayMember = "Value"
        cmbTypeNotice.ValueMember = "Key"
        cmbTypeNotice.DataSource = New BindingSource(MailOutNotificationTypes, Nothing)
        cmbTypeNotice.SelectedValue = _currentRegistryRow.type_notification
        cmbTypeNotice.Visible = CanEditNoticeType()
        txtTypeNoticeReadOnly.Text = cmbTypeNotice.Text
        txtTypeNoticeReadOnly.ReadOnly = True
        txtTypeNoticeReadOnly.Visible = Not CanEditNoticeType()
        ' Both bindings read NotDeletedIncludedMail, so they must come after the mail dataset is
        ' loaded. BindEnvelopeTypes adds the "MULTIPLE" key that SelectCommonEnvelope may select.
        BindPaymentTypes()
        BindEnvelopeTypes()

        '' Обновляем итоги
        If _mailOutDataSet.MailOut.Count > 0 Then
            ShowCommonWeight()
            SelectCommonEnvelope()
        End If

        If _currentRegistryRow.russian_post_id <> String.Empty Then
            ConfigureReadOnlyView()
        End If
    End Sub

    Private Sub BindPaymentTypes()
        Dim typePayment As Dictionary(Of String, String) = GetPaymentTypes(NotDeletedIncludedMail)

        cmbTypePayment.DataSource = New BindingSource(typePayment, Nothing)
        cmbTypePayment.DisplayMember = "Value"
        cmbTypePayment.ValueMember = "Key"

        If AllowEditing Then
            Dim defaultType As String = OBVEVO.Common.Settings.Instance.AMailRegistryTypePayment

            If Not String.IsNullOrEmpty(defaultType) AndAlso typePayment.ContainsKey(defaultType) Then
                cmbTypePayment.SelectedValue = defaultType
                Return
            End If

            If cmbTypePayment.Items.Count > 0 AndAlso cmbTypePayment.SelectedIndex = -1 Then
                cmbTypePayment.SelectedIndex = 0
                Return
            End If

        Else
            If Not _currentRegistryRow.Istype_paymentNull() AndAlso typePayment.ContainsKey(_currentRegistryRow.type_payment) Then
                cmbTypePayment.SelectedValue = _currentRegistryRow.type_payment
                Return
            End If

            If cmbTypePayment.Items.Count > 0 AndAlso cmbTypePayment.SelectedIndex = -1 Then
                cmbTypePayment.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every text change of the active grid weight editor, so the colour follows each
    ''' keystroke.
    ''' </summary>
    Private Sub ValidateWeightEditorColor(sender As Object, e As EventArgs)
        If IsValidWeightText(_activeWeightEditor.Text) Then
            _activeWeightEditor.BackColor = Color.White
            Return
        End If
        _activeWeightEditor.BackColor = _badValueColor
    End Sub

    ''' <summary>
    ''' The grid can hand back an editing control it used before. The previous editor is detached
    ''' first so that its TextChanged handler and menu link are never added twice.
    ''' </summary>
    Private Sub OnEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        Dim column As String = DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).DataPropertyName

        Select Case column
            Case "weight"

                ' Освобождаем старый редактируемый объект
                If _activeWeightEditor IsNot Nothing Then
                    _autocomplete.DeattachTextBox(_activeWeightEditor)
                    RemoveHandler _activeWeightEditor.TextChanged, AddressOf ValidateWeightEditorColor
                    _activeWeightEditor = Nothing
                End If
                'Связываем новый объект
                _activeWeightEditor = TryCast(e.Control, DataGridViewTextBoxEditingControl)
                If _activeWeightEditor IsNot Nothing Then
                    AddHandler _activeWeightEditor.TextChanged, AddressOf ValidateWeightEditorColor
                    _autocomplete.AttachTextBox(_activeWeightEditor)
                End If

            Case "type_envelope"
                ' Stored for other code; nothing in this method uses it further.
                _activeTypeEditor = TryCast(e.Control, DataGridViewComboBoxEditingControl)
        End Select
    End Sub

    ''' <summary>
    ''' Обработка события завершения редактирования ячейки, если вес введен в ручную не из списка 
    ''' </summary>
    Private Sub OnCellValidatingWeight(sender As Object, e As DataGridViewCellValidatingEventArgs)

        ' Only the weight column is checked; edits in other columns pass through.
        If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "weight" Then
            ValidateCellValue(e)
        End If

    End Sub

    ''' <summary>
    ''' Проверка веса в ячейке
    ''' </summary>
    Private Sub ValidateCellValue(e As DataGridViewCellValidatingEventArgs)

        Dim headerText As String = DataGridView1.Columns(e.ColumnIndex).HeaderText

        ' Checks only run while the registry has no Russian Post id. For a valid weight, the
        ' cell's own colours are reset to the inherited ones, removing the error colour left
        ' during editing. For an invalid one, setting Cancel keeps the cell in edit mode and focus
        ' goes back to the editor. For example, "0" or "abc" cannot be committed.
        If _currentRegistryRow.Isrussian_post_idNull OrElse String.IsNullOrEmpty(_currentRegistryRow.russian_post_id) Then

            If IsValidWeightText(e.FormattedValue.ToString()) Then
                ' Во время редактирования ячейки в ValicationContext?.ControlValue изменяется BackColor на цвет ошибки.
                ' Устанавливаем корректный цвет
                Dim cell As DataGridViewCell = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex)

                cell.Style.BackColor = cell.InheritedStyle.BackColor
                cell.Style.SelectionBackColor = cell.InheritedStyle.SelectionBackColor

            Else
                e.Cancel = True
                If _activeWeightEditor IsNot Nothing Then
                    _activeWeightEditor.Focus()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Empty text or text that is not an integer is rejected before the range check. For example,
    ''' "20.5" fails TryParse, while " 30 " parses to 30 because surrounding spaces are allowed.
    ''' </summary>
    Private Function IsValidWeightText(text As String) As Boolean
        Dim weight As Integer = 0
        If String.IsNullOrEmpty(text) Then
            Return False
        ElseIf Not Int32.TryParse(text, weight) Then
            Return False
        Else
            Return IsValidWeight(weight)
        End If
    End Function

    ''' <summary>
    ''' With a Russian Post id, any weight passes. Otherwise weights below 1 fail, a missing
    ''' category fails, and each category has its own range: letters allow 1 to 100, first-class
    ''' ordered letters 1 to 500, parcels 100 to 500. An ordered parcel of 60 g fails, and a
    ''' first-class letter of 300 g passes. A category not listed in the Select falls through to
    ''' True.
    ''' </summary>
    Private Function IsValidWeight(weight As Integer) As Boolean
        If Not _currentRegistryRow.Isrussian_post_idNull() AndAlso Not String.IsNullOrEmpty(_currentRegistryRow.russian_post_id) Then
            Return True
        End If

        If weight < 1 Then
            Return False
        End If

        If cmbTypeMail.SelectedValue IsNot Nothing Then
            Select Case CType(cmbTypeMail.SelectedValue, CommonLib.MailCategory)
                Case CommonLib.MailCategory.SimpleLetter : Return weight >= 1 AndAlso weight <= 100
                Case CommonLib.MailCategory.OrderedLetter : Return weight >= 1 AndAlso weight <= 100
                Case CommonLib.MailCategory.PremiumOrderedLetter : Return weight >= 1 AndAlso weight <= 500
                Case CommonLib.MailCategory.SimpleParcel : Return weight >= 100 AndAlso weight <= 500
                Case CommonLib.MailCategory.OrderedParcel : Return weight >= 100 AndAlso weight <= 500
            End Select
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Called from LoadMailOutGrid only when russian_post_id is non-empty. Each combo is replaced
    ''' by a read-only text box holding its current text, and postal number fetching is hidden while
    ''' the F103, envelope and notification buttons are shown.
    ''' </summary>
    Private Sub ConfigureReadOnlyView()
        cmbTypePayment.Visible = False
        txtTypePaymentReadOnly.Text = cmbTypePayment.Text
        txtTypePaymentReadOnly.Visible = True

        'Для "Почта России"
        With _currentRegistryRow

            txtWeightType.ReadOnly = Not .Isrussian_post_idNull() AndAlso
                                     Not String.IsNullOrEmpty(.russian_post_id)
            txtWeightType.BackColor = Color.FromKnownColor(KnownColor.Control)

            cmbTypeEnvelope.Visible = _currentRegistryRow.russian_post_id = String.Empty
            txtTypeEnvelopeReadOnly.Text = cmbTypeEnvelope.Text
            txtTypeEnvelopeReadOnly.ReadOnly = True
            txtTypeEnvelopeReadOnly.Visible = _currentRegistryRow.russian_post_id <> String.Empty

            mtbSendDate.ReadOnly = True
            btnGetPostalNumbers.Visible = False

            btnF103.Visible = True

            btnEnvelopes.Visible = True
            btnNotifications.Visible = True
            ' Notifications can only be printed when the registry's notice type is not
            ' "without_notice".
            btnNotifications.Enabled = _currentRegistryRow.type_notification <> "without_notice"

            lblShippingNameValueEmpty.Visible = False

            cbOps.Enabled = False

            ' CanEditNoReturn decides which of the two is shown, so exactly one is visible.
            cmbNoReturn.Visible = CanEditNoReturn()
            txtNoReturnReadonly.Visible = Not CanEditNoReturn()

            If Not .Isrussian_post_idNull() AndAlso Not String.IsNullOrEmpty(.russian_post_id) Then
                DataGridView1.ReadOnly = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Получаем ComboBoxItems для оплаты в зависимости от кол-во почтовых оправлений и их объявленной стоимости
    ''' </summary>
    Public Function GetPaymentTypes(mailOuts As IEnumerable(Of MailOutDS.MailOutRow)) As Dictionary(Of String, String)

        ' All four payment types are offered by default. When HasMixedDeclaredAmounts returns True
        ' and the form has included mail, the first included item decides what is removed. If its
        ' declared amount is above 0, stamp and franking are removed (e.g. 500 leaves cashless and
        ' online payment mark). If it is null or not above 0, cashless is removed.
        Dim hasFullRussianPost As Boolean = RussianPostHelper.HasMixedDeclaredAmounts(mailOuts.ToList())
        Dim typePayment As New Dictionary(Of String, String)       ' ключ - ID, значение - то, что отображается в списке

        typePayment.Add("stamp", "Марка")
        typePayment.Add("franking", "Франкировка")
        typePayment.Add("cashless", "Безналичный")
        typePayment.Add("online_payment_mark", "Знак онлайн-оплаты")

        If hasFullRussianPost AndAlso NotDeletedIncludedMail.Any() Then
            Dim firstMailOut As MailOutDS.MailOutRow = NotDeletedIncludedMail.First()

            If Not firstMailOut.Isdeclared_amountNull() AndAlso firstMailOut.declared_amount > 0 Then
                ' Удаляем оплату маркой и франкировка при наличии объявленной стоимости
                typePayment.Remove("stamp")
                typePayment.Remove("franking")
            Else
                typePayment.Remove("cashless")
            End If

        End If

        Return typePayment
    End Function

    Private Sub BindEnvelopeTypes()
        ' Every entry from GetEnvelopeSizes is added after "MULTIPLE", and Dictionary.Add throws
        ' on a repeated key.
        Dim uniqueTypeEnvelopeCntr = NotDeletedIncludedMail.GroupBy(Function(m_out) m_out.type_envelope).Count()

        Dim typeEnvelopeKVs = New Dictionary(Of String, String)
        typeEnvelopeKVs.Add("MULTIPLE", "Разные")
        For Each keyvalue In PostalMailHelper.GetEnvelopeSizes()
            typeEnvelopeKVs.Add(keyvalue.Key, keyvalue.Value)
        Next
        cmbTypeEnvelope.DataSource = New BindingSource(typeEnvelopeKVs, Nothing)
    End Sub

    ''' <summary>
    ''' LoadMailOutGrid assigns the grid data source before calling this, so the grouping branch is
    ''' taken there. For example, C4, C4, C5 give "MULTIPLE", and items that are all C5 give C5.
    ''' With no included items, the selection is left as it was.
    ''' </summary>
    Private Sub SelectCommonEnvelope()
        'Если таблица пуста и cmbTypeEnvelope не пустая выбираем индекс 0

        If DataGridView1.DataSource Is Nothing Then
            If cmbTypeEnvelope.Items.Count > 0 Then
                cmbTypeEnvelope.SelectedIndex = 0
                Return
            End If

        Else    'в таблице есть записи

            Dim groupResult = NotDeletedIncludedMail.GroupBy(Function(m_out) m_out.type_envelope)

            Dim mult As Boolean = groupResult.Count() > 1

            If mult Then
                _commonEnvelopeType = "MULTIPLE"
                ' This works only because BindEnvelopeTypes has already put "MULTIPLE" into the
                ' combo's source.
                cmbTypeEnvelope.SelectedValue = "MULTIPLE"
            ElseIf groupResult.Any() Then
                _commonEnvelopeType = groupResult(0).Key
                cmbTypeEnvelope.SelectedValue = groupResult(0).Key
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mixed weights blank the box and set -1. For example, 20, 20, 30 give -1, while 20, 20 show
    ''' "20". With no included items, both the box and _commonWeight are left unchanged.
    ''' </summary>
    Private Sub ShowCommonWeight()
        If DataGridView1.DataSource Is Nothing Then Return
        ' An editable box is reset to white, clearing any earlier error colour.
        If txtWeightType.ReadOnly = False Then
            txtWeightType.BackColor = Color.White
        End If

        Dim groupResult = NotDeletedIncludedMail.GroupBy(Function(m_out) m_out.weight)

        If groupResult.Count() > 1 Then
            _commonWeight = -1
            txtWeightType.Text = String.Empty
        ElseIf groupResult.Any() Then
            _commonWeight = groupResult(0).Key
            txtWeightType.Text = groupResult(0).Key.ToString()
        End If
    End Sub

#End Region

End Class
End Namespace
