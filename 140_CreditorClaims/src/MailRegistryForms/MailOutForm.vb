' A Windows Forms dialog that creates or edits one outgoing mail record of a manager procedure.
' That record can be linked as a reply to an incoming item and carries attachments, postal
' attributes, report flags and a linked postage expense. The constructor resolves procedure ids
' and settings, and the Load handler wires events and calls DefineMailOut, which builds or loads
' the row (_envelope inside _OldEnvelope), chooses which incoming items the reply search offers
' and lets SetFormMailOut copy the row into the controls. After that, every edit runs
' SetUCControlData, which revalidates and writes the controls back into _envelope only when all
' fields pass. OK (SaveFormItem) checks permissions, updates linked incoming rows, builds the log
' text, persists the row, sends statistics and saves pending attachments into the record's folder.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports valvinia.[mod]
Imports GARTARO.Common.CS
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.UserPermission
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup

Namespace MailRegistryForms
''' <summary>
''' State is set up in a fixed order: the constructor first, then Load (DefineControl,
''' DefineMailOut, SetFormMailOut). Handlers that read _envelope or the incoming datasets therefore
''' rely on Load having run.
''' </summary>
Public Class MailOutForm

#Region "Fields"

    ''' <summary>
    ''' Public so the caller can set flags before showing the form. DefineControl reads it once
    ''' during Load, so changes made after that do not affect which tabs are enabled.
    ''' </summary>
    Public _formSettings As FormSettings2 = New FormSettings2()

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(MailOutForm))

    Private Const MeasureTextDefaultText As String = "Уведомление должника о последствиях введения процедуры"
    ''' <summary>
    ''' Placeholder shown in the notes box. SetUCControlData stores it as an empty string, and the
    ''' log builders treat it as "no notes".
    ''' </summary>
    Private Const NotesDefaultText As String = "Заметки"
    ''' <summary>
    ''' Placeholder for the report formulation box that both report checkboxes share.
    ''' ValidateControls rejects it while either checkbox is ticked, and it is saved as an empty
    ''' report_string.
    ''' </summary>
    Private Const TextsComponentDefaultText As String = "Формулировка для отчета АУ"

    ''' <summary>
    ''' Placeholder for the postal comment box; it is saved as an empty russian_post_comment.
    ''' </summary>
    Private Const MailOutCommentDefaultText As String = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России"

    ''' <summary>
    ''' Shown by SetSettingRecordContext when a new reply switches on the correspondence-journal
    ''' flag for an incoming item that did not have it yet.
    ''' </summary>
    Private Const InReportDescription As String = "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» " +
                                                  "у связанного входящего добавится автоматически сгенерированная формулировка."

    Private Const ReservedGuidText As String = "00000001-0000-0000-0000-000000000000"

    ''' <summary>
    ''' _docText and _docType seed document_name and type_request only on rows built by
    ''' DefineMailOut. AddMoreClick passes the current form's values, so the next record starts with
    ''' them.
    ''' </summary>
    Private ReadOnly _docText As String
    Private ReadOnly _docType As Integer
    ''' <summary>
    ''' True when the constructor received an empty mail id, so a new row is built instead of
    ''' loaded. It also selects the Create permission, the new-item log text and the expense prompt
    ''' on Cancel.
    ''' </summary>
    Private ReadOnly _linkCreate As Boolean

    Private ReadOnly _deptorId As Guid
    Private ReadOnly _manprocId As Guid
    Private ReadOnly _procedureId As Guid
    ''' <summary>
    ''' Stays Guid.Empty when the procedure row has no parent. It is passed together with
    ''' _procedureId to the formulation builder.
    ''' </summary>
    Private ReadOnly _pParentId As Guid

    ''' <summary>
    ''' Id of the edited record. For new records DefineMailOut replaces the empty id with the new
    ''' row's mail_id. For exchange copies SaveFormItem does so at OK, which moves GetPathMailAuto
    ''' to that record's folder.
    ''' </summary>
    Private _mailId As Guid
    Private _usageRole As Guid

    ''' <summary>
    ''' _envelope is the single MailOut row inside _OldEnvelope. SetUCControlData copies the
    ''' controls into it, and the whole dataset is handed to MailOutBO.Create or Update.
    ''' </summary>
    Private _envelope As MailOutDS.MailOutRow
    Private _OldEnvelope As MailOutDS
    ''' <summary>
    ''' Copy of the loaded row taken before any edit, used only by SetLogsForChangeItem as the
    ''' baseline. It stays Nothing for new and exchange records, so their change text is empty.
    ''' </summary>
    Private _LastMailNewDS As MailOutDS

    ''' <summary>
    ''' _mail_outDS holds MailIn rows: the set the reply search, linked-incoming updates and
    ''' navigation read. _mailIn_WithoutAnswerDS is the subset offered when only items without a
    ''' reply are wanted.
    ''' </summary>
    Private _mail_outDS As MailDS = New MailDS()
    Private _mailIn_WithoutAnswerDS As MailDS = New MailDS()
    ''' <summary>
    ''' Incoming item this outgoing answers. It is set by the caller, by LoadMailData when an item
    ''' is selected, or from the row's reply_id in DefineMailOut.
    ''' </summary>
    Private _mailInId As Guid = Guid.Empty
    ''' <summary>
    ''' Set when CreatePostTransaction registers an expense during this session, so Cancel offers to
    ''' delete it even for an existing record.
    ''' </summary>
    Private _setReceiptDate As Boolean = False

    ''' <summary>
    ''' Attachments that are not yet in the record's folder: either picked in this session or read
    ''' from the source folder of an exchange copy. SaveFormItem saves and clears them, and
    ''' FormClosing skips the pinned-file update while any remain.
    ''' </summary>
    Private listItemListFile As List(Of Mail.ItemListFile) = New List(Of Mail.ItemListFile)
    ''' <summary>
    ''' Guard read by LoadMailData and ResetRecipient. SetFormMailOut turns it off while restoring
    ''' the stored reply, so those handlers leave recipient, name and type as loaded.
    ''' </summary>
    Private _FindComboReply As Boolean = True
    Private _openFromExchange As Boolean = False
    Private _activeManproc As Boolean = False
    ''' <summary>
    ''' Other-data flag as loaded, so SaveFormItem sends its statistic only when the box goes from
    ''' unchecked to checked.
    ''' </summary>
    Private _includeReportOtherDataCurrentState As Boolean = False

    ''' <summary>
    ''' Postal comment as loaded. At OK it is compared with the current text to decide whether the
    ''' comment-change statistic is sent.
    ''' </summary>
    Private _lastcustomcomment As String = String.Empty
    ''' <summary>
    ''' _logstext is the created/changed prefix chosen in the constructor, and _logstext_changes is
    ''' the detail built at OK. _addFiles and _deleteFiles collect attachment fragments that are
    ''' appended to that detail.
    ''' </summary>
    Private _logstext As String = String.Empty
    Private _logstext_changes As String = String.Empty
    Private _addFiles As String = String.Empty
    Private _deleteFiles As String = String.Empty

    ''' <summary>
    ''' Set by the log builders whenever a difference is found; SetLog writes nothing while it is
    ''' False.
    ''' </summary>
    Private _logschanges As Boolean = False

    ''' <summary>
    ''' Created in the constructor for the procedure and its parent. SetComponentsText and
    ''' GetMeasureText use it to produce the generic formulation.
    ''' </summary>
    Private _generatorMeasureText As App.Tuples.RequestDescriptionBuilder

    ''' <summary>
    ''' Filled only in the enterprise build and passed to every permission check on this form.
    ''' </summary>
    Private ReadOnly _enterpriseProject As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' Whether incoming items may be included in the report's mail section for this procedure type;
    ''' the constructor decides it from settings.
    ''' </summary>
    Private ReadOnly _canLinkIncoming As Boolean = True

    Private _replyColumnTitle As String()

    ''' <summary>
    ''' _isReply means this outgoing answers an incoming item; _adjoiningIncomingExists means some
    ''' incoming item already names this outgoing in its reply_id. DefineMailOut sets both, and
    ''' together they choose which incoming set is loaded and shown.
    ''' </summary>
    Private _isReply As Boolean = False
    Private _adjoiningIncomingExists As Boolean = False

    'Добавление в отчет в разделе входящей корреспонденции
    Private _includeReportMeasures As Boolean
    ''' <summary>
    ''' Report flags as loaded. SetSettingRecordContext compares them with the checkboxes at OK to
    ''' detect a flag being removed.
    ''' </summary>
    Private _includeReportOtherData As Boolean

    Private _managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow

#End Region

    ''' <summary>
    '''     Секция настроек, хранящая состояния формы или устанавливающая какие-то настройки
    ''' </summary>
    Public Class FormSettings2
        ''' <summary>
        ''' Combination of FormSettingFlag bits. AddSettingFlag sets a bit with Or and
        ''' RemoveSettingFlag clears it with And Not; for example, None plus ReadOnlyForm gives 1,
        ''' and removing it gives 0 again.
        ''' </summary>
        Public Property FormSettingFlags As FormSettingFlag

        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return FormSettingFlags = FormSettingFlag.None
            End Get
        End Property

        Public Sub AddSettingFlag(flag As FormSettingFlag)
            FormSettingFlags = FormSettingFlags Or flag
        End Sub

        Public Sub RemoveSettingFlag(flag As FormSettingFlag)
            FormSettingFlags = FormSettingFlags And Not flag
        End Sub
    End Class

    ''' <summary>
    ''' Bit values, so several settings can be combined in FormSettingFlags.
    ''' </summary>
    <Flags>
    Public Enum FormSettingFlag As Integer
        None = 0
        ReadOnlyForm = 1
    End Enum

#Region "Properties"

    ''' <summary>
    ''' Loads the procedure row on first use, taking the first row returned for _manprocId, and
    ''' caches it. The constructor reads it before the lookup control and builder are set up.
    ''' </summary>
    Private ReadOnly Property ManProcRow() As ManagerProcedureDS.ManagerProcedureRow
        Get
            If _managerProcedureRow Is Nothing Then
                _managerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
            End If

            Return _managerProcedureRow
        End Get
    End Property

    ''' <summary>
    ''' Title template for items in the reply search. Placeholders 0 to 3 take the ReplyColumnTitle
    ''' columns in order, so an item reads number, document name, receipt date and sender.
    ''' </summary>
    Private ReadOnly Property ReplyFormatTitle As String
        Get
            Return "№ {0}. {1} от {2} {3}"
        End Get
    End Property

    ''' <summary>
    ''' Built once and reused. The column order must match the placeholders in ReplyFormatTitle.
    ''' </summary>
    Private ReadOnly Property ReplyColumnTitle As String()
        Get
            If _replyColumnTitle Is Nothing Then
                _replyColumnTitle = New String() {"mail_number", "document_name", "receipt_date", "sender"}
            End If
            Return _replyColumnTitle
        End Get
    End Property

#End Region

#Region "Initialize"

    ''' <summary>
    ''' Only collects ids and options; the row itself is built or loaded later in the Load handler,
    ''' and DefineMailOut relies on the fields set here. mailInId preselects an incoming item to
    ''' answer. openFromExchange creates a new row and carries over the attachments stored for the
    ''' given mail id.
    ''' </summary>
    Public Sub New(manprocId As Guid, mailId As Guid, usageRole As Guid, Optional mailInId As Guid = Nothing _
                       , Optional openFromExchange As Boolean = False, Optional activeManproc As Boolean = False _
                       , Optional docText As String = Nothing, Optional docType As Integer = 0)

        InitializeComponent()

        _manprocId = manprocId
        ' Reading ManProcRow here triggers its first load. The debtor and procedure ids then drive
        ' the formulation builder and the procedure-type lookup below.
        _deptorId = ManProcRow.deptor_id
        _procedureId = ManProcRow.procedure_id
        If Not ManProcRow.Isp_parent_idNull() Then
            _pParentId = ManProcRow.p_parent_id
        End If

        _mailId = mailId
        _usageRole = usageRole
        _mailInId = mailInId
        _docText = docText
        _docType = docType

        ' An empty mail id means a new record is being created.
        _linkCreate = mailId = Guid.Empty

        _openFromExchange = openFromExchange
        _activeManproc = activeManproc

        ' The log prefix is chosen only when logging is on. An active procedure is logged as
        ' "created" even when an existing id was passed.
        If Settings.[Instance].ASaveLog Then
            If _linkCreate OrElse _activeManproc Then
                _logstext = "Создана запись "
            Else
                _logstext = "Изменена запись "
            End If
        End If

        ' Default recipient lookup; DefaultCheckedReportState rebuilds it whenever the request
        ' type changes.
        linkRecipient.Init(New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup), False)

        _generatorMeasureText = New App.Tuples.RequestDescriptionBuilder(_procedureId, _pParentId)

        If Common.g_IsEnterprise Then
            _enterpriseProject = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manprocId)
        End If

        ' The procedure type's short name selects which report setting allows linking incoming
        ' items. Any other type hides the inclusion panel and forbids linking, which later also
        ' disables the other-data checkbox in SetFormMailOut.
        Select Case DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(_procedureId, Nothing))
            Case "Н"
                _canLinkIncoming = Settings.[Instance].ManReportNShowMailsSection
                Exit Select
            Case "КП"
                _canLinkIncoming = Settings.[Instance].ManReportKPShowMailsSection
                Exit Select
            Case "ОД"
                _canLinkIncoming = Settings.[Instance].ManReportODShowMailsSection
                Exit Select
            Case "РД"
                _canLinkIncoming = Settings.[Instance].ManReportRDShowMailsSection
                Exit Select
            Case "РИ"
                _canLinkIncoming = Settings.[Instance].ManReportRIShowMailsSection
                Exit Select
            Case "УД"
                _canLinkIncoming = Settings.[Instance].ManReportUDShowMailsSection
                Exit Select
            Case Else
                flpIncludeInMailSection.Visible = False
                _canLinkIncoming = False
        End Select

        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Handler for a selection in the reply search. When the guard allows, it takes the selected
    ''' incoming item's id and sender and marks the form as a reply. The linked-incoming link is
    ''' shown only for a reply with a non-blank recipient.
    ''' </summary>
    Public Sub LoadMailData(usageData As DataRow)

        If _FindComboReply = True Then
            _mailInId = DBCommon.GuidDBValue(usageData, "mail_id")
            linkRecipient.txtText.Text = DBCommon.StringDBValue(usageData, "sender", DBCommon.DBTypeEnum.String)

            ' Only MailIn rows carry a contact, both report flags and a reply type. For other row
            ' types, only the id and sender are taken over.
            If TypeOf usageData Is MailDS.MailInRow Then
                Dim mailInRow As MailDS.MailInRow = DirectCast(usageData, MailDS.MailInRow)
                If Not mailInRow.Iscontact_idNull Then
                    Dim contactRow = BO.ContactBO.GetById(mailInRow.contact_id, Nothing).Contact(0)
                    txtDeliveryAddress.Text = BO.ContactBO.GetContactPostAddressFromRow(contactRow)
                End If
                cbInReportMeasures.Checked = mailInRow.include_report
                cbInReportOtherData.Checked = mailInRow.include_report_other_data

                'Установка значения типа ответа
                SetComboReply(DBCommon.IntDBValue(mailInRow, "type_reply", 0))
                _isReply = True
            End If

        End If

        linkedMailIn.Visible = _isReply AndAlso Not String.IsNullOrWhiteSpace(linkRecipient.txtText.Text)
    End Sub

    ''' <summary>
    '''     Установка выбранного значения типа ответа
    ''' </summary>
    ''' <param name="requestType"></param>
    Private Sub SetComboReply(requestType As Integer)
        ' Only request type 34 is copied into the combo; any other value leaves the current
        ' selection unchanged.
        Select Case requestType
            Case 34
                comboTypeRequest.SelectedValue = requestType
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Handler for typing in the reply search: the previous selection no longer applies, so while
    ''' the guard allows, recipient, request type and document name are reset. The link is then
    ''' hidden because the recipient is blank.
    ''' </summary>
    Public Sub ResetRecipient()
        If _FindComboReply Then
            linkRecipient.txtText.Text = String.Empty
            comboTypeRequest.SelectedIndex = 0
            txtDocumentName.Text = String.Empty
            linkedMailIn.Visible = _isReply AndAlso Not String.IsNullOrWhiteSpace(linkRecipient.txtText.Text)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new row (new record or exchange copy) or loads the existing one, then configures
    ''' the envelope, postal and reply controls from it and fills the form. It is called once from
    ''' the Load handler, before the field change handlers are attached.
    ''' </summary>
    Private Sub DefineMailOut()

        ' Exchange copies are created as new rows too, but keep the given _mailId until OK so that
        ' their existing attachments can be read from its folder now.
        If _linkCreate OrElse _openFromExchange Then
            _OldEnvelope = New MailOutDS()
            _envelope = BO.MailOutBO.NewMailOutRow(_OldEnvelope)

            If _openFromExchange Then
                listItemListFile.AddRange(GetFileFromFolder(GetPathMailAuto(False)))
                lstItems.Items.AddRange(listItemListFile.ToArray)
            Else
                _mailId = _envelope.mail_id
            End If

            DBCommon.SetDbValue(_envelope, "manproc_id", Util.FormatGuid(_manprocId), DBCommon.DBTypeEnum.Guid)
            ' The next free outgoing number for the procedure is proposed; the user can change it.
            DBCommon.SetDbValue(_envelope, "mail_number", BO.MailOutBO.GetNextMailNumber(_manprocId, Nothing), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "type_request", CStr(_docType), DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(_envelope, "document_name", _docText, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "sender", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "sender_address", String.Empty, DBCommon.DBTypeEnum.String)
            ' New rows default to today's send date and an empty receipt date. The transaction,
            ' registry and reply links start as Guid.Empty.
            DBCommon.SetDbValue(_envelope, "send_date", DateTime.Now.ToShortDateString(), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_envelope, "receipt_date", String.Empty, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_envelope, "is_return", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "post_track_number", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "transaction_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_envelope, "include_report", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "include_report_other_data", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "mail_registry_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_envelope, "reply_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            ' Adding the row to _OldEnvelope is what lets Create in SaveFormItem persist it.
            _OldEnvelope.MailOut.AddMailOutRow(_envelope)
        Else
            _OldEnvelope = BO.MailOutBO.GetById(_mailId)
            _envelope = _OldEnvelope.MailOut(0)

            ' The copy is taken before the controls are filled, so later edits to _envelope do not
            ' shift the change-log baseline.
            _LastMailNewDS = New MailOutDS()
            _LastMailNewDS.MailOut.ImportRow(_envelope)

            lstItems.Items.AddRange(GetFileFromFolder(GetPathMailAuto(False)).ToArray)
        End If

        _includeReportMeasures = _envelope.include_report
        _includeReportOtherData = _envelope.include_report_other_data

        ' Envelope sizes come as key/value pairs: the key is stored in type_envelope and the value
        ' is displayed.
        Dim listTypeEnvelope = Accounting.PostalMailHelper.GetEnvelopeSizes()
        cmbTypeEnvelope.DataSource = New BindingSource(listTypeEnvelope, Nothing)
        cmbTypeEnvelope.DisplayMember = "Value"
        cmbTypeEnvelope.ValueMember = "Key"

        ' A new record starts with the envelope type last saved by SetUCControlData; otherwise the
        ' stored value is used. If that leaves nothing selected, the selection falls back to C4.
        If _linkCreate AndAlso Not String.IsNullOrEmpty(Settings.[Instance].AMailRegistryTypeEnvelope) Then
            cmbTypeEnvelope.SelectedValue = Settings.[Instance].AMailRegistryTypeEnvelope
        Else
            cmbTypeEnvelope.SelectedValue = _envelope.type_envelope
        End If

        If cmbTypeEnvelope.SelectedValue Is Nothing Then
            cmbTypeEnvelope.SelectedValue = "C4" 'Даём конвертам умолчательный тип
        End If

        ' Records registered with the postal service (non-empty russian_post_id) get a read-only
        ' amount and track number, and show the envelope type as text instead of the combo.
        txtDeclaredAmount.ReadOnly = _envelope.russian_post_id <> String.Empty
        cmbTypeEnvelope.Visible = _envelope.russian_post_id = String.Empty
        txtTypeEnvelopeReadOnly.Visible = _envelope.russian_post_id <> String.Empty

        txtTypeEnvelopeReadOnly.Text = listTypeEnvelope(cmbTypeEnvelope.SelectedValue.ToString())
        txtPostTrackNumber.ReadOnly = _envelope.russian_post_id <> String.Empty

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")

        ' The record counts as a reply when an incoming id was passed or the row already has a
        ' reply_id.
        _isReply = (_mailInId <> Nothing AndAlso _mailInId <> Guid.Empty) Or Not _envelope.Isreply_idNull
        _adjoiningIncomingExists = HasLinkedMailIn()

        ' Once an incoming item refers to this outgoing, the return flag can no longer be changed.
        cbReturn.Enabled = Not _adjoiningIncomingExists

        ' Without a fixed link, the incoming items are queried with a receipt date six months
        ' before now.
        Dim monthIndex As Integer = -6
        Dim mailInDataset As MailDS

        ' Reply case: the incoming id is taken from reply_id if none was passed, written back into
        ' the row, and both sets are loaded for that id.
        If _isReply Then
            If _mailInId = Guid.Empty Then
                _mailInId = CType(IIf(Not _envelope.Isreply_idNull, _envelope.reply_id, Guid.Empty), Guid)
            End If

            DBCommon.SetDbValue(_envelope, "reply_id", Util.FormatGuid(_mailInId), DBCommon.DBTypeEnum.Guid)
            _mail_outDS = BO.Mail.MailInBO.GetByManProcIdAndMailId(_manprocId, _mailInId)
            _mailIn_WithoutAnswerDS = BO.Mail.MailInBO.GetWithoutReplyByManProcIdAndMailId(_manprocId, _mailInId)

        ElseIf _adjoiningIncomingExists Then

            ' Incoming items point at this outgoing: the full set is loaded by reply id, which
            ' SetSettingRecordContext later relies on.
            _mail_outDS = BO.Mail.MailInBO.GetByManProcIdAndReplyId(_manprocId, _mailId, DB.g_Connection)
            _mailIn_WithoutAnswerDS = BO.Mail.MailInBO.GetWithoutReplyByManProcIdAndMailId(_manprocId, _mailInId)

        ElseIf Not _linkCreate AndAlso Not _envelope.Isreply_idNull Then

            ' An existing row with a reply_id queries both sets with the six-month date together
            ' with that reply_id.
            _mail_outDS = BO.Mail.MailInBO.GetByManProcIdAndReceiptDateOrMailId(_manprocId, DateTime.Now.AddMonths(monthIndex), _envelope.reply_id)
            _mailIn_WithoutAnswerDS = BO.Mail.MailInBO.GetWithoutReplyByManProcIdAndReceiptDateOrMailId(_manprocId, DateTime.Now.AddMonths(monthIndex), _envelope.reply_id)

        Else
            ' Otherwise only the six-month date is used.
            _mail_outDS = BO.Mail.MailInBO.GetByManProcIdAndReceiptDate(_manprocId, DateTime.Now.AddMonths(monthIndex))
            _mailIn_WithoutAnswerDS = BO.Mail.MailInBO.GetWithoutReplyByManProcIdAndReceiptDate(_manprocId, DateTime.Now.AddMonths(monthIndex))
        End If

        ' The full set is offered for replies, exchange copies and outgoings that are already
        ' answered; otherwise only items without a reply are offered.
        If _isReply OrElse _openFromExchange OrElse _adjoiningIncomingExists Then
            mailInDataset = _mail_outDS
        Else
            mailInDataset = _mailIn_WithoutAnswerDS
        End If

        _replySearchControl.Init(mailInDataset, ReplyFormatTitle, ReplyColumnTitle)

        ' With a fixed link, the without-reply toggle is hidden and the first item is preselected
        ' without leaving the drop-down open.
        If _isReply OrElse _adjoiningIncomingExists Then
            cbWithOutReply.Visible = False
            _replySearchControl.ComboBox.SelectedIndex = 0
            _replySearchControl.ComboBox.IsDropDownOpen = False
        End If

        ''Поиск связанной входящей корреспонденции
        linkedMailIn.Visible = _isReply OrElse _adjoiningIncomingExists

        ' Fills the controls from the row. The waiting-date box is enabled, and its checkbox
        ' ticked, only when the row has a response_waiting_date.
        SetFormMailOut()
        mtbResponseWaitingDate.Enabled = Not _envelope.Isresponse_waiting_dateNull
        If mtbResponseWaitingDate.Enabled Then
            cbResponseWaiting.Checked = True
            mtbResponseWaitingDate.Text = _envelope.response_waiting_date.ToShortDateString
        End If
        CalculateCalendarDays()

        ' The initial validation decides whether OK and Add More start enabled.
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' Shows the rounded number of days between the send and waiting dates; for example, the 1st to
    ''' the 22nd of the same month gives 21. The label is hidden when either box does not parse as a
    ''' date.
    ''' </summary>
    Private Sub CalculateCalendarDays()
        Dim sendDate As DateTime
        Dim waitingDate As DateTime
        If DateTime.TryParse(mtbSendDate.Text, sendDate) AndAlso DateTime.TryParse(mtbResponseWaitingDate.Text, waitingDate) Then
            lblCalendarDays.Visible = True
            Dim difference = waitingDate.Subtract(sendDate)
            lblCalendarDays.Text = String.Format("({0} календ. дн.)", Math.Round(difference.TotalDays))
        Else
            lblCalendarDays.Visible = False
            lblCalendarDays.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Load handler. It wires the reply search events, applies read-only mode and builds the row
    ''' through DefineMailOut. Only then does it attach SetUCControlData to the editable controls,
    ''' so filling them from the row does not write back into it.
    ''' </summary>
    Private Sub DefineControl(sender As Object, e As EventArgs) Handles MyBase.Load
        'Ответы
        AddHandler _replySearchControl.ChangeSelectItemEvent, AddressOf LoadMailData
        AddHandler _replySearchControl.TextChange, AddressOf ResetRecipient

        'Общие поля
        comboTypeRequest.Items.Clear()
        comboTypeRequest.DisplayMember = "Value"
        comboTypeRequest.ValueMember = "Key"

        ' Applies when the flags equal ReadOnlyForm: the tabs and the button panel are disabled
        ' before any data is loaded.
        If _formSettings.FormSettingFlags = FormSettingFlag.ReadOnlyForm Then
            tbpAttacedFiles.Enabled = False
            tbpPostAttr.Enabled = False
            tbpMailOutProps.Enabled = False
            pnlControls.Enabled = False
        End If

        DefineMailOut()

        AddHandler txtMailNumber.TextChanged, AddressOf SetUCControlData
        AddHandler comboTypeRequest.SelectedIndexChanged, AddressOf SetUCControlData
        AddHandler txtDocumentName.TextChanged, AddressOf SetUCControlData
        AddHandler linkRecipient.txtText.TextChanged, AddressOf SetUCControlData
        AddHandler txtDeliveryAddress.TextChanged, AddressOf SetUCControlData
        AddHandler mtbSendDate.TextChanged, AddressOf SetUCControlData
        AddHandler mtbReceiptDate.TextChanged, AddressOf SetUCControlData
        AddHandler mtbResponseWaitingDate.TextChanged, AddressOf SetUCControlData
        AddHandler cbResponseWaiting.CheckStateChanged, AddressOf SetUCControlData
        AddHandler cbReturn.CheckStateChanged, AddressOf SetUCControlData
        AddHandler txtPostTrackNumber.TextChanged, AddressOf SetUCControlData
        AddHandler cbInReportMeasures.CheckStateChanged, AddressOf SetUCControlData
        AddHandler cbInReportOtherData.CheckStateChanged, AddressOf SetUCControlData
        AddHandler cbInReportApplications.CheckStateChanged, AddressOf SetUCControlData
        AddHandler txtNotes.TextChanged, AddressOf SetUCControlData
        AddHandler txtMeasureText.TextChanged, AddressOf SetUCControlData
        AddHandler txtMailOutComment.TextChanged, AddressOf SetUCControlData

        ' When linking is not allowed, a help icon explains the disabled checkbox; failing to load
        ' the icon only logs an error.
        If Not _canLinkIncoming Then
            Try
                iconQuestionCheckboxDisabled.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при добавлении иконки с подсказкой", ex)
            End Try
        Else
            iconQuestionCheckboxDisabled.Enabled = False
        End If

        DefineMailOutPostAttr()
    End Sub

    ''' <summary>
    ''' Fills the postal attributes only for records registered with the postal service, reading the
    ''' mail registry row the record belongs to for shipment and notification type. Zero weight,
    ''' amount or cost is shown blank; for example, weight 20 shows as 20 with the gram suffix, and
    ''' a cost of 150 shows two decimals with the rouble suffix.
    ''' </summary>
    Private Sub DefineMailOutPostAttr()
        If _envelope.russian_post_id <> String.Empty Then
            Dim mailRegistry = BO.Mail.MailRegistryBO.GetById(_manprocId, _envelope.mail_registry_id)
            lblTypeShipmentValue.Text = Accounting.PostalMailHelper.GetMailTypeName(mailRegistry.MailRegistry(0).mail_type)

            lblWeightValue.Text = If(_envelope.weight <> 0, _envelope.weight.ToString() & " гр.", "")
            txtDeclaredAmount.Text = If(Convert.ToDouble(_envelope.declared_amount) <> 0, _
                                            _envelope.declared_amount.ToString(), "")

            lblShippingAmountValue.Text = If(Convert.ToDouble(_envelope.russian_post_shipment_amount) <> 0, _
                                                 _envelope.russian_post_shipment_amount.ToString("N2") & " руб.", "")
            If Not String.IsNullOrEmpty(_envelope.post_track_number) Then
                txtPostTrackNumber.Text = _envelope.post_track_number
            End If

            ' Notification codes map to labels; an empty or unrecognised code leaves the label
            ' unchanged.
            Select Case mailRegistry.MailRegistry(0).type_notification
                Case ""
                Case "without_notice"
                    lblTypeNotifyValue.Text = "Без уведомления"
                Case "simple_notice"
                    lblTypeNotifyValue.Text = "С простым уведомлением"
                Case "order_notice"
                    lblTypeNotifyValue.Text = "С заказным уведомлением"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks all fields through one ValidationContext bound to the tooltip, enables OK and Add
    ''' More from the result and returns it. Number and document name are required, while dates are
    ''' optional but must be valid when filled.
    ''' </summary>
    Private Function ValidateControls() As Boolean
        Dim vc As New Validation.ValidationContext(ttValidation)

        vc.ValidateRequired(txtMailNumber, -1, False)
        vc.ValidateRequired(txtDocumentName, -1, False)

        vc.ValidateDate(mtbSendDate, False)
        vc.ValidateDate(mtbReceiptDate, False)
        ' Accepts up to 14 digits with an optional dot or comma followed by one or two decimals:
        ' 1500 and 1500,5 pass, while 1500.555 and 12a fail.
        vc.ValidateRegEx(txtDeclaredAmount, "^\d{1,14}([\.\,]\d{1,2})?$", "Введённое значение не является суммой")

        ' While waiting is on, the waiting date is required, must not be before the send date, and
        ' must be 1 to 100 days after it. For example, sending and waiting on the same day gives 0
        ' and fails.
        If cbResponseWaiting.Checked Then
            vc.ValidateRequired(mtbResponseWaitingDate)
            vc.ValidateDate(mtbResponseWaitingDate, False)

            Dim sendDate As DateTime
            Dim waitingDate As DateTime
            If DateTime.TryParse(mtbSendDate.Text, sendDate) AndAlso DateTime.TryParse(mtbResponseWaitingDate.Text, waitingDate) Then
                Dim waitingDays As Integer = CInt(waitingDate.Subtract(sendDate).TotalDays)
                vc.ValidateDateMin(mtbResponseWaitingDate, sendDate, "Дата ожидания не может быть меньше даты отправки.")
                vc.ValidateIf(mtbResponseWaitingDate, waitingDays = 0, "Количество дней ожидания не может быть равно 0")
                vc.ValidateIf(mtbResponseWaitingDate, waitingDays > 100, "Количество дней ожидания не может быть больше 100")
            End If
        Else
            ' When waiting is off, the waiting date is marked valid whatever it contains.
            vc.MarkValid(mtbResponseWaitingDate)
        End If

        ' Each report checkbox applies its own rule to the shared formulation box. When checked,
        ' the placeholder counts as empty; when unchecked, the box goes to ValidateRequired with
        ' True instead of False.
        If cbInReportMeasures.Checked Then
            If txtMeasureText.Text = TextsComponentDefaultText Then
                vc.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                vc.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            vc.ValidateRequired(txtMeasureText, -1, True)
        End If
        If cbInReportOtherData.Checked Then
            If txtMeasureText.Text = TextsComponentDefaultText Then
                vc.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                vc.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            vc.ValidateRequired(txtMeasureText, -1, True)
        End If

        btnOk.Enabled = vc.Validated
        btnAddMore.Enabled = vc.Validated

        Return vc.Validated

    End Function

    ''' <summary>
    ''' Runs on every edit of the bound controls. It first keeps the waiting date in step with its
    ''' checkbox, proposing a date 21 days after the send date when the box is empty (a send date on
    ''' the 1st gives the 22nd). Only if every field then validates are all controls copied into
    ''' _envelope; while anything is invalid, the row keeps its last valid values.
    ''' </summary>
    Private Sub SetUCControlData(sender As Object, e As System.EventArgs)
        mtbResponseWaitingDate.Enabled = cbResponseWaiting.Checked
        If Not cbResponseWaiting.Checked Then
            mtbResponseWaitingDate.Text = ""
        End If
        If mtbResponseWaitingDate.Enabled Then
            Dim sendDate As DateTime
            ' The dots are removed because the empty date mask still displays them.
            If String.IsNullOrWhiteSpace(mtbResponseWaitingDate.Text.Replace(".", "")) AndAlso DateTime.TryParse(mtbSendDate.Text, sendDate) Then
                mtbResponseWaitingDate.Text = sendDate.AddDays(21).ToShortDateString()
            End If
        End If
        CalculateCalendarDays()

        If ValidateControls() Then
            DBCommon.SetDbValue(_envelope, "mail_number", txtMailNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "type_request", CStr(comboTypeRequest.SelectedValue), DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(_envelope, "document_name", txtDocumentName.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "sender", linkRecipient.txtText.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "sender_address", txtDeliveryAddress.Text, DBCommon.DBTypeEnum.String)

            ' Invalid or empty dates are stored as null.
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(_envelope, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                _envelope.Setsend_dateNull()
            End If

            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                DBCommon.SetDbValue(_envelope, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_envelope, "receipt_date", CType(Nothing, String), DBCommon.DBTypeEnum.Date)
            End If

            If Validation.ValidationContext.DateIsValid(mtbResponseWaitingDate, False) Then
                DBCommon.SetDbValue(_envelope, "response_waiting_date", mtbResponseWaitingDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_envelope, "response_waiting_date", CType(Nothing, String), DBCommon.DBTypeEnum.Date)
            End If

            ' The selected search item supplies reply_id, unless incoming items already point at
            ' this outgoing, in which case reply_id is cleared.
            Dim existingMailIn = CType(_replySearchControl.ComboBox.SelectedItem, SelectSearch)

            If existingMailIn IsNot Nothing AndAlso Not _adjoiningIncomingExists Then
                DBCommon.SetDbValue(_envelope, "reply_id", existingMailIn.Item("mail_id").ToString(), DBCommon.DBTypeEnum.Guid)
            Else
                DBCommon.SetDbValue(_envelope, "reply_id", CType(Nothing, String), DBCommon.DBTypeEnum.Guid)
            End If

            DBCommon.SetDbValue(_envelope, "is_return", cbReturn.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "post_track_number", txtPostTrackNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_envelope, "include_report", cbInReportMeasures.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "include_report_other_data", cbInReportOtherData.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_envelope, "include_report_applications", cbInReportApplications.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)

            ' Placeholders are saved as empty strings.
            If txtNotes.Text = NotesDefaultText Then
                DBCommon.SetDbValue(_envelope, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_envelope, "notes", txtNotes.Text, DBCommon.DBTypeEnum.String)
            End If

            If txtMeasureText.Text = TextsComponentDefaultText Then
                DBCommon.SetDbValue(_envelope, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_envelope, "report_string", txtMeasureText.Text, DBCommon.DBTypeEnum.String)
            End If

            If txtMailOutComment.Text = MailOutCommentDefaultText Then
                DBCommon.SetDbValue(_envelope, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_envelope, "russian_post_comment", txtMailOutComment.Text, DBCommon.DBTypeEnum.String)
            End If

            ' A dot is turned into a comma, so both separators accepted by ValidateControls reach
            ' SetDbValue in one form; for example, 10.5 is passed as 10,5.
            DBCommon.SetDbValue(_envelope, "declared_amount", txtDeclaredAmount.Text.Replace(".", ","), DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(_envelope, "type_envelope", cmbTypeEnvelope.SelectedValue.ToString(), DBCommon.DBTypeEnum.String)

            ' The chosen envelope type becomes the default for the next new record.
            Settings.[Instance].AMailRegistryTypeEnvelope = _envelope.type_envelope

        End If

    End Sub

#End Region

#Region "SetFormElement"

    ''' <summary>
    ''' Copies a row into the controls. New records show the row in _OldEnvelope; otherwise the row
    ''' is reloaded by _mailId, which for an exchange copy is the source record. The mail number
    ''' always comes from _envelope.
    ''' </summary>
    Private Sub SetFormMailOut()
        Dim envelope As MailOutDS.MailOutRow

        If _linkCreate Then
            envelope = _OldEnvelope.MailOut(0)
        Else
            envelope = BO.MailOutBO.GetById(_mailId).MailOut(0)
        End If
        txtMailNumber.Text = _envelope.mail_number

        ' Setting the combo fires DefaultCheckedReportState, which may change the measures
        ' checkbox and the document name; both are overwritten from the row further down.
        Dim typeRequest As Integer = DBCommon.IntDBValue(envelope, "type_request", 0)
        comboTypeRequest.DataSource = App.Payments.RequestCodes.RequestTitles
        comboTypeRequest.SelectedValue = typeRequest

        ' The stored reply is restored with the guard off, so that search selection events do not
        ' overwrite recipient, name and type. Exchange copies skip this step.
        If Not _openFromExchange AndAlso Not envelope.Isreply_idNull() Then
            _FindComboReply = False
            _replySearchControl.SetMailId(envelope.reply_id)
            _FindComboReply = True
            cbWithOutReply.Visible = False
        End If

        txtDocumentName.Text = envelope.document_name
        linkRecipient.txtText.Text = envelope.sender
        txtDeliveryAddress.Text = envelope.sender_address

        If envelope.Issend_dateNull = True Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = envelope.send_date.ToShortDateString()
        End If

        ' Exchange copies start with no receipt date, return flag or track number.
        mtbReceiptDate.Text = String.Empty
        If Not _openFromExchange Then

            If Not envelope.Isreceipt_dateNull Then
                mtbReceiptDate.Text = envelope.receipt_date.ToShortDateString()
            End If

            cbReturn.Checked = envelope.is_return
            txtPostTrackNumber.Text = envelope.post_track_number
        End If

        cbInReportMeasures.Checked = envelope.include_report
        cbInReportOtherData.Checked = envelope.include_report_other_data
        cbInReportApplications.Checked = envelope.include_report_applications

        _includeReportOtherDataCurrentState = cbInReportOtherData.Checked

        ' Without linking permission, the other-data flag is shown but cannot be changed.
        If Not _canLinkIncoming Then
            cbInReportOtherData.Enabled = False
        End If

        txtNotes.Text = envelope.notes

        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = NotesDefaultText
            txtNotes.ForeColor = Drawing.Color.Gray
        End If

        ' Assigned after the report checkboxes, whose handlers may generate a formulation, so the
        ' stored text replaces it. An empty stored text shows the gray placeholder.
        txtMeasureText.Text = envelope.report_string

        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = TextsComponentDefaultText
            txtMeasureText.ForeColor = Drawing.Color.Gray
        Else
            txtMeasureText.ForeColor = Control.DefaultForeColor
        End If

        txtMailOutComment.Text = envelope.russian_post_comment

        ' Captured before the placeholder is applied, so an empty stored comment is remembered as
        ' an empty string.
        _lastcustomcomment = txtMailOutComment.Text

        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = MailOutCommentDefaultText
            txtMailOutComment.ForeColor = Drawing.Color.Gray
        Else
            txtMailOutComment.ForeColor = Control.DefaultForeColor

            ' Places the caret at the end of a real comment.
            Dim selectionLength = txtMailOutComment.Text.Length
            txtMailOutComment.[Select](selectionLength, selectionLength)
        End If

        SetLinkPostTransaction()

        If _linkCreate Then
            txtDocumentName.[Select]()
        End If

        ' A null or zero amount is shown blank; any other amount is formatted by
        ' getDeclaredAmount.
        txtDeclaredAmount.Text = String.Empty
        If Not envelope.Isdeclared_amountNull AndAlso Convert.ToDouble(envelope.declared_amount) <> 0 Then
            txtDeclaredAmount.Text = getDeclaredAmount(envelope.declared_amount)
        End If
    End Sub

    ''' <summary>
    '''     Проверка входящего на наличие в нём связанного исходящего
    ''' </summary>
    ''' <returns></returns>
    Private Function HasLinkedMailIn() As Boolean
        ' Loads every incoming row of the procedure and scans all of them; the result is True when
        ' any reply_id equals _mailId.
        Dim adjacentOutgoing As Boolean = False
        Dim mailInDataSet As MailDS = BO.Mail.MailInBO.GetByManProcId(_manprocId)
        If mailInDataSet IsNot Nothing Then
            For Each mailInRow In mailInDataSet.MailIn
                If Not mailInRow.Isreply_idNull AndAlso mailInRow.reply_id = _mailId Then
                    adjacentOutgoing = True
                End If
            Next
        End If
        Return adjacentOutgoing
    End Function

    ''' <summary>
    '''     Вывод числа в соответствии с документом
    ''' </summary>
    ''' <param name="Summ"></param>
    ''' <returns></returns>
    Private Function getDeclaredAmount(Summ As Decimal) As String
        ' Formats with two decimals in the invariant culture, drops the thousands separators and
        ' turns the point into a comma. For example, 1234.5 becomes 1,234.50, then 1234.50, then
        ' 1234,50.
        Dim provider As IFormatProvider = CultureInfo.InvariantCulture
        Return Summ.ToString("N2", provider) _
            .Replace(",", String.Empty) _
            .Replace(".", ",")
    End Function

    ''' <summary>
    ''' Sets the expense link caption; a null or empty transaction id means none is registered. An
    ''' id whose transaction no longer exists is reported to the user and cleared on the row, which
    ''' is persisted only if the form is saved.
    ''' </summary>
    Private Sub SetLinkPostTransaction()
        Dim noTransText = "Зарег. почтовый чек"
        Dim TransText = "Почтовый чек"
        If _envelope.Istransaction_idNull Then
            linkPostTransaction.Text = noTransText
            Return
        End If

        If _envelope.transaction_id = Guid.Empty Then
            linkPostTransaction.Text = noTransText
            Return
        End If

        Dim accountTransactions = BO.AccountTransactionBO.GetById(_envelope.transaction_id, Nothing)
        If accountTransactions.AccountTransaction.Any Then
            linkPostTransaction.Text = TransText
        Else
            ' Если расхода нет в базе, значит уже удалили
            Alert.Info(Me, "Для исходящего был зарегистрирован почтовый чек, но он был удален.")
            _envelope.Settransaction_idNull()
            linkPostTransaction.Text = noTransText
        End If
    End Sub

#End Region

#Region "SaveFormItem"

    ''' <summary>
    ''' OK handler; its order matters. It checks permission, updates linked incoming rows, builds
    ''' the log text against the baseline, copies the controls into _envelope, optionally marks a
    ''' creditor claim and persists the row. It then sends statistics, writes the log and saves
    ''' attachments into the folder of the now-final _mailId.
    ''' </summary>
    Private Sub SaveFormItem(sender As Object, e As EventArgs) Handles btnOk.Click

        Try
            ' Enterprise builds need Create for new or exchange records and Update otherwise; a
            ' refusal shows a warning and stops the save.
            If Common.g_IsEnterprise Then
                Dim permitted = False
                If _linkCreate OrElse _openFromExchange Then
                    permitted = PermissionChecker.IsOperationAvailable _
                        (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Create)
                Else
                    permitted =
                        PermissionChecker.IsOperationAvailable _
                            (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Update)
                End If
                If Not permitted Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
        End Try

        ' Passes the report flags as loaded and as now checked. The last argument is False.
        SetSettingRecordContext(_linkCreate OrElse _activeManproc, _isReply, _includeReportMeasures _
                          , _includeReportOtherData, cbInReportMeasures.Checked, cbInReportOtherData.Checked, False)

        ' New records and active procedures list their filled fields; existing records list their
        ' differences from _LastMailNewDS.
        If _linkCreate OrElse _activeManproc Then
            _logstext_changes = SetLogsForNewItem()
        Else
            _logstext_changes = SetLogsForChangeItem()
        End If

        ' Copies the controls into _envelope; if validation fails here, the row keeps its previous
        ' values and is still saved.
        SetUCControlData(sender, e)

        Dim mailInRow As MailDS.MailInRow
        Dim creditorClaim As CreditorRegistryDS.CreditorClaimRow

        ' For this request type on a reply, the linked incoming item's creditor claim may be
        ' marked; the prompt appears only when review_sent is null or not 2. With a valid send
        ' date, the mark is set with that date; otherwise it is cleared with DateTime.MinValue.
        If comboTypeRequest.SelectedValue = RequestTypeEnum.RequestBeIncludedInRCC AndAlso _isReply Then
            mailInRow = _mail_outDS.MailIn.FirstOrDefault(Function(r) r.mail_id = _envelope.reply_id)

            If mailInRow IsNot Nothing AndAlso Not mailInRow.Isclaim_idNull Then

                creditorClaim = BO.CreditorClaimBO.GetById(mailInRow.claim_id, Nothing)

                If creditorClaim IsNot Nothing AndAlso (creditorClaim.Isreview_sentNull OrElse (Not creditorClaim.Isreview_sentNull AndAlso creditorClaim.review_sent <> 2)) Then
                    If Alert.YesNo(Me, "Установить отметку 'Направлено возражение на требование кредитора' у связанного требования?") Then
                        If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                            BO.CreditorClaimBO.UpdateReviewSentByClaimId(creditorClaim.claim_id, True, DateTime.Parse(mtbSendDate.Text), Nothing)
                        Else
                            BO.CreditorClaimBO.UpdateReviewSentByClaimId(creditorClaim.claim_id, False, DateTime.MinValue, Nothing)
                        End If
                    End If
                End If
            End If
        End If

        ' An exchange copy takes its final id here, before the attachments are saved to the id's
        ' folder.
        If _linkCreate OrElse _openFromExchange Then
            If _openFromExchange Then
                _mailId = _envelope.mail_id
            End If

            BO.MailOutBO.Create(_OldEnvelope)
        Else
            BO.MailOutBO.Update(_OldEnvelope, Nothing, Nothing)
        End If

        Dim mainForm = DirectCast(AMABaseController.[Instance], ManagerProcedureForms.MainController)
        ' Statistics are sent when the other-data flag has just been checked, when the comment
        ' differs from the one loaded, and whenever waiting for a response is on.
        If Not _includeReportOtherDataCurrentState AndAlso cbInReportOtherData.Checked Then
            mainForm.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MailOutOtherDataCheckBox, Nothing)
        End If

        If Not String.IsNullOrEmpty(txtMailOutComment.Text) AndAlso txtMailOutComment.Text <> _lastcustomcomment Then
            mainForm.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MailOutChangeComment, Nothing)
        End If

        If cbResponseWaiting.Checked Then
            'В случае, если добавили ожидание ответа, то добавим статистику
            Addresses.DataMartStatistic.SendStatisticByName(CStr(485))
        End If

        ' The log is written only when logging is on and the host's MaxDebtors is 0.
        If Settings.[Instance].ASaveLog AndAlso CreditorClaims.Launcher.Host.MaxDebtors = 0 Then
            SetLog()
        End If

        ' Pending attachments are written into the record's folder and the list is cleared, which
        ' lets FormClosing update the pinned-file flag.
        For Each fileItem As Mail.ItemListFile In listItemListFile
            fileItem.Save(GetPathMailAuto(True))
        Next

        listItemListFile.Clear()

    End Sub

    ''' <summary>
    ''' Report-string builders for a linked incoming item: the sender appended as a labelled field,
    ''' the sender declined into the genitive case, or the sender used as it is.
    ''' </summary>
    Private Function FormatReportStringWithSender(documentName As String, senderName As String) As String
        Return String.Format("получено {0}, отправитель: {1}", documentName, senderName)
    End Function

    ''' <summary>
    ''' Used for contacts of the Tax type, whose name is declined before being inserted.
    ''' </summary>
    Private Function FormatReportStringDeclined(documentName As String, senderName As String) As String
        Return String.Format("получено {0} от {1}", documentName, GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(senderName, Padezh.Genitive))
    End Function

    Private Function FormatReportStringFrom(documentName As String, senderName As String) As String
        Return String.Format("получено {0} от {1}", documentName, senderName)
    End Function

    ''' <summary>
    ''' Keeps linked incoming rows in step with this outgoing before it is saved. For a new reply,
    ''' it copies the other-data flag to the incoming item and generates a report string if that
    ''' item has none. For an existing non-reply whose measures or other-data flag was removed, it
    ''' copies both current flags to every incoming row pointing at it and tells the user which
    ''' report tables lose them.
    ''' </summary>
    Private Sub SetSettingRecordContext(isNew As Boolean,
                                        isReply As Boolean _
                               , hadMeasureIncludeReport As Boolean _
                               , hadOtherIncludeReport As Boolean _
                               , hasMeasureIncludeReport As Boolean _
                               , hasOtherIncludeReport As Boolean _
                                        , isExchange As Boolean)
        Dim mailInRow As MailDS.MailInRow
        Dim mailInRow_TextSend As String
        If isNew Then
            If isReply Then
                mailInRow = _mail_outDS.MailIn.FirstOrDefault(Function(r) r.mail_id = _envelope.reply_id)

                ' The notice appears only when the flag is being switched on for an incoming item
                ' that did not already have it.
                If hasOtherIncludeReport AndAlso mailInRow IsNot Nothing AndAlso Not mailInRow.include_report_other_data Then
                    mailInRow_TextSend = InReportDescription
                    If Not String.IsNullOrEmpty(mailInRow_TextSend) Then
                        Alert.Info(Me, mailInRow_TextSend)
                    End If
                End If

                If mailInRow IsNot Nothing Then
                    DBCommon.SetDbValue(mailInRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                    ' An incoming item's existing report string is never replaced.
                    If String.IsNullOrEmpty(mailInRow.report_string) Then
                        Dim stringReportComponent = String.Empty

                        Dim documentName = String.Empty
                        Dim senderName = String.Empty
                        If Not mailInRow.Isdocument_nameNull() Then
                            documentName = mailInRow.document_name
                        End If
                        If Not mailInRow.IssenderNull() Then
                            senderName = mailInRow.sender
                        End If

                        ' Wording choice: no contact, or a contact id with no row, uses the
                        ' labelled-sender form; a Tax type contact gets the declined form; any
                        ' other contact gets the plain form.
                        If mailInRow.Iscontact_idNull Then
                            stringReportComponent = FormatReportStringWithSender(documentName, senderName)
                        Else
                            Dim contDS = BO.ContactBO.GetById(mailInRow.contact_id, Nothing)
                            If contDS.Contact.Count > 0 Then
                                If contDS.Contact(0).type_id = DBCommon.GetGuid(DBCommon.ContactType.Tax) Then
                                    stringReportComponent = FormatReportStringDeclined(documentName, senderName)
                                Else
                                    stringReportComponent = FormatReportStringFrom(documentName, senderName)
                                End If
                            Else
                                stringReportComponent = FormatReportStringWithSender(documentName, senderName)
                            End If
                        End If

                        If Not String.IsNullOrEmpty(stringReportComponent) Then
                            DBCommon.SetDbValue(mailInRow, "report_string", stringReportComponent, DBCommon.DBTypeEnum.String)
                        End If
                    End If
                    BO.Mail.MailInBO.Update(_mail_outDS, Nothing)
                End If
            End If
        End If

        ' A flag counts as excluded only when it was set at load and is unchecked now; for
        ' example, measures True at load and unchecked now gives measureExcluded.
        Dim measureExcluded As Boolean = hadMeasureIncludeReport And Not hasMeasureIncludeReport
        Dim otherExcluded As Boolean = hadOtherIncludeReport And Not hasOtherIncludeReport

        If measureExcluded OrElse otherExcluded Then
            If Not isNew AndAlso Not isReply Then
                ' Incoming rows whose reply_id is this outgoing are taken from _mail_outDS. If
                ' none are found in that set, no message is shown and nothing is updated.
                Dim adjoiningNotInReportIncomings As List(Of MailDS.MailInRow) = _mail_outDS.MailIn.Where(
                   Function(r) Not r.Isreply_idNull AndAlso r.reply_id = _envelope.mail_id).ToList

                If adjoiningNotInReportIncomings IsNot Nothing AndAlso adjoiningNotInReportIncomings.Count > 0 Then
                    Dim notificationText = String.Empty

                    ' The message wording depends on whether there is one row or several, and on
                    ' which flags were removed. A message is shown only when one of these cases
                    ' applies.
                    If adjoiningNotInReportIncomings.Count = 1 Then

                        If measureExcluded And Not otherExcluded Then
                            notificationText = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If Not measureExcluded And otherExcluded Then
                            notificationText = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If measureExcluded And otherExcluded Then
                            notificationText = "Внимание! Связанное входящее не отобразится в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции»"
                        End If

                    End If

                    If adjoiningNotInReportIncomings.Count > 1 Then

                        If measureExcluded And Not otherExcluded Then
                            notificationText = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If Not measureExcluded And otherExcluded Then
                            notificationText = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If measureExcluded And otherExcluded Then
                            notificationText = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции"
                        End If

                    End If

                    If Not String.IsNullOrEmpty(notificationText) Then
                        Alert.Info(Me, notificationText)
                    End If

                    ' Both current flags are copied to each linked row, not only the removed one,
                    ' and the whole incoming set is then saved.
                    For Each adjoiningNotInReportIncoming In adjoiningNotInReportIncomings
                        DBCommon.SetDbValue(adjoiningNotInReportIncoming, "include_report", cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                        DBCommon.SetDbValue(adjoiningNotInReportIncoming, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                    Next

                    BO.Mail.MailInBO.Update(_mail_outDS, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel handler. An expense registered for a new record, or created in this session, is
    ''' offered for deletion, because its link exists only on the row that is not being saved.
    ''' </summary>
    Private Sub DeleteConnectLinkPostTransaction(sender As Object, e As EventArgs) Handles btnCancel.Click
        If (_linkCreate Or _setReceiptDate) AndAlso _envelope.Istransaction_idNull = False AndAlso
                _envelope.transaction_id <> Guid.Empty AndAlso
                Alert.YesNo(Me, "Вы уже создали запись о расходах на почтовые услуги. Удалить её?") Then
            Dim id = New Guid() {_envelope.transaction_id}
            BO.AccountTransactionBO.Delete(id, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Recipient lookup selection: takes a contact's short or full name, or a debtor's full name.
    ''' The second address is used when filled, otherwise the first. An empty address part leaves ",
    ''' , ", which is collapsed, so "A, , B" becomes "A, B".
    ''' </summary>
    Private Sub SetUCobjectPicker(sender As OBVEVO.UIBase.UCObjectPicker, usageData As DataRow) Handles linkRecipient.Selected
        Dim _contactAddress As String = String.Empty
        Dim _nameContact As String = String.Empty

        If TypeOf usageData Is ContactDS.ContactRow Then
            Dim lk As ContactDS.ContactRow = DirectCast(usageData, ContactDS.ContactRow)
            _nameContact = getStringContactName(lk)

            If Not lk.Isa_address2Null And lk.a_address2.Length > 0 Then
                _contactAddress = StringUtils.Address(lk.post_index2, lk.region2, lk.city2, lk.a_address2, StringUtils.AddressForm.Long)
            Else
                _contactAddress = StringUtils.Address(lk.post_index, lk.region1, lk.city, lk.a_address, StringUtils.AddressForm.Long)
            End If

        ElseIf TypeOf usageData Is DeptorDS.DeptorRow Then
            Dim lk As DeptorDS.DeptorRow = DirectCast(usageData, DeptorDS.DeptorRow)
            _nameContact = lk.fullname

            If Not lk.Isa_address2Null And lk.a_address2.Length > 0 Then
                _contactAddress = StringUtils.Address(lk.post_index2, lk.region2, lk.city2, lk.a_address2, StringUtils.AddressForm.Long)
            Else
                _contactAddress = StringUtils.Address(lk.post_index, lk.region1, lk.city, lk.a_address, StringUtils.AddressForm.Long)
            End If
        End If
        _contactAddress = _contactAddress.Replace(", , ", ", ")
        txtDeliveryAddress.Text = _contactAddress
        linkRecipient.txtText.Text = _nameContact

        ValidateControls()
    End Sub

    ''' <summary>
    ''' Returns the short name when it is present and non-empty; otherwise the full name built by
    ''' ContactBO.
    ''' </summary>
    Private Function getStringContactName(contact As ContactDS.ContactRow) As String
        If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
            Return BO.ContactBO.GetFullName(contact)
        End If

        Return contact.shortname
    End Function

    ''' <summary>
    ''' Lists the files directly in the folder, without subfolders, as attachment items; an empty
    ''' path or a missing folder yields an empty list.
    ''' </summary>
    Private Function GetFileFromFolder(folderPath As String) As List(Of Mail.ItemListFile)
        Dim _fileItem As List(Of Mail.ItemListFile) = New List(Of Mail.ItemListFile)
        If Not String.IsNullOrEmpty(folderPath) Then

            Dim _fileStore As DirectoryInfo

            _fileStore = New DirectoryInfo(folderPath)

            If _fileStore.Exists Then
                For Each fileInfo As FileInfo In _fileStore.GetFiles
                    _fileItem.Add(New Mail.ItemListFile(fileInfo.FullName))
                Next
            End If
        End If

        Return _fileItem
    End Function

    ''' <summary>
    ''' Adds the picked files as pending attachments, which are listed now and copied into the
    ''' record's folder only at OK. Enterprise builds need Create when _mailId is empty and Update
    ''' otherwise.
    ''' </summary>
    Private Sub AddFileList(sender As Object, e As EventArgs) Handles lblAdd.Click
        Try
            If Common.g_IsEnterprise Then
                Dim permitted = False
                If _mailId = Guid.Empty Then
                    permitted =
                        PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject,
                                                               AppCommands.CommonEmployer.Create)
                Else
                    permitted =
                        PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject,
                                                               AppCommands.CommonEmployer.Update)
                End If
                If Not permitted Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
        End Try

        Using AFileselect As OpenFileDialog = New OpenFileDialog() With {
                .Multiselect = True
        }
        If AFileselect.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            For Each AFile As String In AFileselect.FileNames
                Dim mindFile As Mail.ItemListFile = New Mail.ItemListFile(AFile)
                listItemListFile.Add(mindFile)
                ' Each file adds a fragment to the log text; DelFileList removes it again if the
                ' file is dropped before saving.
                _addFiles += "файл с именем " + mindFile.FileName + ", расположен: " + mindFile.FilePath
                lstItems.Items.Add(mindFile)
            Next

            ' The last added file is selected, which triggers its preview.
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Removes the selected attachment. A pending file is only dropped from the list and the log
    ''' text. A stored file is deleted from disk at once after confirmation and logged, even if the
    ''' form is cancelled afterwards. Enterprise builds need the Delete permission.
    ''' </summary>
    Private Sub DelFileList(sender As Object, e As EventArgs) Handles lblDelete.Click
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable _
                    (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
        End Try

        If lstItems.SelectedItem IsNot Nothing Then
            Dim selectedFile As Mail.ItemListFile = CType(lstItems.SelectedItem, Mail.ItemListFile)

            If listItemListFile.Contains(selectedFile) Then
                listItemListFile.Remove(selectedFile)
                Dim addedText As String = "файл с именем " + selectedFile.FileName + ", расположен: " + selectedFile.FilePath
                Dim addedPos As Integer = _addFiles.IndexOf(addedText)
                If addedPos >= 0 Then
                    _addFiles = _addFiles.Remove(addedPos, addedText.Length)
                End If
            Else
                If Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", DirectCast(lstItems.SelectedItem, Mail.ItemListFile).FileName)) Then
                    File.Delete(selectedFile.FullFilePath)
                    _deleteFiles += selectedFile.FullFilePath
                Else
                    Exit Sub
                End If
            End If
            lstItems.Items.Remove(selectedFile)
        End If
    End Sub

    ''' <summary>
    ''' Hover handlers swap the add and delete icons and gray the label text, restoring both when
    ''' the pointer leaves.
    ''' </summary>
    Private Sub Label01MouseEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        DirectCast(sender, Label).Image = IconList.GetImage("TAddElement2.png")
        DirectCast(sender, Label).ForeColor = Color.DarkGray
    End Sub

    Private Sub Label02MouseEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        DirectCast(sender, Label).Image = IconList.GetImage("TAddElement.png")
        DirectCast(sender, Label).ForeColor = Color.Black
    End Sub

    Private Sub Label03MouseEnter(sender As Object, e As EventArgs) Handles lblDelete.MouseEnter
        DirectCast(sender, Label).Image = IconList.GetImage("TDelete2.png")
        DirectCast(sender, Label).ForeColor = Color.DarkGray
    End Sub

    Private Sub Label04MouseEnter(sender As Object, e As EventArgs) Handles lblDelete.MouseLeave
        DirectCast(sender, Label).Image = IconList.GetImage("TDelete.png")
        DirectCast(sender, Label).ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Shows a preview for the selected attachment. For request type 3, with the module enabled in
    ''' settings, files the module accepts get its preview image and the import button. Picture
    ''' files show themselves; other files get a generic icon unless the module preview was shown.
    ''' </summary>
    Private Sub ListSelectedItem(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged
        Dim filesView As ListBox = DirectCast(sender, ListBox)

        If filesView IsNot Nothing Then
            Dim isEvronoFileTypeEnable As Boolean = False
            btnEVRONO.Visible = False

            If Not filesView.SelectedItem Is Nothing Then
                Dim filesAsBytes As Byte()
                Dim previewImage As Bitmap
                Dim item As Mail.ItemListFile = CType(filesView.SelectedItem, Mail.ItemListFile)

                If DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).IsShowEVRONO _
                            AndAlso CInt(comboTypeRequest.SelectedValue) = 3 Then
                    Try
                        If evrono.[Module].FileCheck(item.FullFilePath) Then
                            filesAsBytes = evrono.[Module].FilePreview(item.FullFilePath)
                            If filesAsBytes IsNot Nothing Then
                                ' The image is copied into a new Bitmap, so it stays valid after
                                ' the stream and the source image are disposed.
                                Using ms As New MemoryStream(filesAsBytes)
                                    Using img = System.Drawing.Image.FromStream(ms)
                                        previewImage = New Bitmap(img)
                                    End Using
                                End Using
                                PreviewBox.Image = previewImage
                                btnEVRONO.Visible = True
                                isEvronoFileTypeEnable = True
                            End If
                        End If
                    Catch ex As Exception
                        ' Module errors are logged, and the normal preview logic still runs
                        ' afterwards.
                        Log.Error("Ошибка формы модуля evrono: {0}", ex)
                    End Try
                End If

                If item.FileType = Mail.ItemListFile.FileTypes.pfFile Then
                    PreviewBox.Image = item.AFile
                Else
                    If Not isEvronoFileTypeEnable Then
                        PreviewBox.Image = IconList.GetImage("preview.png")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the search between the items without a reply and the full incoming set.
    ''' </summary>
    Private Sub ChangeShowMailOutReply(sender As Object, e As EventArgs) Handles cbWithOutReply.CheckedChanged
        _replySearchControl.ComboBox.Items.Clear()
        If cbWithOutReply.Checked Then
            _replySearchControl.Init(_mailIn_WithoutAnswerDS, ReplyFormatTitle, ReplyColumnTitle)
        Else
            _replySearchControl.Init(_mail_outDS, ReplyFormatTitle, ReplyColumnTitle)
        End If
    End Sub

#End Region

#Region "ReportMailOut"

    ''' <summary>
    ''' The formulation box is shared: ticking either checkbox enables it and fills it with
    ''' generated text, and it is disabled only when both are unchecked.
    ''' </summary>
    Private Sub ChangeMailOutReportMeasures(sender As Object, e As EventArgs) Handles cbInReportMeasures.CheckedChanged
        If cbInReportMeasures.Checked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True
            SetComponentsText()
            SelectMeasureTextBox()
        ElseIf Not cbInReportOtherData.Checked Then
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
        End If
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' Same handling as the measures checkbox, seen from the other-data flag.
    ''' </summary>
    Private Sub ChangeMailOutReportOtherData(sender As Object, e As EventArgs) Handles cbInReportOtherData.CheckedChanged
        If cbInReportOtherData.Checked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True
            SetComponentsText()
            SelectMeasureTextBox()
        ElseIf Not cbInReportMeasures.Checked Then
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
        End If
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' On a request-type change, the measures flag is set only when the first type is selected. For
    ''' other types, the document name takes the type title when it is empty, silently when some
    ''' title contains the current name, or otherwise after confirmation. The recipient lookup is
    ''' then rebuilt for the chosen type.
    ''' </summary>
    Private Sub DefaultCheckedReportState(sender As Object, e As EventArgs) Handles comboTypeRequest.SelectedIndexChanged
        cbInReportMeasures.Checked = comboTypeRequest.SelectedIndex = 0

        If comboTypeRequest.SelectedIndex > 0 Then
            If String.IsNullOrEmpty(txtDocumentName.Text) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Not String.IsNullOrEmpty(App.Payments.RequestCodes.RequestTitles.FirstOrDefault(Function(s) s.Value.Contains(txtDocumentName.Text)).Value) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Alert.YesNo(Me, "Заполнить поле ""Наименование"" в соответствии с указанным типом ответа?") Then
                txtDocumentName.Text = comboTypeRequest.Text
            End If
        End If

        'В зависимости от выбранного типа отправки меняем системный фильтр для выбора адресата
        Dim docTypeI As Integer = CInt(comboTypeRequest.SelectedValue)
        Dim recipientSettings As LookupSettings
        ' Types 1, 2 and 3 put the tax, commissioner or bank contact filter ahead of the general
        ' contact filter; any other type uses the default filter set.
        Select Case docTypeI
            Case 1
                recipientSettings = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Lookup)
                Exit Select
            Case 2
                recipientSettings = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Lookup)
                Exit Select
            Case 3
                recipientSettings = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsBank, LFilters.Contacts}, TypeLookup.Lookup)
                Exit Select
            Case Else
                recipientSettings = New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup)
                Exit Select
        End Select
        linkRecipient.Init(recipientSettings, False)
    End Sub

    ''' <summary>
    ''' Regenerates the formulation, using the generic builder when there is no row and
    ''' GetMeasureText otherwise; a result equal to the placeholder stays gray. It ends by focusing
    ''' the box and revalidating.
    ''' </summary>
    Private Sub SetComponentsText()
        txtMeasureText.ForeColor = Drawing.Color.Black

        PacketRequestFactory.CoreFactory.BuildPacketRequestMeasureBuilder(CType(CInt(comboTypeRequest.SelectedValue), RequestTypeEnum))
        If _generatorMeasureText IsNot Nothing Then

            If _envelope Is Nothing Then
                txtMeasureText.Text = _generatorMeasureText.BuildRequestText(CType(CInt(comboTypeRequest.SelectedValue), DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, False, False)
            Else
                txtMeasureText.Text = GetMeasureText()
            End If

            If txtMeasureText.Text = TextsComponentDefaultText Then
                txtMeasureText.ForeColor = Drawing.Color.Gray
            End If
        End If
        SelectMeasureTextBox()
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' Without a stored person list, the generic builder is used with the row's measure_report_type
    ''' as the spouse relation, where values above 2 become 0. With a list, the type-specific
    ''' builder from the factory is used. If there is no such builder, or the array is empty, it
    ''' falls back to the generic one; otherwise the persons are combined and the first spouse's
    ''' sex, or False when there is none, is passed on.
    ''' </summary>
    Private Function GetMeasureText() As String
        If _envelope.IspersonList_jsonNull() OrElse String.IsNullOrEmpty(_envelope.personList_json) Then
            Dim sex = CType(If(_envelope IsNot Nothing AndAlso _envelope.measure_report_type <= 2, _envelope.measure_report_type, 0), App.Tuples.RequestDescriptionBuilder.SpouseRelation)
            Return _generatorMeasureText.BuildRequestText(CType(CInt(comboTypeRequest.SelectedValue), DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, sex, False, False)
        Else
            Dim packetRequestMeasureBuilder = PacketRequestFactory.CoreFactory.BuildPacketRequestMeasureBuilder(CType(CInt(comboTypeRequest.SelectedValue), RequestTypeEnum))
            If packetRequestMeasureBuilder Is Nothing Then
                Return _generatorMeasureText.BuildRequestText(CType(CInt(comboTypeRequest.SelectedValue), DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, False, False)
            Else
                ' Type names in the JSON are ignored, so only PersonInfo elements are created.
                Dim jsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings With {.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.None}

                Dim personInfoesDeserialized As PersonInfo() = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PersonInfo())(_envelope.personList_json, jsonSerializerSettings)
                If personInfoesDeserialized.Length = 0 Then
                    Dim sex = CType(If(_envelope IsNot Nothing AndAlso _envelope.measure_report_type <= 2, _envelope.measure_report_type, 0), App.Tuples.RequestDescriptionBuilder.SpouseRelation)
                    Return _generatorMeasureText.BuildRequestText(CType(CInt(comboTypeRequest.SelectedValue), DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, sex, False, False)
                Else
                    Dim aboutWhoRequest As AboutWhoRequest = PacketRequestFactory.CoreFactory.BuildAboutWhoRequest(personInfoesDeserialized)
                    If aboutWhoRequest.HasSpouse Then
                        Return packetRequestMeasureBuilder.GetMeasureText(linkRecipient.txtText.Text, aboutWhoRequest, DirectCast(aboutWhoRequest.FirstSpouse, PersonInfo).Sex)
                    Else
                        Return packetRequestMeasureBuilder.GetMeasureText(linkRecipient.txtText.Text, aboutWhoRequest, False)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' A double-click opens the attachment with the program the system associates with its file
    ''' type.
    ''' </summary>
    Private Sub ShowItemList(sender As Object, e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem IsNot Nothing Then
            Diagnostics.Process.Start(DirectCast(lstItems.SelectedItem, Mail.ItemListFile).FullFilePath)
        End If
    End Sub

    ''' <summary>
    ''' For new records this returns the id assigned in DefineMailOut, so the caller can read it
    ''' after the dialog closes.
    ''' </summary>
    Public Function GetCurrentMailId() As Guid
        Return _mailId
    End Function

    ''' <summary>
    ''' Builds the change-log text by comparing the controls with the baseline row. Unchanged fields
    ''' are listed with their current value and changed ones with the old and new value; each
    ''' difference sets _logschanges. For example, a number changed from 12 to 13 yields the
    ''' changed-number fragment. Returns an empty string when there is no baseline.
    ''' </summary>
    Private Function SetLogsForChangeItem() As String
        Dim openMailOutText = String.Empty

        If _LastMailNewDS IsNot Nothing AndAlso _LastMailNewDS.MailOut.Count > 0 Then
            Dim oldMailOut = _LastMailNewDS.MailOut(0)

            If oldMailOut.mail_number.Equals(txtMailNumber.Text) Then
                openMailOutText += "Номер исх. " & txtMailNumber.Text
            Else
                openMailOutText += "Изменен номер исх. с " & oldMailOut.mail_number & " на " & txtMailNumber.Text
                _logschanges = True
            End If

            If oldMailOut.document_name.Equals(txtDocumentName.Text) Then
                openMailOutText += ", " & txtDocumentName.Text
            Else
                openMailOutText += ", изменено название с " & oldMailOut.document_name & " на " & txtDocumentName.Text
                _logschanges = True
            End If

            If oldMailOut.sender.Equals(linkRecipient.txtText.Text) Then
                openMailOutText += ", получатель " & linkRecipient.txtText.Text
            Else
                openMailOutText += ", изменен получатель с " & oldMailOut.sender & " на " & linkRecipient.txtText.Text
                _logschanges = True
            End If

            ' Dates have three cases: both present (compared as short date text), the form date
            ' invalid (reported as cleared only if one was stored), or a valid date where none was
            ' stored (reported as added).
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not oldMailOut.Issend_dateNull Then
                If oldMailOut.send_date.ToShortDateString() = mtbSendDate.Text Then
                    openMailOutText += ", дата отправки " & mtbSendDate.Text
                Else
                    openMailOutText += ", изменена дата отправки с " & oldMailOut.send_date.ToShortDateString() & " на " & mtbSendDate.Text
                    _logschanges = True
                End If
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                If Not oldMailOut.Issend_dateNull Then
                    openMailOutText += ", очищена дата отправки " & oldMailOut.send_date.ToShortDateString()
                    _logschanges = True
                End If
            Else
                openMailOutText += ", добавлена дата отправки на " & mtbSendDate.Text
                _logschanges = True
            End If

            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) AndAlso Not oldMailOut.Isreceipt_dateNull Then
                If oldMailOut.receipt_date.ToShortDateString() = mtbReceiptDate.Text Then
                    openMailOutText += ", дата получения " & mtbReceiptDate.Text
                Else
                    openMailOutText += ", изменена дата получения с " & oldMailOut.receipt_date.ToShortDateString() & " на " &
                                       mtbReceiptDate.Text
                    _logschanges = True
                End If
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                If Not oldMailOut.Isreceipt_dateNull Then
                    openMailOutText += ", очищена дата получения " & oldMailOut.receipt_date.ToShortDateString()
                    _logschanges = True
                End If
            Else
                openMailOutText += ", добавлена дата получения " & mtbReceiptDate.Text
                _logschanges = True
            End If

            ' The formulation is compared only while the measures flag is checked; the placeholder
            ' counts as a cleared formulation.
            If cbInReportMeasures.Checked Then
                If oldMailOut.include_report = False Then
                    openMailOutText += ", установлен признак отображения в отчёте"
                    _logschanges = True
                End If

                If txtMeasureText.Text <> oldMailOut.report_string Then
                    If txtMeasureText.Text = TextsComponentDefaultText Then
                        If Not String.IsNullOrEmpty(oldMailOut.report_string) Then
                            openMailOutText += ", очищена формулировка для отчёта"
                        End If
                    Else
                        If String.IsNullOrEmpty(oldMailOut.report_string) Then
                            openMailOutText += ", добавлена формулировка для отчёта: """ + txtMeasureText.Text + """"
                        Else
                            openMailOutText += _
                                ", изменена формулировка для отчёта с """ + oldMailOut.report_string + """ на """ +
                                txtMeasureText.Text + """"
                        End If
                    End If
                    _logschanges = True
                End If
            End If

            If cbInReportMeasures.Checked = False Then
                If oldMailOut.include_report = True Then
                    openMailOutText += ", снят признак отображения в отчёте"
                    _logschanges = True
                End If
            End If

            If cbInReportOtherData.Checked Then
                If oldMailOut.include_report_other_data = False Then
                    openMailOutText += ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
                    _logschanges = True
                End If
            End If

            If cbInReportOtherData.Checked = False Then
                If oldMailOut.include_report_other_data = True Then
                    openMailOutText += ", снят признак отображения в отчeте АУ в разделе ""Журнал вх/исх"""
                    _logschanges = True
                End If
            End If

            ' The placeholder in the notes box counts as cleared notes.
            If txtNotes.Text <> oldMailOut.notes Then
                If txtNotes.Text = NotesDefaultText Then
                    If Not String.IsNullOrEmpty(oldMailOut.notes) Then
                        openMailOutText += ", очищены заметки: """ + oldMailOut.notes + """"
                        _logschanges = True
                    End If
                Else
                    If String.IsNullOrEmpty(oldMailOut.notes) Then
                        openMailOutText += ", добавлены заметки: """ + txtNotes.Text + """"
                    Else
                        openMailOutText += ", изменены заметки с """ + oldMailOut.notes + """ на """ + txtNotes.Text + """"
                    End If
                    _logschanges = True
                End If
            End If

            ' The attachment fragments collected since the form opened are appended as they are.
            If Not _addFiles.Equals(String.Empty) Then
                openMailOutText += ", добавлено вложение: " + _addFiles
                _logschanges = True
            End If
            If Not _deleteFiles.Equals(String.Empty) Then
                openMailOutText += ", удалено вложение: " + _deleteFiles
                _logschanges = True
            End If
        End If
        Return openMailOutText
    End Function

    ''' <summary>
    ''' New records always count as changed and list only the filled fields; the formulation is
    ''' added only when the measures flag is set.
    ''' </summary>
    Private Function SetLogsForNewItem() As String
        Dim CreateMailOutText = String.Empty
        _logschanges = True

        If txtMailNumber.Text <> String.Empty Then
            CreateMailOutText += "Номер исх. " & txtMailNumber.Text
        End If

        If txtDocumentName.Text <> String.Empty Then
            CreateMailOutText += ", " & txtDocumentName.Text
        End If

        If linkRecipient.txtText.Text <> String.Empty Then
            CreateMailOutText += ", получатель " & linkRecipient.txtText.Text
        End If

        If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
            CreateMailOutText += ", дата отправки " & mtbSendDate.Text
        End If

        If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
            CreateMailOutText += ", дата получения " & mtbReceiptDate.Text
        End If

        If txtNotes.Text <> String.Empty AndAlso txtNotes.Text <> NotesDefaultText Then
            CreateMailOutText += ", заметки: """ + txtNotes.Text + """"
        End If

        If cbInReportMeasures.Checked Then
            CreateMailOutText += ", установлен признак отображения в отчёте"

            If txtMeasureText.Text <> String.Empty AndAlso txtMeasureText.Text <> TextsComponentDefaultText Then
                CreateMailOutText += ", формулировка для отчёта: """ + txtMeasureText.Text + """"
            End If
        End If

        If Not _addFiles.Equals(String.Empty) Then
            CreateMailOutText += ", добавлено вложение: " + _addFiles
            _logschanges = True
        End If
        Return CreateMailOutText
    End Function

    ''' <summary>
    ''' Writes one log entry for the row, with the prefix and detail texts, the current user and the
    ''' procedure, then saves it. Nothing is written when no change was detected.
    ''' </summary>
    Private Sub SetLog()
        If Not _logschanges Then
            Return
        End If

        Dim logCntr As New LogsController()
        logCntr.AddLogsToRow(_envelope, _logstext, _logstext_changes, CreditorClaims.WorkspaceState.CurrentUser.Id, _manprocId)

        logCntr.SaveLogsToDB(Nothing)

    End Sub

    ''' <summary>
    ''' Placeholder helpers: clicking or focusing a placeholder puts the caret at its start, the
    ''' first key press clears a gray placeholder, and leaving an empty box restores it.
    ''' </summary>
    Private Sub SelectionTextMeasure(sender As Object, e As EventArgs) Handles txtMeasureText.Click, txtMeasureText.GotFocus
        If txtMeasureText.Text = TextsComponentDefaultText Then
            txtMeasureText.[Select](0, 0)
        End If
    End Sub

    Private Sub SelectCustomCommentText(sender As Object, e As EventArgs) Handles txtMailOutComment.Click, txtMailOutComment.GotFocus
        If txtMailOutComment.Text = MailOutCommentDefaultText Then
            txtMailOutComment.[Select](0, 0)
        End If
    End Sub

    Private Sub SelectNotesText(sender As Object, e As EventArgs) Handles txtNotes.Click, txtNotes.GotFocus
        If txtNotes.Text = NotesDefaultText Then
            txtNotes.[Select](0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Restores the placeholder and revalidates, because the placeholder affects the report checks.
    ''' </summary>
    Private Sub TextChangedMeasureText(sender As Object, e As EventArgs) Handles txtMeasureText.LostFocus
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = TextsComponentDefaultText
            txtMeasureText.ForeColor = Color.Gray
        End If
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    Private Sub TextChangedCustomComment(sender As Object, e As EventArgs) Handles txtMailOutComment.LostFocus
        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = MailOutCommentDefaultText
            txtMailOutComment.ForeColor = Color.Gray
        End If
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    Private Sub TextChangedNotes(sender As Object, e As EventArgs) Handles txtNotes.LostFocus
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = NotesDefaultText
            txtNotes.ForeColor = Color.Gray
        End If
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' The gray colour is what marks the placeholder, so the same text typed by the user in the
    ''' normal colour is not cleared.
    ''' </summary>
    Private Sub txtMeasureText_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtMeasureText.KeyDown
        If txtMeasureText.Text = TextsComponentDefaultText AndAlso txtMeasureText.ForeColor = Color.Gray Then
            txtMeasureText.Text = String.Empty
            txtMeasureText.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    Private Sub txtMailOutComment_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtMailOutComment.KeyDown
        If txtMailOutComment.Text = MailOutCommentDefaultText AndAlso txtMailOutComment.ForeColor = Color.Gray Then
            txtMailOutComment.Text = String.Empty
            txtMailOutComment.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    Private Sub txtNotes_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtNotes.KeyDown
        If txtNotes.Text = NotesDefaultText AndAlso txtNotes.ForeColor = Color.Gray Then
            txtNotes.Text = String.Empty
            txtNotes.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    ''' <summary>
    ''' An empty date mask shows only its separators. BeginInvoke moves the caret to the start after
    ''' the focus handling has finished.
    ''' </summary>
    Private Sub MaskedDateEnter(ByVal sender As MaskedTextBox, ByVal e As System.EventArgs) Handles mtbSendDate.Enter, mtbReceiptDate.Enter
        If sender.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Focuses the formulation box, with the caret at the start of the placeholder or at the end of
    ''' real text.
    ''' </summary>
    Private Sub SelectMeasureTextBox()
        txtMeasureText.Focus()
        txtMeasureText.[Select]()

        If txtMeasureText.Text = TextsComponentDefaultText Then
            txtMeasureText.SelectionStart = 0
        Else
            txtMeasureText.SelectionStart = txtMeasureText.Text.Length
        End If

        txtMeasureText.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Opens the tracking page for the stored track number, using the base link from settings.
    ''' </summary>
    Private Sub OpenLinkBlockForm(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linklblPostalNumberValue.LinkClicked
        If _envelope.post_track_number IsNot Nothing Then
            Diagnostics.Process.Start(Settings.[Instance].RussianPostLink & "tracking#" & _envelope.post_track_number)
        End If
    End Sub

    ''' <summary>
    ''' Only letters are blocked here; all other characters are left to the amount pattern in
    ''' ValidateControls.
    ''' </summary>
    Private Sub EnterDigitInTextbox(sender As Object, e As KeyPressEventArgs) Handles txtDeclaredAmount.KeyPress
        If Char.IsLetter(e.KeyChar) Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Every edit of the amount revalidates, because the amount is not wired to SetUCControlData.
    ''' </summary>
    Private Sub TextDeclaredAmount(sender As Object, e As EventArgs) Handles txtDeclaredAmount.TextChanged
        btnOk.Enabled = ValidateControls()
        btnAddMore.Enabled = ValidateControls()
    End Sub

    ''' <summary>
    ''' On close, an existing record's pinned-file flag is updated from the list count, unless
    ''' unsaved pending attachments remain. Socket errors are logged; other errors are rethrown.
    ''' </summary>
    Private Sub MailOutForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not (_mailId = Guid.Empty) AndAlso Not listItemListFile.Any Then
            Try
                BO.MailOutBO.UpdateHasPinnedFile(_mailId, lstItems.Items.Count > 0, Nothing)
            Catch ex As SocketException
                Log.[Error](ex.Message, ex)
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Folder for this procedure and mail id in the outgoing section. The _mailId current at the
    ''' time of the call decides which folder is used.
    ''' </summary>
    Private Function GetPathMailAuto(Optional withOutReply As Boolean = False) As String
        Return App.Interop.CorrespondenceFolders.GetOrCreateCaseFolder(_manprocId, _mailId, DBCommon.MailTypeEnum.MailOut, withOutReply)
    End Function

#End Region

    ''' <summary>
    ''' Saves through the OK button, closes this form and opens a fresh form for a new record,
    ''' seeded with the current document name and request type and shown modal over the main window.
    ''' DialogResult is Retry while that form is open and OK afterwards.
    ''' </summary>
    Private Sub AddMoreClick(sender As Object, e As EventArgs) Handles btnAddMore.Click
        If ValidateControls() Then
            Try
                If Common.g_IsEnterprise Then
                    Dim permitted = False
                    If _linkCreate OrElse _openFromExchange Then
                        permitted = PermissionChecker.IsOperationAvailable _
                            (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Create)
                    Else
                        permitted =
                            PermissionChecker.IsOperationAvailable _
                                (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Update)
                    End If
                    If Not permitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
            End Try

            btnOk.PerformClick()

            Hide()
            Close()
            DialogResult = DialogResult.Retry
            Dim nextForm As New MailOutForm(_manprocId, Guid.Empty, _usageRole, Nothing, False, False, txtDocumentName.Text, CInt(comboTypeRequest.SelectedValue))
            nextForm.ShowDialog(DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController).AMAState.MainForm)
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Opens the linked incoming item read-only. This is refused if an incoming form is already
    ''' open or if this record has not been saved yet. The item is the one whose id is _mailInId or
    ''' whose reply_id is this outgoing; nothing happens if none is found in _mail_outDS.
    ''' </summary>
    Private Sub linkedMailIn_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkedMailIn.LinkClicked
        If CreditorClaims.MailController.HasOpenFormsForSection(CreditorClaims.MailController.MailSection.Incoming) Then
            Alert.Info(Me, "Окно со связанным входящим уже открыто")
            Return
        End If

        If _linkCreate Then
            Alert.Info(Me, "Прежде чем перейти к входящему, сохраните созданное исходящее")
            Return
        End If

        Dim linkedMailInRow = _mail_outDS.MailIn.FirstOrDefault(Function(r) r.mail_id = _mailInId OrElse (Not r.Isreply_idNull AndAlso r.reply_id = _mailId))
        If linkedMailInRow Is Nothing Then Return
        Dim linkedMailInId = linkedMailInRow.mail_id
        Using mailInForm As New MailInPropsForm(_manprocId, linkedMailInId, _usageRole, _mailId, False)
            mailInForm._formSettings = New MailInPropsForm.FormSettings2()
            mailInForm._formSettings.AddFlag(MailInPropsForm.FormMode.ReadOnlyForm)
            mailInForm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Passes the selected attachment to the module for import, only for request type 3 and only
    ''' for files the module accepts; errors are logged.
    ''' </summary>
    Private Sub OpenEVRONOModule(sender As Object, e As EventArgs) Handles btnEVRONO.Click
        If lstItems.SelectedItem Is Nothing Then Exit Sub

        Dim item As Mail.ItemListFile = CType(lstItems.SelectedItem, Mail.ItemListFile)

        If CInt(comboTypeRequest.SelectedValue) = 3 Then
            Try
                If evrono.[Module].FileCheck(item.FullFilePath) Then
                    ' The module shows its import form itself, owned by this form, modally and centred on the screen.
                    evrono.binded.[Module].ImportPackage(item.FullFilePath, False, DB.g_Connection.ConnectionString, Me, _manprocId)
                End If
            Catch ex As Exception
                Log.[Error]("Ошибка формы модуля evrono: {0}", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Registers a new postage expense for this outgoing, or edits the existing one. Enterprise
    ''' builds need the Create permission.
    ''' </summary>
    Private Sub CreatePostTransaction(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPostTransaction.LinkClicked
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable _
                    (CreditorClaims.WorkspaceState.CurrentUser, _enterpriseProject, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
        End Try

        Dim transactionId = Guid.Empty
        Dim account As AccountDS = Nothing

        If _envelope.Istransaction_idNull OrElse _envelope.transaction_id = Guid.Empty Then
            ' Числится ли уже за этим исходящим расход? Если является новым исходящим, то не числится
            account = CreditorClaims.TransactionHelper.CreateMailOutTransaction(_envelope)
        Else
            ' Если расход уже есть, то запомним id
            transactionId = _envelope.transaction_id
        End If

        ' можем не передавать id отправления, потому что выбираем существующую запись расхода, либо создаём новую, но, в любом случае, до сохранения не добавляем ссылок
        Dim dm = CreditorClaims.TransactionHelper.EditAccountTransaction(ManProcRow.manproc_id, account, transactionId, Guid.Empty, Nothing, Nothing, False, True, Nothing, Me)

        ' записываем результаты обратно в запись исходящей корреспонденции, чтобы потом это сохранить
        If dm IsNot Nothing Then
            _envelope.transaction_id = dm.AccDS.AccountTransaction(0).transaction_id

            ' только визуально, т.к привязка расхода к исходящей будет сохранена потом
            SetLinkPostTransaction()
            ' Lets Cancel offer to delete this expense if the record is then not saved.
            _setReceiptDate = True

        End If
    End Sub

    ''' <summary>
    ''' Opens tracking for the number currently typed, even if it has not been saved yet, and
    ''' records a click action.
    ''' </summary>
    Private Sub LinkPostTracking_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenPostWebsite.LinkClicked
        If txtPostTrackNumber.Text = String.Empty Then
            Return
        End If

        Diagnostics.Process.Start(String.Format(Settings.[Instance].RussianPostLink & "tracking#{0}", txtPostTrackNumber.Text))

        GoogleAnalytics.Instance.SendAction("TrackingRussianPostShipment", "Click")
    End Sub

End Class
End Namespace
