' Card form for one incoming letter: it either loads a stored record or builds a new one, lists
' its attached files, and can link the letter as a reply to an outgoing letter. Load creates or
' fetches the row, picks which outgoing letters the reply search offers, and runs FillControls.
' Only after that does it attach SaveToRow to the editors, so from then on every valid edit is
' copied straight into _mailInRow. OK first carries the report flags over to the linked outgoing
' (SyncLinkedMailOut), then builds the log text, saves the row through MailInBO, copies pending
' files into the letter's folder and sends statistics. Continue runs OK and then opens a follow-up
' dialog chosen by the response type.
Imports log4net
Imports System.IO
Imports System.Net.Sockets
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports GARTARO.Domain
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports CreditorClaims
Imports App.Tuples
Imports App.Payments
Imports App.Interop
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections

Namespace MailRegistryForms
''' <summary>
''' Карточка входящей корреспонденции
''' </summary>
Public Class MailInPropsForm
    ''' <summary>
    ''' Shared logger. The permission-check, preview and import catch blocks write here instead of
    ''' letting the exception reach the user.
    ''' </summary>
    Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(MailInPropsForm))

    ''' <summary>
    ''' Standard opening for the report wording. FillMeasureText uses it for replies and
    ''' btnSetEmptyReplyText uses it for canned answers. SetStandardMeasureText treats a text equal
    ''' to this prefix, after trimming, as replaceable without asking.
    ''' </summary>
    Private Const ReplyInfoPrefix As String = "Получен ответ, содержащий следующие сведения: "

    ''' <summary>
    ''' Gray hint shown in the empty report-wording box. Code compares against it with exact
    ''' equality: SaveToRow stores an empty string in its place, and SyncLinkedMailOut will not
    ''' write a generated wording equal to it.
    ''' </summary>
    Private Const MeasureTextPlaceholder As String = "Формулировка для отчета АУ"
    ''' <summary>
    ''' Gray hint for the empty notes box. SaveToRow and the log builders read text equal to it as
    ''' empty notes.
    ''' </summary>
    Private Const NotesPlaceholder As String = "Заметки"
    Private Const CreditorClaimStatement As String = "Заявление о включении в реестр требований кредиторов"

    ''' <summary>
    ''' SyncLinkedMailOut picks this warning when only include_report is newly switched on for a new
    ''' reply.
    ''' </summary>
    Private Const WarningMeasures As String =
                    "Внимание! В Отчете АУ в таблице «Меры по обеспечению сохранности имущества должника» у связанного исходящего добавится автоматически сгенерированная формулировка."

    ''' <summary>
    ''' Picked when only include_report_other_data is newly switched on for a new reply.
    ''' </summary>
    Private Const WarningMailJournal As String =
                    "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» у связанного исходящего добавится автоматически сгенерированная формулировка"

    ''' <summary>
    ''' Picked when both report flags are newly switched on for a new reply.
    ''' </summary>
    Private Const WarningBoth As String =
                    "Внимание! В Отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции» у связанного исходящего добавится автоматически сгенерированная формулировка."

    ''' <summary>
    ''' The caller sets these flags before the form is shown. Load makes the form read-only only
    ''' when FormSettingFlags equals ReadOnlyForm exactly.
    ''' </summary>
    Public _formSettings As New FormSettings2

    ''' <summary>
    ''' Resolved only in enterprise mode and passed to PermissionChecker by add, delete, OK and
    ''' Continue. Outside enterprise mode it stays Nothing, and those checks are skipped by the
    ''' g_IsEnterprise short-circuit.
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup

    ''' <summary>
    ''' Id менеджера процедуры
    ''' </summary>
    Private ReadOnly _manProcId As Guid

    ''' <summary>
    ''' Признак, что окно открыто для добавления новой записи
    ''' </summary>
    Private ReadOnly _isNew As Boolean

    ''' <summary>
    ''' For a new record this becomes the generated row id in Load. On the fromEfrsb path it
    ''' keeps the passed id, used to read files, until OK switches it to the new row's id.
    ''' </summary>
    Private _mailId As Guid
    ''' <summary>
    ''' Stored as given and passed on to MailOutForm when the linked outgoing is opened.
    ''' </summary>
    Private _relatedId As Guid
    ''' <summary>
    ''' Объект строки входящего письма
    ''' </summary>
    Private _mailInRow As MailDS.MailInRow
    ''' <summary>
    ''' Объект dataset'а входящего письма
    ''' </summary>
    Private _mailDS As MailDS
    ''' <summary>
    ''' Объект dataset'а входящего письма (Исходный объект)
    ''' </summary>
    Private _originalMailDS As MailDS

    ''' <summary>
    ''' Объект dataset'а исходящего письма
    ''' </summary>
    Private _mailOutDS As New MailOutDS
    ''' <summary>
    ''' Объект dataset'а исходящего письма
    ''' </summary>
    Private _mailOutWithoutReplyDS As New MailOutDS
    ''' <summary>
    ''' Id исходящего письма входящего
    ''' </summary>
    Private _replyId As Guid = Guid.Empty

    ''' <summary>
    ''' Объект строки исходящего письма
    ''' </summary>
    Private _mailOutRow As MailOutDS.MailOutRow
    ''' <summary>
    ''' FillControls clears this while it selects the stored outgoing. That way
    ''' ReplySearch_TextChange and ReplySearch_ChangeSelectItem ignore the change made by code and
    ''' do not wipe the sender and document name just loaded.
    ''' </summary>
    Private _replyEventsEnabled As Boolean = True
    ''' <summary>
    ''' Files chosen by the user that are not yet in the letter's folder. OK copies each of them and
    ''' then clears the list. FormClosing skips the pinned-file update while the list is not empty.
    ''' On the fromEfrsb path the list starts with the files from the passed letter's folder, so
    ''' they are copied under the new id.
    ''' </summary>
    Private _newFiles As New List(Of ItemListFile)
    Private _fromEfrsb As Boolean = False

    ''' <summary>
    ''' The contact picked in the sender picker, or Nothing when the pick was a debtor row or
    ''' nothing has been picked.
    ''' </summary>
    Private _selectedContact As ContactDS.ContactRow

    ''' <summary>
    ''' Prefix for the log entry ("created" or "changed"). The constructor sets it only when logging
    ''' is switched on in settings.
    ''' </summary>
    Private _logAction As String = String.Empty

    Private _logText As String = String.Empty

    ''' <summary>
    ''' Descriptions of added files, each appended straight after the previous one. Removing a
    ''' pending file cuts its description back out by substring search. The whole text goes into the
    ''' log after an "attachment added" phrase.
    ''' </summary>
    Private _addedFilesLog As String = String.Empty

    ''' <summary>
    ''' Full paths of files deleted from storage during this session, in the order they were
    ''' deleted, for the change log.
    ''' </summary>
    Private _deletedFilesLog As String = String.Empty

    ''' <summary>
    ''' GetChangeLogText sets this when any field differs from the stored original, and
    ''' GetCreateLogText always sets it. SaveLogs writes nothing while it is False.
    ''' </summary>
    Private _hasChanges As Boolean = False


    ''' <summary>
    ''' Guid.Empty means the sender is free text. linkSender_Selected fills it and
    ''' linkSender_TextChanged resets it. SaveToRow stores a null contact_id for Guid.Empty.
    ''' </summary>
    Private _contactId As Guid = Guid.Empty

    ''' <summary>
    ''' State of the "mail journal" checkbox right after FillControls. OK sends the other-data
    ''' statistic only on an unchecked-to-checked change.
    ''' </summary>
    Dim _initialOtherData As Boolean = False

    ''' <summary>
    ''' Taken in the constructor from the per-procedure report setting. It is False for any
    ''' procedure name not listed there. When False, the other-data checkbox is disabled and does
    ''' not unlock the wording box.
    ''' </summary>
    Private ReadOnly _showMailsSection As Boolean = True

    ''' <summary>
    ''' Whether the letter counts as a reply to an outgoing. Load, FillControls and the reply-search
    ''' handlers each recompute it. SaveToRow uses it to keep or null reply_id.
    ''' </summary>
    Private _isReply As Boolean = False


    ''' <summary>
    ''' Признак. Используется для определения: При открытии входящего был ли связан он с исходящим
    ''' или мы открыли его с целью связать
    ''' </summary>
    Private _isLinkedFromOutgoing As Boolean = False

    ''' <summary>
    ''' Set when the chosen outgoing's document name contains the phrase about the debtor's spouse.
    ''' It changes the generated document name and the canned "not registered" wording.
    ''' </summary>
    Private _isSpouseRequest As Boolean = False
    ''' <summary>
    ''' Built in Load from the procedure and its parent. SyncLinkedMailOut uses it to write a
    ''' wording onto a linked outgoing that has none.
    ''' </summary>
    Private _mailMeasureHelper As RequestDescriptionBuilder = Nothing

    ''' <summary>
    ''' Агрегированная  строка данных менеджера процедуры по ключу _manProcId
    ''' </summary>
    Private _manProcRow As ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Строка БД должника
    ''' </summary>
    Private _debtorRow As DeptorDS.DeptorRow

    ''' <summary>
    ''' Cached column list, created on first access by ReplyColumnTitle.
    ''' </summary>
    Private _replyColumnTitle As String()

    ''' <summary>
    ''' include_report as read in Load, before it is forced on for replies to a reported outgoing.
    ''' SyncLinkedMailOut compares the checkbox against this value to find flags that were newly
    ''' switched on.
    ''' </summary>
    Private _initialIncludeReport As Boolean

    ''' <summary>
    ''' include_report_other_data as read in Load, the baseline for SyncLinkedMailOut in both
    ''' directions.
    ''' </summary>
    Private _initialIncludeOtherData As Boolean

    ''' <summary>
    ''' code_mark read from the stored row. SaveToRow writes it back only when present, so a null
    ''' code_mark stays null.
    ''' </summary>
    Private _codeMark As Short?

    Private _stateFlag As Boolean

    Private Property MailMeasureHelper As RequestDescriptionBuilder
        Get
            Return _mailMeasureHelper
        End Get
        Set(value As RequestDescriptionBuilder)
            _mailMeasureHelper = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the manager-procedure row once by _manProcId and keeps the first row of the result.
    ''' The constructor already reads it, so the load happens while the form is being constructed.
    ''' </summary>
    Private ReadOnly Property ManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            If _manProcRow Is Nothing Then
                _manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            End If
            Return _manProcRow
        End Get
    End Property

    Public ReadOnly Property MailInRow As MailDS.MailInRow
        Get
            Return _mailInRow
        End Get
    End Property

    ''' <summary>
    ''' Loads the debtor once through the procedure's deptor_id. It supplies the debtor's name,
    ''' manager and sex for sender texts and spouse phrases.
    ''' </summary>
    Private ReadOnly Property DebtorRow As DeptorDS.DeptorRow
        Get
            If _debtorRow Is Nothing Then
                _debtorRow = DeptorBO.GetById(ManProcRow.deptor_id).Deptor(0)
            End If
            Return _debtorRow
        End Get
    End Property

    ''' <summary>
    ''' Passed to CreditorClaimService2.PickClaimFromQueue when Continue creates a claim.
    ''' </summary>
    Private ReadOnly Property IsBuilderDebtor As Boolean
        Get
            Return DeptorBO.IsBuilder(DebtorRow)
        End Get
    End Property

    ''' <summary>
    ''' Its four placeholders match the four column names of ReplyColumnTitle by position. Both are
    ''' always passed together to _replySearch.Init.
    ''' </summary>
    Private ReadOnly Property ReplyFormatTitle As String
        Get
            Return "№ {0}. {1} от {2} {3}"
        End Get
    End Property

    ''' <summary>
    ''' Column order must stay in step with the placeholders of ReplyFormatTitle: number, document
    ''' name, send date, sender.
    ''' </summary>
    Private ReadOnly Property ReplyColumnTitle As String()
        Get
            If _replyColumnTitle Is Nothing Then
                _replyColumnTitle = New String() {"mail_number", "document_name", "send_date", "sender"}
            End If
            Return _replyColumnTitle
        End Get
    End Property

    ''' <summary>
    ''' Only builds the designer controls. The public constructor calls it first.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' mailId of Guid.Empty opens a new record. fromEfrsb also creates a new row, but first
    ''' lists the files found under the passed mailId. replyId preselects the outgoing being
    ''' answered.
    ''' </summary>
    Public Sub New(manProcId As Guid, mailId As Guid, relatedId As Guid, Optional replyId As Guid = Nothing, Optional fromEfrsb As Boolean = False)
        ' Runs InitializeComponent before anything else, so linkSender and flpIncludeInMailSection
        ' exist before they are set up below.
        Me.New()
        _manProcId = manProcId
        _mailId = mailId
        _relatedId = relatedId
        _replyId = replyId
        ' Only an empty mailId opens a new record. An omitted replyId defaults to Nothing, which
        ' for Guid is Guid.Empty.
        _isNew = mailId = Guid.Empty
        _fromEfrsb = fromEfrsb
        ' The log prefix is set only when logging is on; otherwise it stays empty and SaveLogs is
        ' not reached on OK.
        If Settings.Instance.ASaveLog Then
            If _isNew Then
                _logAction = "Создана запись "
            Else
                _logAction = "Изменена запись "
            End If
        End If
        ' Starts with the general sender filter. comboTypeRequest_SelectedIndexChanged later
        ' re-initialises the picker with a filter chosen by response type.
        linkSender.Init(New LookupSettings("Выбор отправителя", LSuiteFilters.CCD, TypeLookup.Lookup), False)
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
        ' The short name of the procedure type chooses which report setting controls the mail
        ' section. For example, a procedure whose short name is "КП" reads
        ' ManReportKPShowMailsSection.
        Dim procedureName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProcRow.procedure_id, Nothing))
        Select Case procedureName
            Case "Н"
                _showMailsSection = Settings.Instance.ManReportNShowMailsSection
            Case "КП"
                _showMailsSection = Settings.Instance.ManReportKPShowMailsSection
            Case "ОД"
                _showMailsSection = Settings.Instance.ManReportODShowMailsSection
            Case "РД"
                _showMailsSection = Settings.Instance.ManReportRDShowMailsSection
            Case "РИ"
                _showMailsSection = Settings.Instance.ManReportRIShowMailsSection
            Case "УД"
                _showMailsSection = Settings.Instance.ManReportUDShowMailsSection
            ' Any other procedure type hides the include-in-mail panel and switches the section
            ' off.
            Case Else
                flpIncludeInMailSection.Visible = False
                _showMailsSection = False
        End Select
    End Sub

    Private Sub MailInPropsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A procedure with no parent gets Guid.Empty as its parent id.
        MailMeasureHelper = New RequestDescriptionBuilder(ManProcRow.procedure_id, If(ManProcRow.Isp_parent_idNull(), Guid.Empty, ManProcRow.p_parent_id))
        ' Equality, not a bit test: the form becomes read-only only when ReadOnlyForm is the sole
        ' flag.
        If _formSettings.FormSettingFlags = FormMode.ReadOnlyForm Then
            tbpAttacedFiles.Enabled = False
            tbpMailInProps.Enabled = False
            pnlControls.Enabled = False
        End If
        ' Prepares the combo for the Key/Value list that FillControls binds through DataSource.
        comboTypeRequest.Items.Clear()
        comboTypeRequest.DisplayMember = "Value"
        comboTypeRequest.ValueMember = "Key"
        ' A new record and the fromEfrsb path both start from a fresh row in a fresh dataset. On
        ' fromEfrsb, _mailId still holds the passed id while GetMailFolder(False) lists that
        ' folder, so its files are offered as new attachments.
        If _isNew OrElse _fromEfrsb Then
            _mailDS = New MailDS()
            _mailInRow = MailInBO.NewMailInRow(_mailDS)
            If _fromEfrsb Then
                _newFiles.AddRange(GetFiles(GetMailFolder(False)))
                lstItems.Items.AddRange(_newFiles.ToArray())
            Else
                ' A plain new record takes the id generated for the row, so GetMailFolder and
                ' GetMailId already point at it before it is saved.
                _mailId = _mailInRow.mail_id
            End If
            ' Defaults for a new row: the next incoming number for the procedure, today's receipt
            ' date, empty texts and both report flags off.
            DBCommon.SetDbValue(_mailInRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_mailInRow, "mail_number", MailInBO.GetNextMailInNumber(_manProcId, Nothing), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "sender", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "document_name", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "send_date", String.Empty, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_mailInRow, "receipt_date", DateTime.Now.ToShortDateString(), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_mailInRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "reply_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_mailInRow, "include_report", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_mailInRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            ' The row is added to the table, so it stays in the Added state until it is saved.
            _mailDS.MailIn.AddMailInRow(_mailInRow)
        Else
            ' Editing an existing letter: the row is loaded, and a copy is imported into
            ' _originalMailDS. SaveToRow writes into _mailInRow as the user types, so
            ' GetChangeLogText needs this copy of the values from before the edits.
            _mailDS = MailInBO.GetById(_mailId)
            _mailInRow = _mailDS.MailIn(0)
            _originalMailDS = New MailDS()
            _originalMailDS.MailIn.ImportRow(_mailInRow)
            ' Existing attachments are only listed here. The folder is not created.
            lstItems.Items.AddRange(GetFiles(GetMailFolder(False)).ToArray())
        End If
        _initialIncludeReport = _mailInRow.include_report
        _initialIncludeOtherData = _mailInRow.include_report_other_data
        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        ' A reply when a replyId was passed or the stored row already has reply_id. For a Guid,
        ' comparing with Nothing is the same as comparing with Guid.Empty.
        _isReply = (_replyId <> Nothing AndAlso _replyId <> Guid.Empty) Or Not _mailInRow.Isreply_idNull()
        _isLinkedFromOutgoing = HasLinkedMailOut()
        ' Letters that are not linked are offered outgoing mail sent within the last six months.
        ' For example, on a date in July the cut-off is the same day in January.
        Dim months As Integer = -6
        Dim dataSource As MailOutDS
        ' A reply loads the one outgoing it answers. A letter that some outgoing already points to
        ' loads those outgoing. An existing letter with reply_id loads recent outgoing plus its
        ' own. Anything else loads recent outgoing only.
        If _isReply Then
            If _replyId = Guid.Empty Then
                _replyId = CType(IIf(Not _mailInRow.Isreply_idNull(), _mailInRow.reply_id, Guid.Empty), Guid)
            End If
            DBCommon.SetDbValue(_mailInRow, "reply_id", Util.FormatGuid(_replyId), DBCommon.DBTypeEnum.Guid)
            _mailOutDS = MailOutBO.GetByManProcIdAndMailId(_manProcId, _replyId)
            _mailOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndMailId(_manProcId, _replyId)
        ElseIf _isLinkedFromOutgoing Then
            _mailOutDS = MailOutBO.GetByManProcIdAndReplyId(_manProcId, _mailId)
            _mailOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndMailId(_manProcId, _replyId)
        ElseIf Not _isNew AndAlso Not _mailInRow.Isreply_idNull() Then
            _mailOutDS = MailOutBO.GetByManProcIdAndSendDateOrMailId(_manProcId, DateTime.Now.AddMonths(months), _mailInRow.reply_id)
            _mailOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndSendDateOrMailId(_manProcId, DateTime.Now.AddMonths(months), _mailInRow.reply_id)
        Else
            _mailOutDS = MailOutBO.GetByManProcIdAndSendDate(_manProcId, DateTime.Now.AddMonths(months))
            _mailOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndSendDate(_manProcId, DateTime.Now.AddMonths(months))
        End If
        ' The full set is offered when the link is already fixed or the letter comes from
        ' fromEfrsb. Otherwise the variant without reply is offered, and cbWithOutReply can switch
        ' between the two later.
        If _isReply OrElse _fromEfrsb OrElse _isLinkedFromOutgoing Then
            dataSource = _mailOutDS
        Else
            dataSource = _mailOutWithoutReplyDS
        End If
        _replySearch.Init(dataSource, ReplyFormatTitle, ReplyColumnTitle)
        ' If the outgoing being answered is in the report, the incoming is put in the report too.
        ' This happens before FillControls, so the checkbox starts checked.
        If _isReply AndAlso _mailOutDS IsNot Nothing AndAlso _mailOutDS.MailOut(0).include_report Then
            _mailInRow.include_report = True
        End If
        ' The measures flag only makes sense for a reply, so it stays locked until an outgoing is
        ' chosen.
        If Not _isReply Then
            cbInReportMeasures.Enabled = False
        End If
        ' FillControls runs before the handlers are attached below, so filling the editors does
        ' not call SaveToRow.
        FillControls()
        ' With a fixed link, the first offered outgoing is selected and the list is closed. The
        ' "without reply" switch is hidden because there is nothing to choose.
        If _isReply OrElse _isLinkedFromOutgoing Then
            _replySearch.ComboBox.SelectedIndex = 0
            _replySearch.ComboBox.IsDropDownOpen = False
            cbWithOutReply.Visible = False
        End If
        ' Sets OK, and through ValidateForm also Continue, for the values just loaded.
        btnOk.Enabled = ValidateForm()
        ' From here every edit re-validates the form and, if valid, copies all editor values into
        ' _mailInRow.
        AddHandler txtMailNumber.TextChanged, AddressOf SaveToRow
        AddHandler comboTypeRequest.SelectedIndexChanged, AddressOf SaveToRow
        AddHandler txtDocumentName.TextChanged, AddressOf SaveToRow
        AddHandler mtbSendDate.TextChanged, AddressOf SaveToRow
        AddHandler mtbReceiptDate.TextChanged, AddressOf SaveToRow
        AddHandler cbInReportMeasures.CheckStateChanged, AddressOf SaveToRow
        AddHandler cbInReportOtherData.CheckStateChanged, AddressOf SaveToRow
        AddHandler cbInReportApplications.CheckStateChanged, AddressOf SaveToRow
        AddHandler txtNotes.TextChanged, AddressOf SaveToRow
        AddHandler txtMeasureText.TextChanged, AddressOf SaveToRow
        AddHandler _replySearch.ChangeSelectItemEvent, AddressOf ReplySearch_ChangeSelectItem
        AddHandler _replySearch.TextChange, AddressOf ReplySearch_TextChange
        AddHandler _replySearch.SelectItemCommit, AddressOf ReplySearch_SelectItemCommit
        ' The question icon is shown only when the mail section is switched off. A failure to load
        ' the icon is only logged.
        If Not _showMailsSection Then
            Try
                iconQuestionCheckboxDisabled.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при добавлении иконки с подсказкой", ex)
            End Try
        Else
            iconQuestionCheckboxDisabled.Enabled = False
        End If
        linkedMailOut.Visible = _isReply OrElse _isLinkedFromOutgoing
        ' For a new reply with the measures flag already on, a wording is generated. Focus then
        ' goes to the first field that still needs input: sender, then wording, then notes.
        If _isReply Then
            If _isNew AndAlso cbInReportMeasures.Checked Then
                txtMeasureText.ForeColor = Control.DefaultForeColor
                FillMeasureText()
            End If
            If linkSender.txtText.Text = String.Empty Then
                linkSender.txtText.Select()
            ElseIf cbInReportMeasures.Checked Then
                FocusMeasureText()
            Else
                FocusNotes()
            End If
        Else
            ' A letter that is not a reply starts in the reply combo. The sent TAB key moves focus
            ' on to the next control in tab order.
            comboReply.Select()
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Scans every outgoing of the procedure and reports whether any has reply_id equal to _mailId.
    ''' A Nothing result gives False. The loop does not stop at the first match.
    ''' </summary>
    Private Function HasLinkedMailOut() As Boolean
        Dim result = False

        Dim mailOut = MailOutBO.GetByManProcId(_manProcId, Nothing)
        If mailOut Is Nothing Then
            Return result
        End If
        For Each row As MailOutDS.MailOutRow In mailOut.MailOut
            If Not row.Isreply_idNull() AndAlso row.reply_id = _mailId Then
                result = True
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' A committed pick in the reply search applies the outgoing's values. Unlike
    ''' ReplySearch_ChangeSelectItem, this does not check _replyEventsEnabled.
    ''' </summary>
    Private Sub ReplySearch_SelectItemCommit(row As DataRow)
        ApplyReplyRow(row)
    End Sub

    ''' <summary>
    ''' In enterprise mode, adding needs the Create right. If the permission check itself throws,
    ''' the error is logged and the file dialog still opens.
    ''' </summary>
    Private Sub lblAdd_Click(sender As Object, e As EventArgs) Handles lblAdd.Click
        Dim dialog As OpenFileDialog
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        ' Chosen files are only remembered in _newFiles and shown in the list. Nothing is copied
        ' until OK saves them into the letter's folder.
        dialog = New OpenFileDialog() With {.Multiselect = True}
        Using dialog
        If dialog.ShowDialog() = DialogResult.OK Then
            For Each fileName As String In dialog.FileNames
                Dim item As New ItemListFile(fileName)
                _newFiles.Add(item)
                _addedFilesLog &= "файл с именем " & item.FileName & ", расположен: " & item.FilePath
                lstItems.Items.Add(item)
            Next
            ' Selecting the last added file fires lstItems_SelectedIndexChanged, which shows its
            ' preview.
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Deleting needs the Delete right in enterprise mode. A failed check is logged and deletion
    ''' goes on.
    ''' </summary>
    Private Sub lblDelete_Click(sender As Object, e As EventArgs) Handles lblDelete.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        If lstItems.SelectedItem IsNot Nothing Then
            Dim item = CType(lstItems.SelectedItem, ItemListFile)
            ' A pending file is only dropped from the list and its log text. The first matching
            ' description is cut out of _addedFilesLog.
            If _newFiles.Contains(item) Then
                _newFiles.Remove(item)
                Dim addedText As String = "файл с именем " & item.FileName & ", расположен: " & item.FilePath
                Dim addedPos As Integer = _addedFilesLog.IndexOf(addedText)
                If addedPos >= 0 Then
                    _addedFilesLog = _addedFilesLog.Remove(addedPos, addedText.Length)
                End If
            Else
                ' A stored file is deleted from disk at once after confirmation, not on OK, so
                ' cancelling the form afterwards does not bring it back.
                If Not Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", item.FileName)) Then
                    Return
                End If
                File.Delete(item.FullFilePath)
                _deletedFilesLog &= item.FullFilePath
            End If
            lstItems.Items.Remove(item)
        End If
    End Sub

    ''' <summary>
    ''' The four hover handlers swap the add and delete icons for their alternate image and gray the
    ''' label text, then restore both on leave.
    ''' </summary>
    Private Sub lblAdd_MouseEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        Dim lbl = CType(sender, Label)
        lbl.Image = IconList.GetImage("TAddElement2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblAdd_MouseLeave(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        Dim lbl = CType(sender, Label)
        lbl.Image = IconList.GetImage("TAddElement.png")
        lbl.ForeColor = Control.DefaultForeColor
    End Sub

    Private Sub lblDelete_MouseEnter(sender As Object, e As EventArgs) Handles lblDelete.MouseEnter
        Dim lbl = CType(sender, Label)
        lbl.Image = IconList.GetImage("TDelete2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblDelete_MouseLeave(sender As Object, e As EventArgs) Handles lblDelete.MouseLeave
        Dim lbl = CType(sender, Label)
        lbl.Image = IconList.GetImage("TDelete.png")
        lbl.ForeColor = Control.DefaultForeColor
    End Sub

    ''' <summary>
    ''' Rebuilds the preview for the selected attachment. A preview from the evrono module comes
    ''' first when the setting allows it and the response type value is 3. Image files then show
    ''' themselves. Any other file falls back to a generic preview icon.
    ''' </summary>
    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged
        Dim list = CType(sender, ListBox)
        If list IsNot Nothing Then
            Dim previewShown As Boolean = False
            ' The import button is hidden first and shown again only when the module produced a
            ' preview.
            btnEVRONO.Visible = False
            If list.SelectedItem IsNot Nothing Then
                Dim data As Byte()
                Dim bmp As Bitmap
                Dim item = CType(list.SelectedItem, ItemListFile)
                If DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).IsShowEVRONO AndAlso CInt(comboTypeRequest.SelectedValue) = 3 Then
                    Try
                        If valvinia.[mod].evrono.[Module].FileCheck(item.FullFilePath) Then
                            data = valvinia.[mod].evrono.[Module].FilePreview(item.FullFilePath)
                            If data IsNot Nothing Then
                                Using stream As New MemoryStream(data)
                                    ' The decoded image is copied into a new Bitmap so the preview
                                    ' stays usable after the stream and the source image are
                                    ' disposed.
                                    Using img = Image.FromStream(stream)
                                        bmp = New Bitmap(img)
                                    End Using
                                End Using
                                PreviewBox.Image = bmp
                                btnEVRONO.Visible = True
                                previewShown = True
                            End If
                        End If
                    Catch ex As Exception
                        _log.Error("Ошибка формы модуля evrono: {0}", ex)
                    End Try
                End If
                ' An image file replaces any module preview with the picture itself.
                If item.FileType = ItemListFile.FileTypes.Image Then
                    PreviewBox.Image = item.AFile
                    Return
                End If
                If Not previewShown Then
                    PreviewBox.Image = IconList.GetImage("preview.png")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Typing in the reply search, when not filling from code, clears sender, type and document
    ''' name so values from a previous outgoing do not stay. It then works out whether an outgoing
    ''' is still selected.
    ''' </summary>
    Private Sub ReplySearch_TextChange()
        If _replyEventsEnabled Then
            linkSender.txtText.Text = String.Empty
            comboTypeRequest.SelectedIndex = 0
            txtDocumentName.Text = String.Empty
            _isReply = _replySearch.ComboBox.SelectedIndex >= 0 AndAlso _replySearch.ComboBox.SelectedItem.ToString().Length > 0
            cbInReportMeasures.Visible = _isReply
            linkedMailOut.Visible = _isReply AndAlso Not String.IsNullOrWhiteSpace(linkSender.txtText.Text)
            UpdateEmptyReplyButtonText()
        End If
    End Sub

    ''' <summary>
    ''' Copies an outgoing's data into the editors. The type is normalised from type_request. A
    ''' letter of the Debtor type gets "debtor name, manager full name" as sender; any other type
    ''' gets the outgoing's sender.
    ''' </summary>
    Private Sub ApplyReplyRow(row As DataRow)
        comboTypeRequest.SelectedValue = RequestCodes.NormalizeRequestType(DBCommon.IntDBValue(row, "type_request", 0))
        If comboTypeRequest.SelectedValue = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor Then
            linkSender.txtText.Text = String.Format("{0}, {1}", DebtorRow.name, DeptorBO.GetDebtorManagerFullName(DebtorRow))
        Else
            linkSender.txtText.Text = DBCommon.StringDBValue(row, "sender", DBCommon.DBTypeEnum.String)
        End If
        ' The phrase depends on the debtor's sex. When the outgoing's name contains it, the reply
        ' name becomes "Ответ на" plus that name with its first letter in lower case. For example,
        ' "Запрос ... по супругу должника" becomes "Ответ на запрос ... по супругу должника".
        Dim spouseText As String = String.Format(" по {0} должника", IIf(DebtorRow.sex, "супруге", "супругу"))
        _isSpouseRequest = row("document_name").ToString().Contains(spouseText)
        If _isSpouseRequest Then
            Dim documentName As String = row("document_name").ToString()
            txtDocumentName.Text = "Ответ на " & documentName.Substring(0, 1).ToLower() & documentName.Substring(1, documentName.Length - 1)
        ElseIf comboTypeRequest.SelectedIndex < 1 Then
            txtDocumentName.Text = "Ответ на запрос"
        End If
        ' Both report flags follow the outgoing being answered.
        cbInReportMeasures.Checked = CBool(row("include_report"))
        cbInReportOtherData.Checked = CBool(row("include_report_other_data"))
        _isReply = _replySearch.ComboBox.SelectedIndex >= 0 AndAlso _replySearch.ComboBox.SelectedItem.ToString().Length > 0
        If linkSender.txtText.Text = String.Empty Then
            linkSender.Select()
        Else
            FocusNotes()
        End If
        UpdateEmptyReplyButtonText()
    End Sub

    ''' <summary>
    ''' Runs on each change of selection in the reply search, unless FillControls is filling from
    ''' code. If the outgoing has no sender, the letter's current sender is kept.
    ''' </summary>
    Private Sub ReplySearch_ChangeSelectItem(row As DataRow)
        If _replyEventsEnabled Then
            comboTypeRequest.SelectedValue = RequestCodes.NormalizeRequestType(DBCommon.IntDBValue(row, "type_request", 0))
            If comboTypeRequest.SelectedValue = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor Then
                linkSender.txtText.Text = String.Format("{0}, {1}", DebtorRow.name, DeptorBO.GetDebtorManagerFullName(DebtorRow))
            ElseIf String.IsNullOrEmpty(DBCommon.StringDBValue(row, "sender", DBCommon.DBTypeEnum.String)) Then
                linkSender.txtText.Text = _mailInRow.sender
            Else
                linkSender.txtText.Text = DBCommon.StringDBValue(row, "sender", DBCommon.DBTypeEnum.String)
            End If
            If comboTypeRequest.SelectedIndex < 1 Then
                txtDocumentName.Text = "Ответ на запрос"
            End If
            _isReply = _replySearch.ComboBox.SelectedIndex >= 0 AndAlso _replySearch.ComboBox.SelectedItem.ToString().Length > 0
            linkedMailOut.Visible = _isReply
            ' Once an outgoing is selected, the measures flag is unlocked and copied from it. If
            ' it is on, the wording is generated and focused; otherwise focus goes to the notes.
            If _isReply Then
                cbInReportMeasures.Enabled = True
                cbInReportMeasures.Visible = True
                cbInReportMeasures.Checked = CBool(row("include_report"))
                UpdateMeasureTextState()
                Dim spouseText As String = String.Format(" по {0} должника", IIf(DebtorRow.sex, "супруге", "супругу"))
                _isSpouseRequest = row("document_name").ToString().Contains(spouseText)
                If _isSpouseRequest Then
                    Dim documentName As String = row("document_name").ToString()
                    txtDocumentName.Text = "Ответ на " & documentName.Substring(0, 1).ToLower() & documentName.Substring(1, documentName.Length - 1)
                End If
                If cbInReportMeasures.Checked Then
                    txtMeasureText.ForeColor = Control.DefaultForeColor
                    FillMeasureText()
                    FocusMeasureText()
                Else
                    FocusNotes()
                End If
            Else
                FocusNotes()
            End If
            UpdateEmptyReplyButtonText()
            ' Re-checks the form so OK follows the filled sender and name.
            ValidateForm()
        End If
    End Sub

    ''' <summary>
    ''' A new record reads its in-memory row; an existing one reads a fresh copy from the database.
    ''' Either way the editors show stored values, while the number comes from _mailInRow.
    ''' </summary>
    Private Sub FillControls()
        Dim row As MailDS.MailInRow
        If _isNew Then
            row = _mailDS.MailIn(0)
        Else
            row = MailInBO.GetById(_mailId).MailIn(0)
        End If
        If Not row.Iscode_markNull() Then
            _codeMark = row.code_mark
        End If
        txtMailNumber.Text = _mailInRow.mail_number
        linkSender.txtText.Text = row.sender
        If Not row.Iscontact_idNull() Then
            _contactId = row.contact_id
        End If
        Dim typeReply As Integer = DBCommon.IntDBValue(row, "type_reply", 0)
        comboTypeRequest.DataSource = RequestCodes.ResponseTitles
        comboTypeRequest.SelectedValue = typeReply
        txtDocumentName.Text = row.document_name
        ' Reply events are muted while SetMailId selects the stored outgoing. A new record with
        ' reply_id gets that outgoing's values through ApplyReplyRow directly.
        _replyEventsEnabled = False
        If Not row.Isreply_idNull() Then
            _replySearch.SetMailId(row.reply_id)
            If _isNew Then
                ApplyReplyRow(CType(_replySearch.ComboBox.SelectedItem, SelectSearch).Item)
            End If
        End If
        _isReply = Not row.Isreply_idNull()
        cbInReportMeasures.Checked = row.include_report
        If _isReply Then
            UpdateMeasureTextState()
        Else
            cbInReportMeasures.Enabled = False
            btnSetEmptyReplyText.Enabled = False
        End If
        cbInReportOtherData.Checked = row.include_report_other_data
        cbInReportApplications.Checked = row.include_report_applications
        ' Baseline for the other-data statistic sent by OK.
        _initialOtherData = cbInReportOtherData.Checked
        If Not _showMailsSection Then
            cbInReportOtherData.Enabled = False
        End If
        _replyEventsEnabled = True
        ' Dates are shown in short-date form, and a null date shows as an empty mask.
        If row.Issend_dateNull() Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = row.send_date.ToShortDateString()
        End If
        If row.Isreceipt_dateNull() Then
            mtbReceiptDate.Text = String.Empty
        Else
            mtbReceiptDate.Text = row.receipt_date.ToShortDateString()
        End If
        txtNotes.Text = row.notes
        ' An empty note shows the gray hint instead.
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = NotesPlaceholder
            txtNotes.ForeColor = Color.Gray
        End If
        txtMeasureText.Text = row.report_string
        ' A reply with either report flag on unlocks the wording. An empty wording then shows the
        ' gray hint, and a stored one shows in the normal colour.
        If _isReply AndAlso (cbInReportMeasures.Checked Or cbInReportOtherData.Checked) Then
            UpdateMeasureTextState()
            If String.IsNullOrEmpty(txtMeasureText.Text) Then
                txtMeasureText.Text = MeasureTextPlaceholder
                txtMeasureText.ForeColor = Color.Gray
            Else
                txtMeasureText.ForeColor = Control.DefaultForeColor
            End If
        Else
            btnSetEmptyReplyText.Enabled = False
        End If
        ' Run once more so the wording box ends in the state the final checkbox values require,
        ' whichever branch ran above.
        UpdateMeasureTextState()
    End Sub

    ''' <summary>
    ''' Number, sender and document name must be filled, and both date fields must pass date
    ''' validation. The result drives OK and Continue. It also gates SaveToRow, so the row keeps the
    ''' last valid values while the form is invalid.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim validation As New ValidationContext(tolValidation)
        validation.ValidateRequired(txtMailNumber, -1, False)
        validation.ValidateRequired(linkSender.txtText, -1, False)
        validation.ValidateRequired(txtDocumentName, -1, False)
        validation.ValidateDate(mtbSendDate, False)
        validation.ValidateDate(mtbReceiptDate, False)
        btnOk.Enabled = validation.Validated
        UpdateContinueButton()
        Return validation.Validated
    End Function

    ''' <summary>Continue saves through OK first, so it is open when OK is.</summary>
    Private Sub UpdateContinueButton()
        btnContinue.Enabled = btnOk.Enabled
    End Sub

    ''' <summary>
    ''' Used as the event handler for every editor through a relaxed delegate, and called directly
    ''' by OK with withoutReply. When the form is invalid nothing is written.
    ''' </summary>
    Private Sub SaveToRow(sender As Object, e As EventArgs, Optional withoutReply As Boolean = False)
        If ValidateForm() Then
            DBCommon.SetDbValue(_mailInRow, "mail_number", txtMailNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "document_name", txtDocumentName.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailInRow, "sender", linkSender.txtText.Text, DBCommon.DBTypeEnum.String)
            If _contactId = Guid.Empty Then
                _mailInRow.Setcontact_idNull()
            Else
                _mailInRow.contact_id = _contactId
            End If
            If withoutReply Then
                DBCommon.SetDbValue(_mailInRow, "number_reply", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_mailInRow, "number_reply", _replySearch.ComboBox.Text, DBCommon.DBTypeEnum.String)
            End If
            DBCommon.SetDbValue(_mailInRow, "type_reply", CStr(comboTypeRequest.SelectedValue), DBCommon.DBTypeEnum.Integer)
            ' reply_id is cleared when the user saves without an outgoing, or when the link is
            ' held by an outgoing pointing at this letter. Otherwise the selected outgoing's
            ' mail_id is stored. Once a selection exists, _isReply stays True.
            If withoutReply OrElse _isLinkedFromOutgoing Then
                _mailInRow.Setreply_idNull()
            Else
                Dim selected = CType(_replySearch.ComboBox.SelectedItem, SelectSearch)
                If selected IsNot Nothing Then
                    DBCommon.SetDbValue(_mailInRow, "reply_id", selected.Item("mail_id").ToString(), DBCommon.DBTypeEnum.Guid)
                    _isReply = True
                End If
            End If
            If Not _isReply Then
                _mailInRow.Setreply_idNull()
            End If
            ' A date that fails validation is stored as empty rather than as the raw mask text.
            If ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(_mailInRow, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_mailInRow, "send_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If
            If ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                DBCommon.SetDbValue(_mailInRow, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_mailInRow, "receipt_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If
            DBCommon.SetDbValue(_mailInRow, "include_report", cbInReportMeasures.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_mailInRow, "include_report_other_data", cbInReportOtherData.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(_mailInRow, "include_report_applications", cbInReportApplications.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
            ' The gray hints are stored as empty strings, never as text.
            If txtNotes.Text = NotesPlaceholder Then
                DBCommon.SetDbValue(_mailInRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_mailInRow, "notes", txtNotes.Text, DBCommon.DBTypeEnum.String)
            End If
            If txtMeasureText.Text = MeasureTextPlaceholder Then
                DBCommon.SetDbValue(_mailInRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(_mailInRow, "report_string", txtMeasureText.Text, DBCommon.DBTypeEnum.String)
            End If
            ' code_mark is written back only if it was loaded, so a stored mark is kept across
            ' edits.
            If _codeMark.HasValue Then
                DBCommon.SetDbValue(_mailInRow, "code_mark", CStr(CInt(_codeMark.Value)), DBCommon.DBTypeEnum.SmallInt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists only the top-level files of the folder. An empty path or a missing folder gives an
    ''' empty list.
    ''' </summary>
    Private Function GetFiles(folderPath As String) As List(Of ItemListFile)
        Dim files As New List(Of ItemListFile)
        If Not String.IsNullOrEmpty(folderPath) Then
            Dim folder As New DirectoryInfo(folderPath)
            If folder.Exists Then
                For Each fileInfo As FileInfo In folder.GetFiles()
                    files.Add(New ItemListFile(fileInfo.FullName))
                Next
            End If
        End If
        Return files
    End Function

    ''' <summary>
    ''' In enterprise mode, saving needs the Create right. When the right is missing, the dialog
    ''' result is set to Cancel and nothing is saved. If the check itself throws, the error is
    ''' logged and saving goes on.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim withoutReply As Boolean
        Dim controller As MainController
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                DialogResult = DialogResult.Cancel
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        ' The linked outgoing is updated before the incoming is saved. This step may show warnings
        ' and write to _mailOutDS.
        SyncLinkedMailOut(_isNew, _isReply, _initialIncludeReport, _initialIncludeOtherData, cbInReportMeasures.Checked, cbInReportOtherData.Checked, False)
        withoutReply = False
        Dim customResult As FormCustomDialog.CustomDialogResults
        If _isNew OrElse _fromEfrsb Then
            ' For a new record, search text with no matching selection asks the user. The first
            ' button saves with reply_id cleared. The other keeps the form open with DialogResult
            ' None.
            If Not String.IsNullOrEmpty(_replySearch.ComboBox.Text) AndAlso _replySearch.ComboBox.SelectedIndex < 0 Then
                Dim dialog As New FormCustomDialog("Не выбрано исходящее", "Выберите исходящее из выпадающего списка или оставьте поле ""Исходящее"" пустым", "Сохранить и оставить поле пустым", "Вернуться на форму исходящего", SystemIcons.Information, 545, 0, True, True)
                dialog.ShowDialog(Me)
                customResult = dialog.CustomDialogResult
                If customResult = FormCustomDialog.CustomDialogResults.Button1 Then
                    withoutReply = True
                Else
                    DialogResult = DialogResult.None
                    Return
                End If
            End If
            ' Log text is built from the editors before SaveToRow runs. The change log compares
            ' them with _originalMailDS.
            _logText = GetCreateLogText()
        Else
            _logText = GetChangeLogText()
        End If
        SaveToRow(sender, e, withoutReply)
        If _isNew OrElse _fromEfrsb Then
            ' On the fromEfrsb path, _mailId switches to the new row's id here. Pending files are
            ' then copied into the new letter's folder, and GetMailId returns the new id.
            If _fromEfrsb Then
                _mailId = _mailInRow.mail_id
            End If
            MailInBO.Create(_mailDS, Nothing)
        Else
            MailInBO.Update(_mailDS, Nothing)
        End If
        ' Logs are written only when logging is on and MaxDebtors is 0.
        If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
            SaveLogs()
        End If
        ' Pending files are copied into the letter's folder, which is created if needed. The list
        ' is then cleared so FormClosing can update the pinned-file flag.
        For Each item As ItemListFile In _newFiles
            item.Save(GetMailFolder(True))
        Next
        _newFiles.Clear()
        controller = CType(AMABaseController.Instance, MainController)
        If _isNew Then
            controller.DoSendStatisticToDatamart(DMStatisticSections.CreateMailIn, Nothing)
        End If
        If Not _initialOtherData AndAlso cbInReportOtherData.Checked Then
            controller.DoSendStatisticToDatamart(DMStatisticSections.MailInOtherDataCheckBox, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Two independent steps. First, for an existing letter that is not a reply, switching the
    ''' mail-journal flag off also clears it on every outgoing that points at this letter. Second,
    ''' for a new record, switching on either report flag is carried over to the outgoing being
    ''' answered; if there is no outgoing, the incoming gets its own wording.
    ''' </summary>
    Private Sub SyncLinkedMailOut(isNew As Boolean, isReply As Boolean, initialIncludeReport As Boolean, initialIncludeOtherData As Boolean, includeReport As Boolean, includeOtherData As Boolean, extra As Boolean)
        Dim linkedRows As List(Of MailOutDS.MailOutRow)
        Dim message As String
        If initialIncludeOtherData And Not includeOtherData AndAlso Not isNew AndAlso Not isReply Then
            linkedRows = _mailOutDS.MailOut.Where(Function(r) Not r.Isreply_idNull() AndAlso r.reply_id = _mailInRow.mail_id).ToList()
            If linkedRows IsNot Nothing AndAlso linkedRows.Count > 0 Then
                message = String.Empty
                ' One linked outgoing gets the singular notice and several get the plural one.
                If linkedRows.Count = 1 Then
                    message = "Внимание! Связанное исходящее не отобразится в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                End If
                If linkedRows.Count > 1 Then
                    message = "Внимание! Связанные исходящие не отобразятся в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                End If
                If Not String.IsNullOrEmpty(message) Then
                    Alert.Info(Me, message)
                End If
                ' The outgoing rows take the current checkbox state, which is False in this
                ' branch, and are saved at once.
                For Each row As MailOutDS.MailOutRow In _mailOutDS.MailOut
                    If Not row.Isreply_idNull() AndAlso row.reply_id = _mailInRow.mail_id Then
                        DBCommon.SetDbValue(row, "include_report_other_data", cbInReportOtherData.Checked.ToString(), DBCommon.DBTypeEnum.Boolean)
                    End If
                Next
                MailOutBO.Update(_mailOutDS, Nothing, Nothing)
            End If
        End If
        ' A flag counts only if it changed from off to on. For example, a reply whose outgoing had
        ' both flags off, with only measures checked, shows WarningMeasures and copies True/False
        ' onto that outgoing.
        If (Not initialIncludeOtherData And includeOtherData) Or (Not initialIncludeReport And includeReport) Then
            If isNew Then
                If isReply Then
                    Dim linkedRow As MailOutDS.MailOutRow = _mailOutDS.MailOut.FirstOrDefault(Function(r) Not _mailInRow.Isreply_idNull() AndAlso r.mail_id = _mailInRow.reply_id)
                    ' An outgoing that already has either flag on is left untouched, with no
                    ' warning.
                    If linkedRow IsNot Nothing AndAlso (Not linkedRow.include_report And Not linkedRow.include_report_other_data) Then
                        Dim warning As String = String.Empty
                        If includeReport And Not includeOtherData Then
                            warning = WarningMeasures
                        End If
                        If Not includeReport And includeOtherData Then
                            warning = WarningMailJournal
                        End If
                        If includeReport And includeOtherData Then
                            warning = WarningBoth
                        End If
                        If Not String.IsNullOrEmpty(warning) Then
                            Alert.Info(Me, warning)
                        End If
                        DBCommon.SetDbValue(linkedRow, "include_report", includeReport.ToString(), DBCommon.DBTypeEnum.Boolean)
                        DBCommon.SetDbValue(linkedRow, "include_report_other_data", includeOtherData.ToString(), DBCommon.DBTypeEnum.Boolean)
                        ' A wording is generated for the outgoing only when it has none. A missing
                        ' type_request counts as 0. A result equal to the placeholder is not
                        ' stored.
                        If MailMeasureHelper IsNot Nothing AndAlso String.IsNullOrEmpty(linkedRow.report_string) Then
                            Dim requestType As String = "0"
                            If Not linkedRow.Istype_requestNull() Then
                                requestType = linkedRow.type_request
                            End If
                            Dim measureText As String = MailMeasureHelper.BuildRequestText(CType(CInt(requestType), DBCommon.RequestTypeEnum), linkedRow.sender, linkedRow.document_name, RequestDescriptionBuilder.SpouseRelation.None, False, False)
                            If measureText <> MeasureTextPlaceholder Then
                                DBCommon.SetDbValue(linkedRow, "report_string", measureText, DBCommon.DBTypeEnum.String)
                            End If
                        End If
                        MailOutBO.Update(_mailOutDS, Nothing, Nothing)
                    End If
                Else
                    Dim reportText As String = String.Format("получено {0} от {1}", _mailInRow.document_name, _mailInRow.sender)
                    DBCommon.SetDbValue(_mailInRow, "report_string", reportText, DBCommon.DBTypeEnum.String)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A contact pick shows its short name, or its full name if there is none, and keeps its id. A
    ''' debtor pick shows the debtor's full name and links no contact.
    ''' </summary>
    Private Sub linkSender_Selected(sender As UCObjectPicker, row As DataRow) Handles linkSender.Selected
        Dim senderText As String = String.Empty
        _selectedContact = Nothing
        If TypeOf row Is ContactDS.ContactRow Then
            Dim contact = CType(row, ContactDS.ContactRow)
            senderText = GetContactName(contact)
            _selectedContact = contact
        ElseIf TypeOf row Is DeptorDS.DeptorRow Then
            senderText = CType(row, DeptorDS.DeptorRow).fullname
            _selectedContact = Nothing
        End If
        linkSender.txtText.Text = senderText
        ' The id is assigned after the text is set, so a reset made in linkSender_TextChanged
        ' during that assignment does not clear it.
        If _selectedContact IsNot Nothing Then
            _contactId = _selectedContact.contact_id
        End If
        ValidateForm()
    End Sub

    ''' <summary>
    ''' Any text change drops the contact link, so typed text is saved as a free-text sender with a
    ''' null contact_id.
    ''' </summary>
    Private Sub linkSender_TextChanged(sender As Object, e As EventArgs) Handles linkSender.TextChanged
        _contactId = Guid.Empty
    End Sub

    Private Function GetContactName(contact As ContactDS.ContactRow) As String
        Dim name As String
        If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
            name = ContactBO.GetFullName(contact)
        Else
            name = contact.shortname
        End If
        Return name
    End Function

    ''' <summary>
    ''' Switches the reply search between outgoing without a reply and all offered outgoing. The old
    ''' items are cleared first.
    ''' </summary>
    Private Sub cbWithOutReply_CheckedChanged(sender As Object, e As EventArgs) Handles cbWithOutReply.CheckedChanged
        _replySearch.ComboBox.Items.Clear()
        If cbWithOutReply.Checked Then
            _replySearch.Init(_mailOutWithoutReplyDS, ReplyFormatTitle, ReplyColumnTitle)
            Return
        End If
        _replySearch.Init(_mailOutDS, ReplyFormatTitle, ReplyColumnTitle)
    End Sub

    ''' <summary>
    ''' Needs the Create right like OK, then saves through OK. PerformClick does nothing on a
    ''' disabled button, but Continue is only enabled together with OK.
    ''' </summary>
    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Dim requestType As Integer
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                DialogResult = DialogResult.Cancel
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        btnOk.PerformClick()
        requestType = CInt(comboTypeRequest.SelectedValue)
        ' The response type chooses the follow-up dialog, and this form is hidden while it is
        ' open. Values 1, 2, 3, 4 and 14 open debtor, vehicle, item and real-estate editors. Value
        ' 34 creates a creditor claim.
        Select Case requestType
            Case 1
                Me.Hide()
                Dim debtorDialog As New DebtorForm(_manProcId)
                debtorDialog.tabProps.SelectedTab = debtorDialog.tabAccount
                debtorDialog.ShowDialog(Me)
            Case 2
                Me.Hide()
                Dim vehicleDialog As New NewVehicleDialog(_manProcId)
                vehicleDialog.ShowDialog(Me)
            Case 3
                Me.Hide()
                Dim groupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
                Dim senderName As String = linkSender.txtText.Text
                Dim itemDialog As New ItemEditForm(Guid.Empty, groupId, _manProcId, senderName, True, False)
                itemDialog.ShowDialog(Me)
            Case 4, 14
                Me.Hide()
                Dim realEstateDialog As New RealEstateForm(_manProcId)
                realEstateDialog.ShowDialog(Me)
            Case 34
                ' The claim is taken from the queue with the letter's contact, receipt date and a
                ' generated note.
                Dim receiptDate As String = If(ValidationContext.DateIsValid(mtbReceiptDate, False), mtbReceiptDate.Text, String.Empty)
                Dim contactId As Guid = If(_mailInRow.Iscontact_idNull(), Guid.Empty, _mailInRow.contact_id)
                Dim claim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimService2.PickClaimFromQueue(ManProcRow, IsBuilderDebtor, contactId, Nothing, "", "", receiptDate, False, "", "", GetClaimNote(), GetClaimFormSettings(), Me)
                If claim IsNot Nothing Then
                    ' A row still in the Added state is accepted first. Setting claim_id then
                    ' marks it Modified, so Update writes it as a change instead of a second
                    ' insert.
                    If _mailInRow.RowState = DataRowState.Added Then
                        _mailInRow.AcceptChanges()
                    End If
                    _mailInRow.claim_id = claim.claim_id
                    MailInBO.Update(_mailDS, Nothing)
                End If
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MailInRequestBeIncludedInRCCSaveAndCreateClaimButton, Nothing)
                Close()
        End Select
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Builds a note like "Создано на основе входящего № 12 от &lt;sender&gt; &lt;receipt
    ''' date&gt;". An invalid receipt date leaves that part empty.
    ''' </summary>
    Private Function GetClaimNote() As String
        Return String.Format("Создано на основе входящего № {0} от {1} {2}", txtMailNumber.Text, linkSender.txtText.Text, If(ValidationContext.DateIsValid(mtbReceiptDate, False), mtbReceiptDate.Text, String.Empty))
    End Function

    ''' <summary>
    ''' Opens the claim editor with the add-multiple and penalties buttons hidden. Both the Continue
    ''' path and the claim link use these settings.
    ''' </summary>
    Private Shared Function GetClaimFormSettings() As CreditorClaimForm.SettingFlagsBuilder
        Dim flags As New CreditorClaimForm.SettingFlagsBuilder()
        flags.AddFlag(CreditorClaimForm.FormSetting.HideMultiplyAddButton)
        flags.AddFlag(CreditorClaimForm.FormSetting.HidePenaltiesButton)
        Return flags
    End Function

    ''' <summary>
    ''' A real response type (index above 0) puts its title into the document name. This happens
    ''' without asking when the name is empty or is contained in one of the type titles, for example
    ''' a title filled in earlier. Any other name is replaced only if the user agrees.
    ''' </summary>
    Private Sub comboTypeRequest_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboTypeRequest.SelectedIndexChanged
        If comboTypeRequest.SelectedIndex > 0 Then
            If String.IsNullOrEmpty(txtDocumentName.Text) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Not String.IsNullOrEmpty(RequestCodes.ResponseTitles.FirstOrDefault(Function(pair) pair.Value.Contains(txtDocumentName.Text)).Value) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Alert.YesNo(Me, "Заполнить поле ""Наименование"" в соответствии с указанным типом ответа?") Then
                txtDocumentName.Text = comboTypeRequest.Text
            End If
        End If
        Dim requestType As Integer = CInt(comboTypeRequest.SelectedValue)
        Dim senderLookup As LookupSettings
        ' Types 1, 2 and 3 open the sender picker on a specific contact filter plus all contacts.
        ' Every other type uses the general filter.
        Select Case requestType
            Case 1
                senderLookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Lookup)
            Case 2
                senderLookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Lookup)
            Case 3
                senderLookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsBank, LFilters.Contacts}, TypeLookup.Lookup)
            Case Else
                senderLookup = New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup)
        End Select
        linkSender.Init(senderLookup, False)
        UpdateEmptyReplyButtonText()
    End Sub

    ''' <summary>
    ''' Opens the attachment with the program the system associates with its file type.
    ''' </summary>
    Private Sub lstItems_DoubleClick(sender As Object, e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem IsNot Nothing Then
            Process.Start(CType(lstItems.SelectedItem, ItemListFile).FullFilePath)
        End If
    End Sub

    ''' <summary>
    ''' The letter's id. After OK on a new or fromEfrsb record this is the saved row's id.
    ''' </summary>
    Public Function GetMailId() As Guid
        Return _mailId
    End Function

    ''' <summary>
    ''' Compares each editor with the copy loaded before editing and builds a comma-separated
    ''' description. Unchanged fields are still listed by value, and each difference sets
    ''' _hasChanges. A new record has no copy and gets an empty string.
    ''' </summary>
    Private Function GetChangeLogText() As String
        Dim result As String = String.Empty
        If _originalMailDS IsNot Nothing AndAlso _originalMailDS.MailIn.Count > 0 Then
            Dim original As MailDS.MailInRow = _originalMailDS.MailIn(0)
            If original.mail_number.Equals(txtMailNumber.Text) Then
                result &= "Номер вх. " & txtMailNumber.Text
            Else
                result &= "Изменен номер вх. с " & original.mail_number & " на " & txtMailNumber.Text
                _hasChanges = True
            End If
            If original.document_name.Equals(txtDocumentName.Text) Then
                result &= ", " & txtDocumentName.Text
            Else
                result &= ", изменено название с " & original.document_name & " на " & txtDocumentName.Text
                _hasChanges = True
            End If
            If original.sender.Equals(linkSender.txtText.Text) Then
                result &= ", отправитель " & linkSender.txtText.Text
            Else
                result &= ", изменен отправитель с " & original.sender & " на " & linkSender.txtText.Text
                _hasChanges = True
            End If
            ' Four cases per date: same value, changed value, cleared value (invalid now, stored
            ' before), added value (stored null, valid now). For example, a stored null send date
            ' with a valid entry produces "добавлена дата отправления".
            If ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not original.Issend_dateNull() AndAlso original.send_date.ToShortDateString() = mtbSendDate.Text Then
                result &= ", дата отправления " & mtbSendDate.Text
            ElseIf Not original.Issend_dateNull() AndAlso ValidationContext.DateIsValid(mtbSendDate, False) Then
                result &= ", изменена дата отправления с " & original.send_date.ToShortDateString() & " на " & mtbSendDate.Text
                _hasChanges = True
            ElseIf Not ValidationContext.DateIsValid(mtbSendDate, False) Then
                If Not original.Issend_dateNull() Then
                    result &= ", очищена дата отправления " & original.send_date.ToShortDateString()
                    _hasChanges = True
                End If
            Else
                result &= ", добавлена дата отправления " & mtbSendDate.Text
                _hasChanges = True
            End If
            If ValidationContext.DateIsValid(mtbReceiptDate, False) AndAlso Not original.Isreceipt_dateNull() AndAlso original.receipt_date.ToShortDateString() = mtbReceiptDate.Text Then
                result &= ", дата получения " & mtbReceiptDate.Text
            ElseIf Not original.Isreceipt_dateNull() AndAlso ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                result &= ", изменена дата получения с " & original.receipt_date.ToShortDateString() & " на " & mtbReceiptDate.Text
                _hasChanges = True
            ElseIf Not ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                If Not original.Isreceipt_dateNull() Then
                    result &= ", очищена дата получения " & original.receipt_date.ToShortDateString()
                    _hasChanges = True
                End If
            Else
                result &= ", добавлена дата получения " & mtbReceiptDate.Text
                _hasChanges = True
            End If
            ' The wording is compared only while the measures flag is checked. The placeholder
            ' counts as empty, so clearing a stored wording is logged as "cleared".
            If cbInReportMeasures.Checked Then
                If Not original.include_report Then
                    result &= ", установлен признак отображения в отчёте"
                    _hasChanges = True
                End If
                If txtMeasureText.Text <> original.report_string Then
                    If txtMeasureText.Text = MeasureTextPlaceholder Then
                        If Not String.IsNullOrEmpty(original.report_string) Then
                            result &= ", очищена формулировка для отчёта"
                        End If
                    ElseIf String.IsNullOrEmpty(original.report_string) Then
                        result &= ", добавлена формулировка для отчёта: """ & txtMeasureText.Text & """"
                    Else
                        result &= ", изменена формулировка для отчёта с """ & original.report_string & """ на """ & txtMeasureText.Text & """"
                    End If
                    _hasChanges = True
                End If
            End If
            If Not cbInReportMeasures.Checked AndAlso original.include_report Then
                result &= ", снят признак отображения в отчёте"
                _hasChanges = True
            End If
            If cbInReportOtherData.Checked AndAlso Not original.include_report_other_data Then
                result &= ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
                _hasChanges = True
            End If
            If Not cbInReportOtherData.Checked AndAlso original.include_report_other_data Then
                result &= ", снят признак отображения в отчeте АУ в разделе ""Журнал вх/исх"""
                _hasChanges = True
            End If
            ' The notes placeholder counts as empty. Going from a placeholder to an empty stored
            ' note logs nothing.
            If txtNotes.Text <> original.notes Then
                If txtNotes.Text = NotesPlaceholder Then
                    If Not String.IsNullOrEmpty(original.notes) Then
                        result &= ", очищены заметки: """ & original.notes & """"
                        _hasChanges = True
                    End If
                Else
                    If String.IsNullOrEmpty(original.notes) Then
                        result &= ", добавлены заметки: """ & txtNotes.Text & """"
                    Else
                        result &= ", изменены заметки с """ & original.notes & """ на """ & txtNotes.Text & """"
                    End If
                    _hasChanges = True
                End If
            End If
            If Not _addedFilesLog.Equals(String.Empty) Then
                result &= ", добавлено вложение: " & _addedFilesLog
                _hasChanges = True
            End If
            If Not _deletedFilesLog.Equals(String.Empty) Then
                result &= ", удалено вложение: " & _deletedFilesLog
                _hasChanges = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creation is always logged as a change. Each field is added only when filled, and
    ''' placeholders are skipped.
    ''' </summary>
    Private Function GetCreateLogText() As String
        Dim result As String = String.Empty
        _hasChanges = True
        If txtMailNumber.Text <> String.Empty Then
            result &= "Номер вх. " & txtMailNumber.Text
        End If
        If txtDocumentName.Text <> String.Empty Then
            result &= ", " & txtDocumentName.Text
        End If
        If linkSender.txtText.Text <> String.Empty Then
            result &= ", отправитель " & linkSender.txtText.Text
        End If
        If ValidationContext.DateIsValid(mtbSendDate, False) Then
            result &= ", дата отправки " & mtbSendDate.Text
        End If
        If ValidationContext.DateIsValid(mtbReceiptDate, False) Then
            result &= ", дата получения " & mtbReceiptDate.Text
        End If
        If txtNotes.Text <> String.Empty AndAlso txtNotes.Text <> NotesPlaceholder Then
            result &= ", заметки: """ & txtNotes.Text & """"
        End If
        If cbInReportMeasures.Checked Then
            result &= ", установлен признак отображения в отчёте"
            If txtMeasureText.Text <> String.Empty AndAlso txtMeasureText.Text <> MeasureTextPlaceholder Then
                result &= ", формулировка для отчёта: """ & txtMeasureText.Text & """"
            End If
        End If
        If cbInReportOtherData.Checked Then
            result &= ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
        End If
        If Not String.IsNullOrEmpty(_addedFilesLog) Then
            result &= ", добавлено вложение: " & _addedFilesLog
            _hasChanges = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes one log entry for the letter with the action prefix, the text built during OK, the
    ''' current user and the procedure.
    ''' </summary>
    Private Sub SaveLogs()
        If _hasChanges Then
            Dim logs As New LogsController()
            logs.AddLogsToRow(_mailInRow, _logAction, _logText, WorkspaceState.CurrentUser.Id, _manProcId)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A sender whose name contains "гварди", in any letter case, gets the civil-weapons answer
    ''' whatever the type. Otherwise the response type picks the canned answer, and the spouse
    ''' variant uses the debtor's sex to choose the word.
    ''' </summary>
    Private Sub btnSetEmptyReplyText_Click(sender As Object, e As EventArgs) Handles btnSetEmptyReplyText.Click
        If linkSender.txtText.Text.ToLower().Contains("гварди") Then
            SetStandardMeasureText(ReplyInfoPrefix & "должник как владелец гражданского оружия не значится.")
            Return
        End If
        Select Case CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum)
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Pawnshop
                SetStandardMeasureText(ReplyInfoPrefix & "договоры займа и договоры хранения вещей в отношении должника не заключались.")
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.EmploymentService
                SetStandardMeasureText(ReplyInfoPrefix & "пособие по безработице должнику не выплачивается.")
            Case DBCommon.RequestTypeEnum.Rent
                If _isSpouseRequest Then
                    SetStandardMeasureText(ReplyInfoPrefix & String.Format("в отношении {0} должника имущество НЕ ЗАРЕГИСТРИРОВАНО.", IIf(DebtorRow.sex, "супруги", "супруга")))
                    Return
                End If
                SetStandardMeasureText(ReplyInfoPrefix & "договоры аренды имущества в отношении должника не заключались.")
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Other
                SetStandardMeasureText(ReplyInfoPrefix)
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.BankRequest
                SetStandardMeasureText(ReplyInfoPrefix & "отсутствуют сведения об открытых/закрытых счетах должника.")
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Depositary
                SetStandardMeasureText(ReplyInfoPrefix & "услуги по хранению сертификатов ценных бумаг или учету и переходу прав на ценные бумаги не оказывались.")
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.SecuritiesRegistrar
                SetStandardMeasureText(ReplyInfoPrefix & "услуги по ведению и хранению реестра акционеров в отношении акций должника не оказывались.")
            Case Else
                If _isSpouseRequest Then
                    SetStandardMeasureText(ReplyInfoPrefix & String.Format("в отношении {0} должника имущество НЕ ЗАРЕГИСТРИРОВАНО.", IIf(DebtorRow.sex, "супруги", "супруга")))
                    Return
                End If
                SetStandardMeasureText(ReplyInfoPrefix & "в отношении должника имущество НЕ ЗАРЕГИСТРИРОВАНО.")
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the wording with the standard text. An empty wording or the placeholder is replaced
    ''' silently, and so is a wording equal to the bare prefix. Any other text is replaced only
    ''' after confirmation. A text already equal to the standard, ignoring case, is left as is.
    ''' </summary>
    Private Sub SetStandardMeasureText(standardText As String)
        If Not String.IsNullOrEmpty(txtMeasureText.Text.Trim()) AndAlso txtMeasureText.Text.Trim().ToLower() <> standardText.ToLower() Then
            If txtMeasureText.Text = MeasureTextPlaceholder Then
                txtMeasureText.Text = standardText
                txtMeasureText.ForeColor = Control.DefaultForeColor
                FocusMeasureText()
                Return
            End If
            If txtMeasureText.Text.Trim() <> ReplyInfoPrefix.Trim() AndAlso Not Alert.YesNo(Me, "Заменить текст стандартной формулировкой?") Then
                Return
            End If
        End If
        If txtMeasureText.Text.Trim().ToLower() <> standardText.ToLower() Then
            txtMeasureText.Text = standardText
            FocusMeasureText()
        End If
    End Sub

    ''' <summary>
    ''' While the hint is shown, the caret goes to the start instead of selecting the hint.
    ''' </summary>
    Private Sub txtMeasureText_GotFocus(sender As Object, e As EventArgs) Handles txtMeasureText.GotFocus
        If txtMeasureText.Text = MeasureTextPlaceholder Then
            txtMeasureText.Select(0, 0)
        End If
    End Sub

    Private Sub txtNotes_GotFocus(sender As Object, e As EventArgs) Handles txtNotes.GotFocus
        If txtNotes.Text = NotesPlaceholder Then
            txtNotes.Select(0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the wording box empty brings the gray hint back.
    ''' </summary>
    Private Sub txtMeasureText_LostFocus(sender As Object, e As EventArgs) Handles txtMeasureText.LostFocus
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = MeasureTextPlaceholder
            txtMeasureText.ForeColor = Color.Gray
        End If
    End Sub

    Private Sub txtNotes_LostFocus(sender As Object, e As EventArgs) Handles txtNotes.LostFocus
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = NotesPlaceholder
            txtNotes.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' The first key pressed clears the hint. Gray colour tells the hint apart from real text that
    ''' happens to match it.
    ''' </summary>
    Private Sub txtMeasureText_KeyDown(sender As Object, e As KeyEventArgs) Handles txtMeasureText.KeyDown
        If txtMeasureText.Text = MeasureTextPlaceholder AndAlso txtMeasureText.ForeColor = Color.Gray Then
            txtMeasureText.Text = String.Empty
            txtMeasureText.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    Private Sub txtNotes_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNotes.KeyDown
        If txtNotes.Text = NotesPlaceholder AndAlso txtNotes.ForeColor = Color.Gray Then
            txtNotes.Text = String.Empty
            txtNotes.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret at the start of the placeholder or at the end of real text, without selecting
    ''' anything.
    ''' </summary>
    Private Sub FocusMeasureText()
        txtMeasureText.Focus()
        txtMeasureText.Select()
        If txtMeasureText.Text = MeasureTextPlaceholder Then
            txtMeasureText.SelectionStart = 0
        Else
            txtMeasureText.SelectionStart = txtMeasureText.Text.Length
        End If
        txtMeasureText.SelectionLength = 0
    End Sub

    Private Sub FocusNotes()
        txtNotes.Focus()
        txtNotes.Select()
        If txtNotes.Text = NotesPlaceholder Then
            txtNotes.SelectionStart = 0
        Else
            txtNotes.SelectionStart = txtNotes.Text.Length
        End If
        txtNotes.SelectionLength = 0
    End Sub

    Private Sub FillMeasureText()
        Dim requestType As DBCommon.RequestTypeEnum = CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum)
        Select Case requestType
            Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.BankRequest
                txtMeasureText.Text = "представлены сведения об открытых/закрытых счетах должника. Остаток денежных средств на счетах должника на дату запроса составляет____ руб. Выписки по банковским счетам (не) предоставлены."
            Case DBCommon.RequestTypeEnum.CreditorClaim
                Dim senderGenitive As String = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(linkSender.txtText.Text, OBVEVO.Domain.Declension.Padezh.Genitive)
                txtMeasureText.Text = String.Format("получено заявление о включении в реестр требований кредиторов от {0}", senderGenitive)
            Case Else
                If _isReply Then
                    txtMeasureText.Text = ReplyInfoPrefix
                    Return
                End If
                txtMeasureText.Text = String.Format("получено {0} от {1}", txtDocumentName.Text, linkSender.txtText.Text)
        End Select
    End Sub

    ''' <summary>
    ''' For an empty date mask, the caret move is deferred with BeginInvoke. It then runs after the
    ''' control's own Enter and click handling, which would otherwise place the caret where the user
    ''' clicked.
    ''' </summary>
    Private Sub MaskedDate_Enter(sender As MaskedTextBox, e As EventArgs) Handles mtbSendDate.Enter, mtbReceiptDate.Enter
        If sender.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Once the letter has an id and no pending files remain, its pinned-file flag is set from
    ''' whether the list shows any attachments. A socket error is only logged; any other error is
    ''' rethrown.
    ''' </summary>
    Private Sub MailInPropsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not (_mailId = Guid.Empty) AndAlso Not _newFiles.Any() Then
            Try
                MailInBO.UpdateHasPinnedFile(_mailId, (lstItems.Items.Count > 0), Nothing)
            Catch ex As SocketException
                _log.Error(ex.Message, ex)
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The folder for this letter's attachments, keyed by procedure and _mailId. It is created only
    ''' when create is True.
    ''' </summary>
    Private Function GetMailFolder(Optional create As Boolean = False) As String
        Return CorrespondenceFolders.GetOrCreateCaseFolder(_manProcId, _mailId, DBCommon.MailTypeEnum.MailIn, create)
    End Function

    ''' <summary>
    ''' Checking either report flag generates a wording when the box is empty or shows the
    ''' placeholder, then focuses it. A wording the user typed is kept.
    ''' </summary>
    Private Sub cbInReportMeasures_CheckedChanged(sender As Object, e As EventArgs) Handles cbInReportMeasures.CheckedChanged
        UpdateMeasureTextState()
        If cbInReportMeasures.Checked Or cbInReportOtherData.Checked Then
            If txtMeasureText.Text = String.Empty OrElse txtMeasureText.Text = MeasureTextPlaceholder Then
                txtMeasureText.ForeColor = Control.DefaultForeColor
                FillMeasureText()
                FocusMeasureText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same regeneration as the measures handler, so ticking the journal flag also produces a
    ''' wording when there is none.
    ''' </summary>
    Private Sub cbInReportOtherData_CheckedChanged(sender As Object, e As EventArgs) Handles cbInReportOtherData.CheckedChanged
        UpdateMeasureTextState()
        If cbInReportOtherData.Checked Or cbInReportOtherData.Checked Then
            If txtMeasureText.Text = String.Empty OrElse txtMeasureText.Text = MeasureTextPlaceholder Then
                txtMeasureText.ForeColor = Control.DefaultForeColor
                FillMeasureText()
                FocusMeasureText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click that leaves the flag checked moves the user into the editable wording box.
    ''' </summary>
    Private Sub cbInReportMeasures_Click(sender As Object, e As EventArgs) Handles cbInReportMeasures.Click
        If Not txtMeasureText.ReadOnly And cbInReportMeasures.Checked Then
            FocusMeasureText()
        End If
    End Sub

    ''' <summary>
    ''' The wording box is editable when the measures flag is on, or the journal flag is on while
    ''' the mail section is shown. For example, with the section hidden and only the journal flag
    ''' on, the box stays read-only and the standard-answer button is disabled.
    ''' </summary>
    Private Sub UpdateMeasureTextState()
        Dim otherDataChecked As Boolean = _showMailsSection And cbInReportOtherData.Checked
        If cbInReportMeasures.Checked Or otherDataChecked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True
            btnSetEmptyReplyText.Enabled = True
            Return
        End If
        If Not cbInReportMeasures.Checked And Not otherDataChecked Then
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
            btnSetEmptyReplyText.Enabled = False
        End If
    End Sub

    Private Sub cbInReportOtherData_Click(sender As Object, e As EventArgs) Handles cbInReportOtherData.Click
        If Not txtMeasureText.ReadOnly And cbInReportOtherData.Checked Then
            FocusMeasureText()
        End If
    End Sub

    ''' <summary>
    ''' Response type value 3 gets the "no account data" label; every other value gets "property not
    ''' registered".
    ''' </summary>
    Private Sub UpdateEmptyReplyButtonText()
        Dim requestType As Integer = CInt(comboTypeRequest.SelectedValue)
        If requestType = 3 Then
            btnSetEmptyReplyText.Text = "Сведений о счетах нет"
            Return
        End If
        btnSetEmptyReplyText.Text = "Имущество не зарегистрировано"
    End Sub

    ''' <summary>
    ''' Opens the claim linked to this letter with the same reduced claim editor settings.
    ''' </summary>
    Private Sub linkCreditorClaim_Click(sender As Object, e As EventArgs) Handles linkCreditorClaim.Click
        CreditorClaimService2.ShowClaimEditor(ManProcRow, _mailInRow.claim_id, GetClaimFormSettings(), Me)
    End Sub

    ''' <summary>
    ''' Opens the first offered outgoing, read-only. This is refused while an outgoing window is
    ''' open, or while this letter is unsaved and so has no id the outgoing could point at.
    ''' </summary>
    Private Sub linkedMailOut_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkedMailOut.LinkClicked
        If MailController.HasOpenFormsForSection(MailController.MailSection.Outcoming) Then
            Alert.Info(Me, "Окно со связанным исходящим уже открыто")
            Return
        End If
        If _isNew Then
            Alert.Info(Me, "Прежде чем перейти к исходящему, сохраните созданное входящее")
            Return
        End If
        Dim mailOutId As Guid = _mailOutDS.MailOut.FirstOrDefault().mail_id
        Using outForm As New MailOutForm(_manProcId, mailOutId, _relatedId, _mailId, False, False, Nothing, 0)
            outForm._formSettings = New MailOutForm.FormSettings2()
            outForm._formSettings.AddSettingFlag(MailOutForm.FormSettingFlag.ReadOnlyForm)
            outForm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Sends the open statistic, then imports the selected file through the module when the
    ''' response type value is 3 and the module accepts the file. Import errors are only logged.
    ''' </summary>
    Private Sub btnEVRONO_Click(sender As Object, e As EventArgs) Handles btnEVRONO.Click
        If lstItems.SelectedItem IsNot Nothing Then
            Dim controller = CType(AMABaseController.Instance, MainController)
            controller?.DoSendStatisticToDatamart(DMStatisticSections.OpenFormEVRONOMailIn, Nothing)
            Dim item = CType(lstItems.SelectedItem, ItemListFile)
            If CInt(comboTypeRequest.SelectedValue) = 3 Then
                Try
                    If valvinia.[mod].evrono.[Module].FileCheck(item.FullFilePath) Then
                        ' ImportPackage shows the module's form modally over this one, centred on the screen.
                        valvinia.[mod].evrono.binded.[Module].ImportPackage(item.FullFilePath, True, DB.g_Connection.ConnectionString, Me, _manProcId)
                    End If
                Catch ex As Exception
                    _log.Error("Ошибка формы модуля evrono: {0}", ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holder for the form's mode flags. AddFlag sets a bit with Or and RemoveFlag clears it with
    ''' And Not, so several modes can be combined.
    ''' </summary>
    Public Class FormSettings2
        Private _flags As FormMode

        Public Sub New()
        End Sub

        Public Property FormSettingFlags As FormMode
            Get
                Return _flags
            End Get
            Set(value As FormMode)
                _flags = value
            End Set
        End Property

        ''' <summary>
        ''' True only when no flag is set.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return FormSettingFlags = FormMode.None
            End Get
        End Property

        Public Sub AddFlag(flag As FormMode)
            FormSettingFlags = FormSettingFlags Or flag
        End Sub

        Public Sub RemoveFlag(flag As FormMode)
            FormSettingFlags = FormSettingFlags And Not flag
        End Sub
    End Class

    ''' <summary>
    ''' Bit flags: None is 0, so FormMode values combine as bits and ReadOnlyForm takes the first
    ''' bit.
    ''' </summary>
    <Flags>
    Public Enum FormMode As Integer
        None = 0
        ReadOnlyForm = 1
    End Enum

End Class
End Namespace
