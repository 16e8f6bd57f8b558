' Edits one outgoing mail record of a manager procedure in a dialog. FormLoad calls FormFill,
' which either builds a fresh row (new record or copy) or loads the stored row and snapshots it,
' then fills the controls and loads candidate incoming mails for the reply picker. Every tracked
' control change goes through ResetMailInTextBoxes, which validates the form and copies control
' values back into mo_MailOutRow only when it is valid. btnOkClick checks permissions, updates
' linked incoming rows, builds the log text, copies the controls into the row, creates or updates
' it, and then saves the attachments queued in mo_itemList. The notes, report wording and comment
' boxes show gray placeholder texts, and every place that saves or logs them turns those texts
' back into empty strings.
Imports App.Tuples
Imports System.IO
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Common
Imports OBVEVO.Common.Alert
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.Mail.RPSS
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Analytics
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.PacketRequest.Core.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports App.Analytics.Requests

Namespace MailOutProps
Partial Public Class MailOutPropsForm

    ' Константы
    Private Const c_DefaultDebtorNotificationName As String = "Уведомление должника о последствиях введения процедуры"
    ''' <summary>
    ''' Placeholder shown in gray in an empty notes box. ResetMailInTextBoxes stores an empty string
    ''' when the box still holds this exact text, and both log builders skip it.
    ''' </summary>
    Private Const c_DefaultNotesText As String = "Заметки"
    ''' <summary>
    ''' Placeholder for the report wording box. ValidateForm treats it as an empty field whenever
    ''' either report checkbox is ticked, and the save and log code maps it to an empty
    ''' report_string.
    ''' </summary>
    Private Const c_DefaultMeasuresText As String = "Формулировка для отчета АУ"
    ''' <summary>
    ''' Placeholder for the carrier comment box. It is compared by exact text, so a user who types
    ''' this same sentence gets an empty russian_post_comment.
    ''' </summary>
    Private Const c_DefaultMailOutComment As String = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России"

    ''' <summary>
    ''' Shown by SetEventMailOutConst only for a new outgoing linked to an incoming, when journal
    ''' inclusion is ticked here and the linked incoming did not have it yet.
    ''' </summary>
    Private Const c_WarningWhenUserAddMailComment As String = "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» у связанного входящего добавится автоматически сгенерированная формулировка."
    Private Const c_EmptyGuid As String = "00000001-0000-0000-0000-000000000000"

    ''' <summary>
    ''' Public so the opener can set flags before the form loads. FormLoad tests FormSettingFlags
    ''' for equality with ReadOnlyForm and disables the tabs and control panel when it matches.
    ''' </summary>
    Public _formSettings As New FormSettings2()

    'Поля переданные в конструктор
    Private ReadOnly mg_DocumentName As String
    Private ReadOnly mg_TypeRequest As Integer
    Private ReadOnly mb_NewMailOut As Boolean
    Private ReadOnly mg_DeptorID As Guid
    Private ReadOnly mg_ManProcId As Guid
    Private ReadOnly mg_ProcID As Guid
    Private ReadOnly mg_ParentProcID As Guid
    ''' <summary>
    ''' Not ReadOnly: FormFill replaces it with the generated id for a new record, and btnOkClick
    ''' does the same for a copy. The file storage folder and GetMailOutId both read it, so its
    ''' value at each moment decides which folder is used.
    ''' </summary>
    Private mg_MailID As Guid
    Private mg_RelatedId As Guid

    ' исходящая корреспонденция
    Private mo_MailOutRow As MailOutDS.MailOutRow
    Private mo_mailOutDO As MailOutDS
    ''' <summary>
    ''' Detached copy of the row as it was loaded. It stays Nothing for new records and copies,
    ''' which makes GetEventChangeMailOut return an empty string.
    ''' </summary>
    Private mo_mailOutDO_Old As MailOutDS
    ''' <summary>
    ''' Two views of the procedure's incoming mail: every candidate, and only those that have no
    ''' reply yet. The reply picker and cbWithOutReply switch between them.
    ''' </summary>
    Private mo_MailInDO As New MailDS()
    Private mo_MailInWithoutReplyDO As New MailDS()
    Private mg_ReplyId As Guid = Guid.Empty

    ' признак того, что почтовый чек был зарегистрирован из этой формы
    Private isNeedNullTransactionId As Boolean = False

    ''' <summary>
    ''' Attachments picked in this session, or taken from the source record of a copy. They are not
    ''' in storage until btnOkClick saves them; a file that is shown in lstItems but is not in this
    ''' list is already stored.
    ''' </summary>
    Private mo_itemList As New List(Of ItemListFile)
    ''' <summary>
    ''' False only while FormFillMaskFields_mem pushes the stored reply id into the picker.
    ''' LoadFromMailRow and ClearRecipient do nothing while it is false, so the loaded field values
    ''' are not overwritten.
    ''' </summary>
    Private ok_StartValue As Boolean = True
    Private mb_IsCopy As Boolean = False
    Private mb_LogAsNew As Boolean = False
    ''' <summary>
    ''' Journal checkbox value as loaded. btnOkClick sends the journal statistic only when this was
    ''' false and the box is now ticked.
    ''' </summary>
    Private ob_OldIncludeReportOtherData As Boolean = False

    ''' <summary>
    ''' Comment text as stored, captured before the placeholder is put in, so btnOkClick can tell
    ''' whether the comment changed.
    ''' </summary>
    Private OldMailOutComment As String = String.Empty
    ''' <summary>
    ''' _logTxt is the log prefix chosen in the constructor. mo_StrEventMailOut is the event text
    ''' built at OK. The two attachment strings grow with each add or delete click and are passed
    ''' into the change text.
    ''' </summary>
    Private _logTxt As String = String.Empty
    Private mo_StrEventMailOut As String = String.Empty
    Private mo_StrEventAttachedFiles As String = String.Empty
    Private mo_StrEventAttachedFilesDeleted As String = String.Empty

    ''' <summary>
    ''' GetEventCreateMailOut always sets it; GetEventChangeMailOut sets it only when some field
    ''' differs from the snapshot. LogRowChanged writes nothing while it is false.
    ''' </summary>
    Private LogEvent As Boolean = False

    Private mo_MeasureTextProvider As RequestDescriptionBuilder

    Private ReadOnly mcol_Project As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' Taken in the constructor from the per-procedure-type report settings. When false, the
    ''' journal checkbox is disabled and the help icon is shown.
    ''' </summary>
    Private ReadOnly mb_ShowMailsSection As Boolean = True
    Private _replyColumnTitle As String()
    ''' <summary>
    ''' True when this outgoing answers a known incoming, either passed as replyId or stored in
    ''' reply_id. It selects which incoming set is loaded and lets SetEventMailOutConst update that
    ''' incoming.
    ''' </summary>
    Private mb_ContunueToFill As Boolean = False
    ''' <summary>
    ''' True when some incoming row's reply_id points at this outgoing. It disables the return
    ''' checkbox and stops ResetMailInTextBoxes from storing the picker's choice.
    ''' </summary>
    Private mb_isReplyOnExistedMailOut As Boolean = False
    ''' <summary>
    ''' Report inclusion flags read from the row in FormFill before any edit. btnOkClick passes them
    ''' to SetEventMailOutConst, which detects whether a flag was removed.
    ''' </summary>
    Private ob_CurrentIncludeReportMeasures As Boolean
    Private ob_CurrentIncludeReportOtherData As Boolean
    Private mo_Manproc_Row As ManagerProcedureDS.ManagerProcedureRow

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(MailOutPropsForm))

    ''' <summary>
    ''' Loaded on first use, which happens in the constructor, and cached afterwards. The first row
    ''' of the result is taken without a count check.
    ''' </summary>
    Private ReadOnly Property ManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            If mo_Manproc_Row Is Nothing Then
                mo_Manproc_Row = ManagerProcedureBO.GetByManProcId(mg_ManProcId).ManagerProcedure(0)
            End If
            Return mo_Manproc_Row
        End Get
    End Property

    ''' <summary>
    ''' Format string passed together with ReplyColumnTitle to the reply picker's Init; it has four
    ''' placeholders, and ReplyColumnTitle lists four columns.
    ''' </summary>
    Private ReadOnly Property ReplyFormatTitle As String
        Get
            Return "№ {0}. {1} от {2} {3}"
        End Get
    End Property

    ''' <summary>
    ''' Lazily built list of incoming-mail column names that the picker uses along with
    ''' ReplyFormatTitle.
    ''' </summary>
    Private ReadOnly Property ReplyColumnTitle As String()
        Get
            If _replyColumnTitle Is Nothing Then
                _replyColumnTitle = New String() {"mail_number", "document_name", "receipt_date", "sender"}
            End If
            Return _replyColumnTitle
        End Get
    End Property

    ''' <summary>
    ''' mailId Guid.Empty means a new record. replyId preselects the incoming being answered. isCopy
    ''' starts a new record from an existing one. logAsNew makes the log say "created". documentName
    ''' and typeRequest seed a new row, which btnAddMore_Click relies on. No mail data is loaded
    ''' here: FormFill runs later, from the Load event.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, _
                   ByVal mailId As Guid, _
                   ByVal relatedId As Guid, _
                   Optional ByVal replyId As Guid = Nothing, _
                   Optional ByVal isCopy As Boolean = False, _
                   Optional ByVal logAsNew As Boolean = False, _
                   Optional ByVal documentName As String = Nothing, _
                   Optional ByVal typeRequest As Integer = 0)

        InitializeComponent()

        ' mg_ManProcId must be set first, because ManProcRow reads it on the next line.
        mg_ManProcId = manProcId
        mg_DeptorID = ManProcRow.deptor_id
        mg_ProcID = ManProcRow.procedure_id
        ' When the procedure has no parent, mg_ParentProcID stays Guid.Empty and
        ' RequestDescriptionBuilder receives that value.
        If Not ManProcRow.Isp_parent_idNull Then mg_ParentProcID = ManProcRow.p_parent_id

        mg_MailID = mailId
        mg_RelatedId = relatedId
        mg_ReplyId = replyId
        mg_DocumentName = documentName
        mg_TypeRequest = typeRequest
        ' A record counts as new only by its id. A copy passes the source id, so for a copy this
        ' stays False.
        mb_NewMailOut = mailId = Guid.Empty
        mb_IsCopy = isCopy
        mb_LogAsNew = logAsNew

        ' The prefix is set only when log saving is on. Otherwise _logTxt stays empty, and
        ' btnOkClick skips LogRowChanged under the same setting.
        If Settings.Instance.ASaveLog Then
            If mb_NewMailOut OrElse mb_LogAsNew Then
                _logTxt = "Создана запись "
            Else
                _logTxt = "Изменена запись "
            End If
        End If

        ' Default recipient lookup. comboTypeRequest_SelectedIndexChanged reinitialises it with
        ' filters matched to the request type.
        linkRecipient.Init(New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup), False)

        ' Builds the report wording from the procedure and its parent. TextMeasureTextChanged and
        ' _GetMeasureText use it.
        mo_MeasureTextProvider = New RequestDescriptionBuilder(mg_ProcID, mg_ParentProcID)

        ' The project group is needed only by the ProPlus permission checks. In other editions it
        ' stays Nothing.
        If OBVEVO.Common.Common.g_IsProPlus Then
            ' Находим проект привязанный к МАУ
            mcol_Project = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(mg_ManProcId, Nothing)
        End If

        ' Each known short procedure name maps to its own "show mails section" setting. Any other
        ' name hides the checkbox panel and forces the flag to False.
        Dim procName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(mg_ProcID, Nothing))
        Select Case procName
            Case "КП"
                mb_ShowMailsSection = Settings.Instance.ManReportKPShowMailsSection
            Case "ОД"
                mb_ShowMailsSection = Settings.Instance.ManReportODShowMailsSection
            Case "РД"
                mb_ShowMailsSection = Settings.Instance.ManReportRDShowMailsSection
            Case "Н"
                mb_ShowMailsSection = Settings.Instance.ManReportNShowMailsSection
            Case "РИ"
                mb_ShowMailsSection = Settings.Instance.ManReportRIShowMailsSection
            Case "УД"
                mb_ShowMailsSection = Settings.Instance.ManReportUDShowMailsSection
            ' An unrecognised procedure type hides the whole panel, not only the checkbox, and
            ' FormFillMaskFields_mem later disables cbInReportOtherData as well.
            Case Else
                flpIncludeInMailSection.Visible = False
                mb_ShowMailsSection = False
        End Select

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Заполнение полей формы данными из связанного ВХОДЯЩЕГО
    ''' </summary>
    ''' <param name="mailRow"></param>
    ''' <remarks></remarks>
    Public Sub LoadFromMailRow(ByVal mailRow As DataRow)

        'Настраиваем форму под данные, согласно типу корреспонденции

        If ok_StartValue Then
            ' Handler for the picker's selection event. It takes the reply id and the sender name
            ' from the chosen row; other fields are filled only when the row is a MailInRow.
            mg_ReplyId = DBCommon.GuidDBValue(mailRow, "mail_id")
            linkRecipient.txtText.Text = DBCommon.StringDBValue(mailRow, "sender", DBCommon.DBTypeEnum.String)

            ' Any other row type leaves the address, flags and request type untouched, and
            ' mb_ContunueToFill keeps its previous value.
            If TypeOf mailRow Is MailDS.MailInRow Then
                Dim mailInRow As MailDS.MailInRow = CType(mailRow, MailDS.MailInRow)
                If mailInRow.Iscontact_idNull = False Then
                    ' Если входящий связан с организацией получаем её
                    Dim contact = ContactBO.GetById(mailInRow.contact_id, Nothing, Nothing).Contact(0)
                    txtDeliveryAddress.Text = ContactBO.GetContactPostAddressFromRow(contact)
                End If

                ' Подставляем старые значения из первого связанного входящего
                cbInReportMeasures.Checked = mailInRow.include_report
                cbInReportOtherData.Checked = mailInRow.include_report_other_data
                ' A null type_reply becomes 0, and SelectTypeRequest ignores every value except
                ' RequestBeIncludedInRCC.
                SelectTypeRequest(DBCommon.IntDBValue(mailInRow, "type_reply", 0))

                ' Говорим форме, что не нужно пересохранять значения, которые подставили из связанного входящего
                mb_ContunueToFill = True
            End If
        End If

        ' The link to the incoming is shown only when the form is tied to an incoming and a
        ' recipient name is present.
        linkedMailIn.Visible = mb_ContunueToFill AndAlso Not String.IsNullOrWhiteSpace(linkRecipient.txtText.Text)

    End Sub

    ''' <summary>
    ''' Only RequestBeIncludedInRCC is pushed into the combo. Any other value keeps the current
    ''' selection, so an unrelated reply type cannot reset what the user chose.
    ''' </summary>
    Private Sub SelectTypeRequest(ByVal typeReply As Integer)
        Select Case typeReply
            Case RequestTypeEnum.RequestBeIncludedInRCC
                comboTypeRequest.SelectedValue = typeReply
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Очищение всех полей формы
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearRecipient()
        ' Handler for the picker's text change. It is skipped while ok_StartValue is false.
        ' Setting SelectedIndex to 0 raises comboTypeRequest_SelectedIndexChanged, which ticks the
        ' measures checkbox and resets the recipient lookup.
        If ok_StartValue Then
            linkRecipient.txtText.Text = String.Empty
            comboTypeRequest.SelectedIndex = 0
            txtDocumentName.Text = String.Empty
            linkedMailIn.Visible = mb_ContunueToFill AndAlso Not String.IsNullOrWhiteSpace(linkRecipient.txtText.Text)
        End If
    End Sub


    ''' <summary>
    ''' Runs once from FormLoad. It prepares the row, the envelope list, read-only states for posted
    ''' mail, the incoming sets and the picker, and then calls FormFillMaskFields_mem. The order
    ''' matters: the row must exist before the controls are filled.
    ''' </summary>
    Private Sub FormFill()
        ' Lists the files in the folder for the current mg_MailID without creating it. For a copy
        ' that is still the source record's folder.
        Dim itemList As List(Of ItemListFile) = GetAttachedFilesFromStorage(GetFileStorageCategory(False))
        ' For a copy, mg_MailID keeps the source id here, so the source attachments are queued in
        ' mo_itemList and saved into the new record's folder when OK is pressed.
        If mb_NewMailOut OrElse mb_IsCopy Then

            mo_mailOutDO = New MailOutDS()

            mo_MailOutRow = MailOutBO.NewMailOutRow(mo_mailOutDO)

            If mb_IsCopy Then
                mo_itemList.AddRange(itemList)
                lstItems.Items.AddRange(mo_itemList.ToArray())
            Else
                ' A new record takes the generated id at once, so file storage and GetMailOutId
                ' use it even before the record is saved.
                mg_MailID = mo_MailOutRow.mail_id
            End If


            ' Values are passed as strings tagged with a DB type for DBCommon to convert. The mail
            ' number is the next free one from MailOutBO for this procedure.
            DBCommon.SetDbValue(mo_MailOutRow, "manproc_id", Util.FormatGuid(mg_ManProcId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(mo_MailOutRow, "mail_number", MailOutBO.GetNextMailNumber(mg_ManProcId, Nothing), DBCommon.DBTypeEnum.String)

            ' typeRequest defaults to 0 unless btnAddMore_Click passes the previous form's type.
            DBCommon.SetDbValue(mo_MailOutRow, "type_request", CStr(mg_TypeRequest), DBCommon.DBTypeEnum.Integer)

            DBCommon.SetDbValue(mo_MailOutRow, "document_name", mg_DocumentName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "sender", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "sender_address", String.Empty, DBCommon.DBTypeEnum.String)
            ' A new record is sent today by default. A Guid.Empty transaction_id makes
            ' FillRussianPostTab offer to register a postage expense.
            DBCommon.SetDbValue(mo_MailOutRow, "send_date", DateTime.Now.ToShortDateString, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(mo_MailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(mo_MailOutRow, "is_return", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "post_track_number", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "transaction_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)

            DBCommon.SetDbValue(mo_MailOutRow, "include_report", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "include_report_other_data", CStr(False), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "mail_registry_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(mo_MailOutRow, "reply_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)

            ' The row exists only in memory until btnOkClick calls MailOutBO.Create.
            mo_mailOutDO.MailOut.AddMailOutRow(mo_MailOutRow)

        Else

            ' For an existing record the row is read back by id, and the code expects at least one
            ' row.
            mo_mailOutDO = MailOutBO.GetById(mg_MailID)
            mo_MailOutRow = mo_mailOutDO.MailOut(0)

            mo_mailOutDO_Old = New MailOutDS()
            ' ImportRow copies the row into a separate dataset, so later edits to mo_MailOutRow
            ' leave this snapshot as it was loaded for GetEventChangeMailOut.
            mo_mailOutDO_Old.MailOut.ImportRow(mo_MailOutRow)

            ' Stored files are listed but not added to mo_itemList. lblDeleteClick uses that
            ' difference to delete them from disk.
            lstItems.Items.AddRange(itemList.ToArray)
        End If

        ' Captured before the controls are filled or edited, so the values are the ones in the
        ' database, or the defaults for a new row.
        ob_CurrentIncludeReportMeasures = mo_MailOutRow.include_report
        ob_CurrentIncludeReportOtherData = mo_MailOutRow.include_report_other_data

        ' Типы конвертов
        Dim typeShipmentList = Accounting.PostalMailHelper.GetEnvelopeSizes()
        ' GetEnvelopeSizes returns key/value pairs; the key is stored in type_envelope and the
        ' value is shown.
        cmbTypeEnvelope.DataSource = (New BindingSource(typeShipmentList, Nothing))
        cmbTypeEnvelope.DisplayMember = "Value"
        cmbTypeEnvelope.ValueMember = "Key"

        ' A new record uses the envelope last saved from this form, which ResetMailInTextBoxes
        ' writes to settings. Other records use the row's own value.
        If mb_NewMailOut AndAlso Not String.IsNullOrEmpty(Settings.Instance.AMailRegistryTypeEnvelope) Then
            cmbTypeEnvelope.SelectedValue = Settings.Instance.AMailRegistryTypeEnvelope
        Else
            cmbTypeEnvelope.SelectedValue = mo_MailOutRow.type_envelope
        End If

        ' When the chosen key is not in the list, SelectedValue stays Nothing and falls back to
        ' C4.
        If cmbTypeEnvelope.SelectedValue Is Nothing Then
            cmbTypeEnvelope.SelectedValue = "C4"
        End If

        ' Once the mail has a Russian Post id, the declared amount, envelope and track number can
        ' no longer be edited. The envelope is shown as read-only text looked up by its key.
        txtDeclaredAmount.ReadOnly = (mo_MailOutRow.russian_post_id <> String.Empty)
        cmbTypeEnvelope.Visible = (mo_MailOutRow.russian_post_id = String.Empty)
        txtTypeEnvelopeReadOnly.Visible = (mo_MailOutRow.russian_post_id <> String.Empty)
        txtTypeEnvelopeReadOnly.Text = typeShipmentList(cmbTypeEnvelope.SelectedValue.ToString())

        txtPostTrackNumber.ReadOnly = (mo_MailOutRow.russian_post_id <> String.Empty)

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")

        'проверяем исходящая корреспонденция создана на основе существующей входящей или на основе почты или на пустую форму
        mb_ContunueToFill = (mg_ReplyId <> Nothing AndAlso mg_ReplyId <> Guid.Empty) Or Not mo_MailOutRow.Isreply_idNull

        ' isReply reads every incoming row of the procedure, so this costs one query on each form
        ' load.
        mb_isReplyOnExistedMailOut = isReply()

        cbReturn.Enabled = Not mb_isReplyOnExistedMailOut
        'находим для ф-ии получения входящей корреспонденции дату отсечки
        Dim monthsFromSentToReceipt As Integer = -6

        ' Four ways to load candidates: by the linked incoming's id, by incoming rows replying to
        ' this mail, by the cutoff together with a stored reply id, or by the cutoff alone.
        If mb_ContunueToFill Then
            ' A reply id passed to the constructor wins; otherwise the stored one is used. Either
            ' way it is written back to the row in normalised form.
            If mg_ReplyId = Guid.Empty Then
                mg_ReplyId = IIf(Not mo_MailOutRow.Isreply_idNull, mo_MailOutRow.reply_id, Guid.Empty)
            End If
            DBCommon.SetDbValue(mo_MailOutRow, "reply_id", Util.FormatGuid(mg_ReplyId), DBCommon.DBTypeEnum.Guid)

            'находим входящую корреспонденцию по id входящего
            mo_MailInDO = MailInBO.GetByManProcIdAndMailId(mg_ManProcId, mg_ReplyId)
            ' The without-reply set is loaded as well, so cbWithOutReply can switch sets without
            ' another query.
            mo_MailInWithoutReplyDO = MailInBO.GetWithoutReplyByManProcIdAndMailId(mg_ManProcId, mg_ReplyId)

        ElseIf mb_isReplyOnExistedMailOut Then

            ' Loads the incoming rows whose reply_id is this outgoing. OpenRecivedMailIn later
            ' opens the first of them.
            mo_MailInDO = MailInBO.GetByManProcIdAndReplyId(mg_ManProcId, mg_MailID, DB.g_Connection)
            mo_MailInWithoutReplyDO = MailInBO.GetWithoutReplyByManProcIdAndMailId(mg_ManProcId, mg_ReplyId)

        ElseIf Not mb_NewMailOut AndAlso Not mo_MailOutRow.Isreply_idNull Then

            ' Receipt-date filters with the reply id included, so the stored link stays selectable
            ' even when older than six months.
            mo_MailInDO = MailInBO.GetByManProcIdAndReceiptDateOrMailId(mg_ManProcId, Date.Now.AddMonths(monthsFromSentToReceipt), mo_MailOutRow.reply_id)
            mo_MailInWithoutReplyDO = MailInBO.GetWithoutReplyByManProcIdAndReceiptDateOrMailId(mg_ManProcId, Date.Now.AddMonths(monthsFromSentToReceipt), mo_MailOutRow.reply_id)

        Else

            ' A fresh, unlinked form offers only incoming mail received since the cutoff.
            mo_MailInDO = MailInBO.GetByManProcIdAndReceiptDate(mg_ManProcId, Date.Now.AddMonths(monthsFromSentToReceipt))
            mo_MailInWithoutReplyDO = MailInBO.GetWithoutReplyByManProcIdAndReceiptDate(mg_ManProcId, Date.Now.AddMonths(monthsFromSentToReceipt))

        End If

        ' Заполняем комбобокс входящих
        Dim s As MailDS
        ' The full set is offered when the form is tied to an incoming, is a copy, or is answered
        ' by one; otherwise only incoming without a reply is offered.
        If (mb_ContunueToFill OrElse mb_IsCopy OrElse mb_isReplyOnExistedMailOut) Then
            'если форма открыта из входящей корреспонденции
            ' лоадим все входящие (в том числе и с ответами на других исходящих)
            s = mo_MailInDO
        Else
            s = mo_MailInWithoutReplyDO
        End If

        ' The picker is filled here. Its selection and text-change handlers were attached in
        ' FormLoad before FormFill ran.
        _replySearchControl.Init(s, ReplyFormatTitle, ReplyColumnTitle)

        ' For linked records the first entry is selected, the dropdown is closed and the
        ' without-reply toggle is hidden, so the link cannot be swapped through that toggle.
        If mb_ContunueToFill OrElse mb_isReplyOnExistedMailOut Then
            cbWithOutReply.Visible = False
            _replySearchControl.ComboBox.SelectedIndex = 0
            _replySearchControl.ComboBox.IsDropDownOpen = False
        End If


        ' Все что касается АПИ
        If Not mo_MailOutRow.Isrpss_idNull AndAlso Not String.IsNullOrEmpty(mo_MailOutRow.rpss_id) Then
            ' The API tab is filled only for mail sent through the postal API. Null dates keep the
            ' tab's defaults, which ResetMailInTextBoxes reads back as unset.
            apiTabContent.TabData.RpssId = mo_MailOutRow.rpss_id

            If Not mo_MailOutRow.Isrpss_last_updateNull Then apiTabContent.TabData.UpdateDate = mo_MailOutRow.rpss_last_update
            If Not mo_MailOutRow.Isrpss_createdNull Then apiTabContent.TabData.CreateDate = mo_MailOutRow.rpss_created
            If Not mo_MailOutRow.Isrpss_api_sendedNull Then apiTabContent.TabData.PostSendedDate = mo_MailOutRow.rpss_api_sended
            apiTabContent.TabData.Status = CType(mo_MailOutRow.rpss_status, LetterTracking.Status)

            apiTabContent.TabData.TrackNumber = mo_MailOutRow.post_track_number


            ' The first attached file, if any, is offered as the API document.
            Dim doc1 = itemList.FirstOrDefault
            If Not doc1 Is Nothing Then
                apiTabContent.TabData.DocPath = doc1.FullFilePath
                apiTabContent.TabData.DocName = doc1.FileName
            End If
        End If

        ' Overrides the visibility set in LoadFromMailRow: it depends only on the link state, not
        ' on a recipient name.
        linkedMailIn.Visible = mb_ContunueToFill OrElse mb_isReplyOnExistedMailOut
        ' Fills the controls from the record. FormLoad attaches the change handlers only after
        ' FormFill returns, so filling the controls does not write back into the row.
        FormFillMaskFields_mem()

        'Почта
        mtbResponseWaitingDate.Enabled = Not mo_MailOutRow.Isresponse_waiting_dateNull
        ' The response-waiting date is treated as switched on only when the record stores one.
        If mtbResponseWaitingDate.Enabled = True Then
            cbResponseWaiting.Checked = True
            mtbResponseWaitingDate.Text = mo_MailOutRow.response_waiting_date.ToShortDateString()
        End If

        'при редактировании вычисляем количество дней в поле
        CalculateDaysBetweenSendDateAndResponseWaitingDate()

        ' ValidateForm already sets both buttons, so these assignments repeat what it does.
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()

    End Sub

    ''' <summary>
    ''' Показываем количество календарных дней между датой отправки и датой ожидания ответа
    ''' </summary>
    Private Sub CalculateDaysBetweenSendDateAndResponseWaitingDate()
        ' Both dates must parse in the current culture, or the label is hidden and emptied.
        ' Example: sent 01.03.2024 and awaited 22.03.2024 gives 21 days.
        Dim sendDate As DateTime
        Dim responseDate As DateTime
        If DateTime.TryParse(mtbSendDate.Text, sendDate) AndAlso DateTime.TryParse(mtbResponseWaitingDate.Text, responseDate) Then
            lblCalendarDays.Visible = True
            Dim span As TimeSpan = responseDate.Subtract(sendDate)
            ' TotalDays is rounded because date-only values can still differ by a fraction if a
            ' time part is present.
            lblCalendarDays.Text = String.Format("({0} календ. дн.)", Math.Round(span.TotalDays))
        Else
            lblCalendarDays.Visible = False
            lblCalendarDays.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mail sent through the API keeps only the API tab; other mail loses the API tab and keeps the
    ''' attachments and postal attributes tabs.
    ''' </summary>
    Private Sub TabsPostApiRender()
        If mo_MailOutRow.Isrpss_idNull OrElse String.IsNullOrEmpty(mo_MailOutRow.rpss_id) Then
            tabMain.TabPages.Remove(tbpPostApi)
        Else
            tabMain.TabPages.Remove(tbpAttacedFiles)
            tabMain.TabPages.Remove(tbpPostAttr)
        End If
    End Sub

    ''' <summary>
    ''' Load handler. Picker handlers go first, then the read-only switch, then FormFill, and only
    ''' then the change handlers, so filling the controls does not run ResetMailInTextBoxes.
    ''' </summary>
    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' LoadFromMailRow and ClearRecipient react to the user picking or typing in the reply
        ' picker.
        AddHandler _replySearchControl.ChangeSelectItemEvent, AddressOf LoadFromMailRow
        AddHandler _replySearchControl.TextChange, AddressOf ClearRecipient

        ' The combo is cleared here and later bound in FormFillMaskFields_mem.
        comboTypeRequest.Items.Clear()
        comboTypeRequest.DisplayMember = "Value"
        comboTypeRequest.ValueMember = "Key"

        ' An exact match is required, so a flags value with other bits also set would not make the
        ' form read-only.
        If _formSettings.FormSettingFlags = FormFlags.ReadOnlyForm Then
            tbpAttacedFiles.Enabled = False
            tbpPostAttr.Enabled = False
            tbpMailOutProps.Enabled = False
            pnlControls.Enabled = False
        End If
        ' FormFill must run before the handlers below are attached.
        FormFill()

        'при измении некоторых параметров в форме проверяем валидность
        AddHandler txtMailNumber.TextChanged, AddressOf ResetMailInTextBoxes
        ' Any edit revalidates the form and, when it is valid, copies all fields into the row.
        AddHandler comboTypeRequest.SelectedIndexChanged, AddressOf ResetMailInTextBoxes
        AddHandler txtDocumentName.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler linkRecipient.txtText.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler txtDeliveryAddress.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler mtbSendDate.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler mtbReceiptDate.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler mtbResponseWaitingDate.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler cbResponseWaiting.CheckStateChanged, AddressOf ResetMailInTextBoxes
        AddHandler cbReturn.CheckStateChanged, AddressOf ResetMailInTextBoxes
        AddHandler txtPostTrackNumber.TextChanged, AddressOf ResetMailInTextBoxes
        AddHandler cbInReportMeasures.CheckStateChanged, AddressOf ResetMailInTextBoxes
        AddHandler cbInReportOtherData.CheckStateChanged, AddressOf ResetMailInTextBoxes

        AddHandler cbInReportApplications.CheckStateChanged, AddressOf ResetMailInTextBoxes
        AddHandler txtNotes.TextChanged, AddressOf ResetMailInTextBoxes

        AddHandler txtMeasureText.TextChanged, AddressOf ResetMailInTextBoxes

        AddHandler txtMailOutComment.TextChanged, AddressOf ResetMailInTextBoxes

        ' Добавляем иконку знака вопроса с подсказкой
        If Not mb_ShowMailsSection Then
            ' A missing icon is logged and ignored, so it cannot stop the form from loading.
            Try
                iconQuestionCheckboxDisabled.Image = IconList.GetImage("help_icon.png")
            Catch ex As Exception
                log.ErrorFormat("Ошибка при добавлении иконки с подсказкой", ex)
            End Try
        Else
            iconQuestionCheckboxDisabled.Enabled = False
        End If

        ' заполняем почтовые атрибуты
        FormFillMaskFields_mo()

        ' Runs last so the tab pages are removed after all of them have been filled.
        TabsPostApiRender()
    End Sub

    ''' <summary>
    ''' Fills the read-only postal attributes for mail that has a Russian Post id, using the mail
    ''' registry entry the row points to.
    ''' </summary>
    Private Sub FormFillMaskFields_mo()

        If mo_MailOutRow.russian_post_id <> String.Empty Then
            ' The registry entry is read by procedure and mail_registry_id, and its first row
            ' supplies the mail type and the notification type.
            Dim order As MailRegistryDS = MailRegistryBO.GetById(mg_ManProcId, mo_MailOutRow.mail_registry_id)
            lblTypeShipmentValue.Text = Accounting.PostalMailHelper.GetMailTypeName(order.MailRegistry(0).mail_type)
            ' A zero weight, declared value or shipping amount is shown as blank instead of 0.
            lblWeightValue.Text = If(mo_MailOutRow.weight <> 0, mo_MailOutRow.weight.ToString + " гр.", "") 'Вес
            txtDeclaredAmount.Text = If(Convert.ToDouble(mo_MailOutRow.declared_amount) <> 0, mo_MailOutRow.declared_amount.ToString, "") ' Объявленная ценность
            lblShippingAmountValue.Text = If(Convert.ToDouble(mo_MailOutRow.russian_post_shipment_amount) <> 0, mo_MailOutRow.russian_post_shipment_amount.ToString("N2") + " руб.", "") 'Сумма за пересылку
            If Not String.IsNullOrEmpty(mo_MailOutRow.post_track_number) Then
                Me.txtPostTrackNumber.Text = mo_MailOutRow.post_track_number
            End If
            ' The notification code is mapped to a Russian label. An empty code returns early, and
            ' an unknown code leaves the label unchanged.
            Dim type_notification = order.MailRegistry(0).type_notification

            If type_notification = String.Empty Then
                Return
            ElseIf type_notification = ("without_notice") Then
                lblTypeNotifyValue.Text = ("Без уведомления")
            ElseIf type_notification = ("simple_notice") Then
                lblTypeNotifyValue.Text = ("С простым уведомлением")
            ElseIf type_notification = ("order_notice") Then
                lblTypeNotifyValue.Text = ("С заказным уведомлением")
            ElseIf type_notification = ("electronic_notice") Then
                lblTypeNotifyValue.Text = ("С электронным уведомлением")
            ElseIf type_notification = ("uzeuv_notice") Then
                lblTypeNotifyValue.Text = ("С юридически значимым электронным")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Проверка наличия обязательных данных
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateForm() As Boolean
        ' Collects every rule into one context and sets both buttons from the result. Each change
        ' handler calls it, so the OK button always reflects the latest input.
        Dim vctx As New Validation.ValidationContext(ttValidation)

        vctx.ValidateRequired(txtMailNumber, -1, False)
        vctx.ValidateRequired(txtDocumentName, -1, False)
        vctx.ValidateDate(mtbSendDate, False)
        vctx.ValidateDate(mtbReceiptDate, False)
        ' The declared amount accepts 1 to 14 digits with an optional dot or comma and one or two
        ' decimals: "1500,5" passes, "1500.555" and "1 500" fail.
        vctx.ValidateRegEx(txtDeclaredAmount, "^\d{1,14}([\.\,]\d{1,2})?$", "Введённое значение не является суммой")

        ' With response waiting switched on, the date is required, must not be before the send
        ' date, must not equal it, and must be at most 100 days later.
        If cbResponseWaiting.Checked = True Then
            vctx.ValidateRequired(mtbResponseWaitingDate)
            vctx.ValidateDate(mtbResponseWaitingDate, False)

            Dim sendDate As DateTime
            Dim responseDate As DateTime
            If DateTime.TryParse(mtbSendDate.Text, sendDate) AndAlso DateTime.TryParse(mtbResponseWaitingDate.Text, responseDate) Then
                ' Example: sent 01.03.2024; awaited 01.03.2024 gives 0 and fails, 09.06.2024 gives
                ' 100 and passes, 10.06.2024 gives 101 and fails.
                Dim responseDays As Integer = CInt(responseDate.Subtract(sendDate).TotalDays)

                vctx.ValidateDateMin(mtbResponseWaitingDate, sendDate, "Дата ожидания не может быть меньше даты отправки.")
                vctx.ValidateIf(mtbResponseWaitingDate, responseDays = 0, "Количество дней ожидания не может быть равно 0")
                vctx.ValidateIf(mtbResponseWaitingDate, responseDays > 100, "Количество дней ожидания не может быть больше 100")
            End If
        Else
            vctx.MarkValid(mtbResponseWaitingDate)
        End If

        ' When a report checkbox is ticked, the placeholder counts as an empty wording. Both
        ' blocks validate the same box, and the second one runs after the first.
        If cbInReportMeasures.Checked Then
            If txtMeasureText.Text = c_DefaultMeasuresText Then
                vctx.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                vctx.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            vctx.ValidateRequired(txtMeasureText, -1, True)
        End If
        If cbInReportOtherData.Checked Then
            If txtMeasureText.Text = c_DefaultMeasuresText Then
                vctx.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                vctx.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            vctx.ValidateRequired(txtMeasureText, -1, True)
        End If

        ' Buttons are set here so that callers which only need the side effect can ignore the
        ' return value.
        btnOk.Enabled = vctx.Validated
        btnAddMore.Enabled = vctx.Validated

        Return vctx.Validated
    End Function

    ''' <summary>
    ''' Shared handler for every tracked control; btnOkClick also calls it to push the final values.
    ''' Nothing is written to the row while the form is invalid, so the row keeps the last valid
    ''' values.
    ''' </summary>
    Private Sub ResetMailInTextBoxes(ByVal sender As Object, ByVal e As EventArgs)

        ' Unticking response waiting clears the date; ticking it again lets the next block fill in
        ' a default.
        mtbResponseWaitingDate.Enabled = cbResponseWaiting.Checked
        If Not cbResponseWaiting.Checked Then
            mtbResponseWaitingDate.Text = ""
        End If

        Dim ir As SelectSearch
        Dim dt As DateTime
        ' The empty mask still shows dots, so they are removed before the blank test. Example:
        ' sent 01.03.2024 fills 22.03.2024. Setting Text raises TextChanged again, but the nested
        ' call sees a filled date and stops.
        If mtbResponseWaitingDate.Enabled AndAlso String.IsNullOrWhiteSpace(mtbResponseWaitingDate.Text.Replace(".", "")) AndAlso _
           DateTime.TryParse(mtbSendDate.Text, dt) Then

            ' Twenty-one days is the default wait; ValidateForm then checks it against the 1 to
            ' 100 day range.
            mtbResponseWaitingDate.Text = dt.AddDays(21).ToShortDateString()
        End If


        'при редактировании вычисляем количество дней в поле
        CalculateDaysBetweenSendDateAndResponseWaitingDate()

        'Validate
        If ValidateForm() Then
            ' Text values are passed with DB type tags, and DBCommon converts them into the typed
            ' columns.
            DBCommon.SetDbValue(mo_MailOutRow, "mail_number", txtMailNumber.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "type_request", CStr(comboTypeRequest.SelectedValue), DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(mo_MailOutRow, "document_name", txtDocumentName.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "sender", linkRecipient.txtText.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mo_MailOutRow, "sender_address", txtDeliveryAddress.Text, DBCommon.DBTypeEnum.String)

            ' Dates that do not parse are stored as null instead of keeping old values.
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(mo_MailOutRow, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                mo_MailOutRow.Setsend_dateNull()
            End If
            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                DBCommon.SetDbValue(mo_MailOutRow, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "receipt_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If
            If Validation.ValidationContext.DateIsValid(mtbResponseWaitingDate, False) Then
                DBCommon.SetDbValue(mo_MailOutRow, "response_waiting_date", mtbResponseWaitingDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "response_waiting_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If

            ' The picker's item is stored only for records that no incoming answers. Otherwise, or
            ' when nothing is selected, reply_id is written as null.
            ir = CType(_replySearchControl.ComboBox.SelectedItem, SelectSearch)

            'При создании исходящего на основе связанности можно поменять связанный вход,
            ' но при редактировании исходящего, на которое ответили входящим, запрещаем его менять
            If Not ir Is Nothing AndAlso Not mb_isReplyOnExistedMailOut Then
                DBCommon.SetDbValue(mo_MailOutRow, "reply_id", ir.Item("mail_id").ToString(), DBCommon.DBTypeEnum.Guid)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "reply_id", Nothing, DBCommon.DBTypeEnum.Guid)
            End If

            DBCommon.SetDbValue(mo_MailOutRow, "is_return", cbReturn.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "post_track_number", txtPostTrackNumber.Text, DBCommon.DBTypeEnum.String)

            DBCommon.SetDbValue(mo_MailOutRow, "include_report", Me.cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "include_report_other_data", Me.cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mo_MailOutRow, "include_report_applications", Me.cbInReportApplications.Checked.ToString, DBCommon.DBTypeEnum.Boolean)

            ' Placeholders become empty strings, so the gray hint text never reaches the database.
            If txtNotes.Text = c_DefaultNotesText Then
                DBCommon.SetDbValue(mo_MailOutRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "notes", txtNotes.Text, DBCommon.DBTypeEnum.String)
            End If

            If txtMeasureText.Text = c_DefaultMeasuresText Then
                DBCommon.SetDbValue(mo_MailOutRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "report_string", txtMeasureText.Text, DBCommon.DBTypeEnum.String)
            End If

            If txtMailOutComment.Text = c_DefaultMailOutComment Then
                DBCommon.SetDbValue(mo_MailOutRow, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(mo_MailOutRow, "russian_post_comment", txtMailOutComment.Text, DBCommon.DBTypeEnum.String)
            End If

            ' Dots become commas before the Currency conversion: "12.50" is passed as "12,50".
            DBCommon.SetDbValue(mo_MailOutRow, "declared_amount", txtDeclaredAmount.Text.Replace(".", ","), DBCommon.DBTypeEnum.Currency)
            ' SelectedValue is never Nothing here, because FormFill falls back to C4.
            DBCommon.SetDbValue(mo_MailOutRow, "type_envelope", cmbTypeEnvelope.SelectedValue.ToString(), DBCommon.DBTypeEnum.String)

            'Сохраняем свойство АПИ
            If Not mo_MailOutRow.Isrpss_idNull AndAlso Not String.IsNullOrEmpty(mo_MailOutRow.rpss_id) Then
                ' DateTime.MinValue on the API tab means "no date" and is stored as null.
                If Date.Compare(apiTabContent.TabData.UpdateDate, DateTime.MinValue) > 0 Then
                    mo_MailOutRow.rpss_last_update = apiTabContent.TabData.UpdateDate
                Else
                    mo_MailOutRow.Setrpss_last_updateNull()
                End If
                If Date.Compare(apiTabContent.TabData.CreateDate, DateTime.MinValue) > 0 Then
                    mo_MailOutRow.rpss_created = apiTabContent.TabData.CreateDate
                Else
                    mo_MailOutRow.Setrpss_createdNull()
                End If
                If Date.Compare(apiTabContent.TabData.PostSendedDate, DateTime.MinValue) > 0 Then
                    mo_MailOutRow.rpss_api_sended = apiTabContent.TabData.PostSendedDate
                Else
                    mo_MailOutRow.Setrpss_api_sendedNull()
                End If

                DBCommon.SetDbValue(mo_MailOutRow, "rpss_status", CStr(CInt(apiTabContent.TabData.Status)), DBCommon.DBTypeEnum.Integer)
                DBCommon.SetDbValue(mo_MailOutRow, "post_track_number", apiTabContent.TabData.TrackNumber, DBCommon.DBTypeEnum.String)
            End If

            ' Remembers the envelope so that the next new record starts with it in FormFill.
            Settings.Instance.AMailRegistryTypeEnvelope = mo_MailOutRow.type_envelope
        End If
    End Sub

    ''' <summary>
    ''' Заполняем поля формы из записи исходящего
    ''' </summary>
    Private Sub FormFillMaskFields_mem()
        ' Source row for the controls. A new record uses its in-memory row; anything else is
        ' re-read by mg_MailID, which for a copy is still the source record, so a copy shows the
        ' source's values.
        Dim mor As MailOutDS.MailOutRow
        If mb_NewMailOut Then
            mor = mo_mailOutDO.MailOut(0)
        Else
            mor = MailOutBO.GetById(mg_MailID).MailOut(0)
        End If

        ' The number always comes from mo_MailOutRow, so a copy shows the new number given in
        ' FormFill, not the source's.
        txtMailNumber.Text = mo_MailOutRow.mail_number 'номер

        ' A null type_request becomes 0 before it is selected in the combo.
        Dim typeRequest = DBCommon.IntDBValue(mor, "type_request", 0)
        comboTypeRequest.DataSource = App.Payments.RequestCodes.RequestTitles
        comboTypeRequest.SelectedValue = typeRequest

        ' ok_StartValue is dropped around SetMailId so that the picker's events do not run
        ' LoadFromMailRow or ClearRecipient over the loaded values.
        If Not mb_IsCopy AndAlso Not mor.Isreply_idNull Then
            ok_StartValue = False
            _replySearchControl.SetMailId(mor.reply_id)
            ok_StartValue = True
            cbWithOutReply.Visible = False
        End If

        ' Document name, recipient and address are carried into copies as well.
        txtDocumentName.Text = mor.document_name 'наименование
        linkRecipient.txtText.Text = mor.sender ' кому
        txtDeliveryAddress.Text = mor.sender_address ' адрес доставки

        ' A null send date shows as an empty mask.
        If mor.Issend_dateNull Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = mor.send_date.ToShortDateString 'дата отправки
        End If
        ' Receipt date, return flag and track number describe a real delivery and are not carried
        ' into a copy.
        mtbReceiptDate.Text = String.Empty
        If Not mb_IsCopy Then
            If Not mor.Isreceipt_dateNull Then
                mtbReceiptDate.Text = mor.receipt_date.ToShortDateString ' дата получения
            End If
            cbReturn.Checked = mor.is_return 'возвращено
            txtPostTrackNumber.Text = mor.post_track_number
        End If

        ' Ticking these raises their CheckedChanged handlers, which enable the wording box and may
        ' rebuild its text before the stored wording is put in below.
        cbInReportMeasures.Checked = mor.include_report 'отображать в отчете АУ
        cbInReportOtherData.Checked = mor.include_report_other_data

        cbInReportApplications.Checked = mor.include_report_applications
        ' Captured after the box is set, so it holds the stored journal flag for btnOkClick's
        ' statistic check.
        ob_OldIncludeReportOtherData = cbInReportOtherData.Checked
        ' When the mails section is off for this procedure type, the journal box keeps its stored
        ' value but cannot be changed.
        If Not mb_ShowMailsSection Then
            cbInReportOtherData.Enabled = False
        End If

        ' An empty value shows the placeholder in gray. The KeyDown handlers clear it on the first
        ' key press while it is still gray.
        txtNotes.Text = mor.notes 'заметки
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = c_DefaultNotesText
            txtNotes.ForeColor = Drawing.Color.Gray
        End If

        ' Overwrites whatever the CheckedChanged handlers produced, so the stored wording wins
        ' when there is one.
        txtMeasureText.Text = mor.report_string 'формулировка для отчета АУ
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = c_DefaultMeasuresText
            txtMeasureText.ForeColor = Drawing.Color.Gray
        Else
            txtMeasureText.ForeColor = DefaultForeColor
        End If

        txtMailOutComment.Text = mor.russian_post_comment 'коммент к исходящей корреспонденции
        ' Captured before the placeholder is put in, so an empty stored comment is remembered as
        ' an empty string.
        OldMailOutComment = txtMailOutComment.Text
        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = c_DefaultMailOutComment
            txtMailOutComment.ForeColor = Drawing.Color.Gray
        Else
            txtMailOutComment.ForeColor = DefaultForeColor
            Dim selectLength = txtMailOutComment.Text.Length
            ' Places the caret at the end of an existing comment.
            txtMailOutComment.Select(selectLength, selectLength)
        End If

        ' Sets the postage expense link text from the row's transaction id.
        FillRussianPostTab()
        ' New records start with the cursor in the document name box.
        If mb_NewMailOut Then
            txtDocumentName.Select()
        End If

        'tbpPostAttr
        txtDeclaredAmount.Text = String.Empty
        ' Null or zero amounts stay blank; other amounts are formatted by GetNumeric with a
        ' decimal comma.
        If Not mor.Isdeclared_amountNull AndAlso Convert.ToDouble(mor.declared_amount) <> 0 Then
            txtDeclaredAmount.Text = GetNumeric(mor.declared_amount)
        End If
    End Sub

    ''' <summary>
    ''' Проверяем является ли исходящая корреспонденция ответом на входящее
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isReply() As Boolean
        ' Reads every incoming row of the procedure and returns True if any reply_id equals this
        ' record's id. A new record's fresh id finds nothing.
        Dim boolCheckReply = False
        Dim mo_Mail As MailDS = MailInBO.GetByManProcId(mg_ManProcId, Nothing)
        If Not mo_Mail Is Nothing Then
            ' The loop keeps running after a match; the result stays True once set.
            For Each rowData As MailDS.MailInRow In mo_Mail.MailIn
                If Not (rowData.Isreply_idNull()) Then
                    If rowData.reply_id = mg_MailID Then
                        boolCheckReply = True
                    End If
                End If
            Next
        End If
        Return boolCheckReply
    End Function

    ''' <summary>
    ''' Formats with two decimals and a decimal comma, without group separators: 1234.5 gives
    ''' "1,234.50" with the invariant culture, then "1234.50", then "1234,50".
    ''' </summary>
    Private Function GetNumeric(ByVal amount As Decimal) As String
        Dim provider As IFormatProvider = Globalization.CultureInfo.InvariantCulture
        Return amount.ToString("N2", provider).Replace(",", String.Empty).Replace(".", ",")
    End Function

    ''' <summary>
    ''' Sets the link text from the transaction id. A null id shows the register text. An id found
    ''' in the expenses table shows the check text. An id that is set but not found is cleared in
    ''' the row after telling the user.
    ''' </summary>
    Private Sub FillRussianPostTab()

        Dim registered = "Зарег. почтовый чек"
        Dim notRegistered = "Почтовый чек"

        ' A null id stops here. A Guid.Empty id gets the register text but still goes on to the
        ' lookup below.
        If mo_MailOutRow.Istransaction_idNull Then
            linkPostTransaction.Text = registered
            Return
        End If

        If mo_MailOutRow.transaction_id = Guid.Empty Then
            linkPostTransaction.Text = registered
        End If

        ' Проверяем, что в базе существует запись о расходах
        If AccountTransactionBO.GetById(mo_MailOutRow.transaction_id, Nothing).AccountTransaction.Any Then
            ' The expense exists, so the link opens it for editing instead of registering a new
            ' one.
            linkPostTransaction.Text = notRegistered
            Return
        End If

        ' The expense was deleted elsewhere. The row's id is nulled in memory and written to the
        ' database only when OK saves the record.
        Info(Me, "Для исходящего был зарегистрирован почтовый чек, но он был удален.")
        mo_MailOutRow.Settransaction_idNull()
        linkPostTransaction.Text = registered
    End Sub

    ''' <summary>
    ''' Save handler. Order: permission check, linked incoming updates, log text, copying the
    ''' controls into the row, the creditor-claim prompt, create or update, statistics, log entry,
    ''' and finally saving attachments.
    ''' </summary>
    Private Sub btnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Any failure while checking rights is logged and treated as missing rights, so nothing is
        ' saved.
        Dim controller As ManagerProcedureForms.MainController

        ' Проверка прав доступа к операциям ПРО_ЮЛ
        Try
            If OBVEVO.Common.Common.g_IsProPlus Then
                ' Проверяем права на создание и изменение исходящей корреспонденции
                Dim creatCorrAvailable = False

                ' A copy is checked against the Create right like a new record, and an existing
                ' record against Update.
                If mb_NewMailOut OrElse mb_IsCopy Then
                    creatCorrAvailable = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Create)
                Else
                    creatCorrAvailable = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Update)
                End If

                If Not creatCorrAvailable Then
                    Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        ' Updates the linked incoming rows before this record is saved. logAsNew records are
        ' treated as new here, while copies are treated as new only when logAsNew is set.
        SetEventMailOutConst(mb_NewMailOut OrElse mb_LogAsNew, mb_ContunueToFill, ob_CurrentIncludeReportMeasures, ob_CurrentIncludeReportOtherData, cbInReportMeasures.Checked, cbInReportOtherData.Checked, False)

        'делаем текстовую строку в переменную mo_StrEventMailOut
        If mb_NewMailOut OrElse mb_LogAsNew Then
            ' The text is built from the controls, which may differ from the row, so it is built
            ' before ResetMailInTextBoxes copies them in.
            mo_StrEventMailOut = GetEventCreateMailOut()
        Else
            mo_StrEventMailOut = GetEventChangeMailOut()
        End If

        'переносим значения полей формы в запись
        ResetMailInTextBoxes(sender, e)

        'при ответе на требование кредитора предлагаем отметить направление возражения
        If comboTypeRequest.SelectedValue = RequestTypeEnum.RequestBeIncludedInRCC AndAlso mb_ContunueToFill Then
            ' For a reply to a creditor's claim, the linked incoming's claim is looked up. The
            ' user is asked only when that claim's review_sent is null or not 2.
            Dim mailin = mo_MailInDO.MailIn.FirstOrDefault(Function(row) row.mail_id = mo_MailOutRow.reply_id)
            If Not mailin Is Nothing AndAlso Not mailin.Isclaim_idNull Then
                Dim creditorClaim = CreditorClaimBO.GetById(mailin.claim_id, Nothing)
                If creditorClaim IsNot Nothing AndAlso (creditorClaim.Isreview_sentNull OrElse (Not creditorClaim.Isreview_sentNull AndAlso creditorClaim.review_sent <> 2)) Then
                    If YesNo(Me, "Установить отметку 'Направлено возражение на требование кредитора' у связанного требования?") Then
                        ' A valid send date marks the claim with that date; otherwise the flag is
                        ' written as False with DateTime.MinValue.
                        If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                            CreditorClaimBO.UpdateReviewSentByClaimId(creditorClaim.claim_id, True, DateTime.Parse(mtbSendDate.Text), Nothing)
                        Else
                            CreditorClaimBO.UpdateReviewSentByClaimId(creditorClaim.claim_id, False, DateTime.MinValue, Nothing)
                        End If
                    End If
                End If
            End If
        End If

        If mb_NewMailOut OrElse mb_IsCopy Then
            If mb_IsCopy Then
                ' A copy switches to its own id only now, after FormFill used the source id to
                ' gather the attachments.
                mg_MailID = mo_MailOutRow.mail_id
            End If
            ' Create for new records and copies, Update for everything else. Both persist the
            ' whole dataset prepared in mo_mailOutDO.
            MailOutBO.Create(mo_mailOutDO)
        Else
            MailOutBO.Update(mo_mailOutDO, Nothing, Nothing)
        End If

        controller = CType(AMABaseController.Instance, ManagerProcedureForms.MainController)

        ' The statistic is sent only when journal inclusion goes from off to on.
        If Not ob_OldIncludeReportOtherData AndAlso cbInReportOtherData.Checked Then
            controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MailOutOtherDataCheckBox, Nothing)
        End If

        ' Sent when the comment differs from the one loaded and is not empty; the placeholder text
        ' also counts as non-empty here.
        If Not String.IsNullOrEmpty(txtMailOutComment.Text) AndAlso txtMailOutComment.Text <> OldMailOutComment Then controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MailOutChangeComment, Nothing)

        If cbResponseWaiting.Checked Then App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(CStr(485))

        ' Описываем лог создания записи или изменения \ удаления свойств
        If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
            ' Writes the log only when LogEvent was set while building the event text.
            LogRowChanged()
        End If

        ' Saves the queued files into the folder for the current mg_MailID, creating it if needed.
        ' Clearing the list afterwards lets FormClosing update the has-files flag.
        For Each rowData As ItemListFile In mo_itemList
            rowData.Save(GetFileStorageCategory(True))
        Next
        mo_itemList.Clear()

    End Sub

    Private Function GetStrEvent(ByVal typeReq As String, ByVal fIO As String) As String
        Return String.Format("получено {0}, отправитель: {1}", typeReq, fIO)
    End Function

    ''' <summary>
    ''' Wording for a person contact: the sender name is declined into the accusative case by
    ''' DeclensionUtils before it is inserted.
    ''' </summary>
    Private Function GetStrEvent2(ByVal typeReq As String, ByVal fIO As String) As String
        Return String.Format("получено {0} от {1}", typeReq, GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(fIO, Padezh.Accusative))
    End Function

    ''' <summary>
    ''' Wording for a contact of any other type: the sender name is inserted as stored.
    ''' </summary>
    Private Function GetStrEvent3(ByVal typeReq As String, ByVal fIO As String) As String
        Return String.Format("получено {0} от {1}", typeReq, fIO)
    End Function

    ''' <summary>
    ''' Keeps linked incoming rows in step with this outgoing. For a new record tied to an incoming
    ''' it sets that incoming's journal flag and fills its missing wording; for an existing record
    ''' that incoming mail answers, it copies removed report flags to those incoming rows.
    ''' </summary>
    Private Sub SetEventMailOutConst(ByVal newMailOut As Boolean, ByVal hasMailIn As Boolean, _
                                     ByVal currentIncludeReportMeasures As Boolean, _
                                     ByVal currentIncludeReportOtherData As Boolean, _
                                     ByVal newIncludeReportMeasures As Boolean, _
                                     ByVal newIncludeReportOtherData As Boolean, ByVal showMsg As Boolean)
        ' A flag counts as removed only when it was on at load and is off now; turning a flag on
        ' never counts.
        Dim removedReportMeasures As Boolean
        Dim removedReportOtherData As Boolean

        ' newMailOut is true for new records and logAsNew records; hasMailIn is mb_ContunueToFill.
        If newMailOut Then
            If hasMailIn Then

                ' The linked incoming is looked up among the loaded rows by the reply id in the
                ' row, and may not be found.
                Dim mailin = mo_MailInDO.MailIn.FirstOrDefault(Function(row) row.mail_id = mo_MailOutRow.reply_id)

                ' Предупреждаем, что у связанного входящего появится формулировка в журнале
                If newIncludeReportOtherData AndAlso Not mailin Is Nothing AndAlso Not mailin.include_report_other_data Then
                    ' Warns only when the journal flag is turned on here and the incoming did not
                    ' have it already.
                    Dim itWarning = c_WarningWhenUserAddMailComment
                    If Not String.IsNullOrEmpty(itWarning) Then
                        Info(Me, itWarning)
                    End If
                End If

                ' The incoming's journal flag follows this form's checkbox in both directions.
                If Not mailin Is Nothing Then
                    'связанная вход. корр. получает признак внесения в журнал
                    DBCommon.SetDbValue(mailin, "include_report_other_data", Me.cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Boolean)

                    'Если у входящего нет формулировки, заполняем её
                    If String.IsNullOrEmpty(mailin.report_string) Then
                        ' Wording is generated only when the incoming has none, so wording someone
                        ' already wrote is kept.
                        Dim text As String = String.Empty
                        Dim docName As String = String.Empty
                        Dim sender As String = String.Empty

                        If Not mailin.Isdocument_nameNull Then
                            docName = mailin.document_name
                        End If

                        If Not mailin.IssenderNull Then
                            sender = mailin.sender
                        End If
                        ' из входящего подставляем
                        If mailin.Iscontact_idNull Then
                            ' No contact, or a contact id that returns no rows, uses the plain
                            ' "sender:" form.
                            text = GetStrEvent(docName, sender)
                        Else
                            Dim mailFrom = ContactBO.GetById(mailin.contact_id, Nothing, Nothing)
                            ' The first returned contact decides the form: a person gets a
                            ' declined name, anything else the plain name.
                            If mailFrom.Contact.Count > 0 Then
                                ' Contacts of type ContactTypeFL get the sender passed through
                                ' GetTextToPadezh with Padezh.Accusative. Other contact types
                                ' get the name as stored.
                                If mailFrom.Contact(0).type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    text = GetStrEvent2(docName, sender)
                                Else
                                    text = GetStrEvent3(docName, sender)
                                End If
                            Else
                                text = GetStrEvent(docName, sender)
                            End If
                        End If

                        ' The dataset is saved even when no wording was generated, because the
                        ' journal flag may have changed.
                        If Not String.IsNullOrEmpty(text) Then DBCommon.SetDbValue(mailin, "report_string", text, DBCommon.DBTypeEnum.String)
                    End If

                    ' Saves all of mo_MailInDO, not only the linked row.
                    MailInBO.Update(mo_MailInDO, Nothing)
                End If
            End If
        End If

        ' Example: loaded with measures and journal on, saved with only measures;
        ' removedReportOtherData is True and the journal message is shown.
        removedReportMeasures = currentIncludeReportMeasures And Not newIncludeReportMeasures
        removedReportOtherData = currentIncludeReportOtherData And Not newIncludeReportOtherData
        ' Проверяем, что признак отображения в отчете был снят
        If removedReportMeasures OrElse removedReportOtherData Then
            ' Runs only for existing records that are not themselves tied to an incoming, looking
            ' for incoming rows whose reply_id is this record.
            If Not newMailOut AndAlso Not hasMailIn Then
                ' Searches only the rows loaded in FormFill; for records answered by incoming mail
                ' those come from GetByManProcIdAndReplyId.
                Dim mailins = mo_MailInDO.MailIn.Where(Function(row) Not row.Isreply_idNull AndAlso row.reply_id = mo_MailOutRow.mail_id).ToList()

                If Not mailins Is Nothing AndAlso mailins.Count > 0 Then
                    ' Предупреждаем, что связанные входящие не отобразятся в отчете
                    Dim msgInReportRule = String.Empty
                    ' Messages use the singular for one linked incoming and the plural for more.
                    ' Each names the report tables the rows will drop out of.
                    If mailins.Count = 1 Then
                        If (removedReportMeasures And Not removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If (Not removedReportMeasures And removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If (removedReportMeasures And removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанное входящее не отобразится в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции»"
                        End If
                    End If

                    If mailins.Count > 1 Then

                        If (removedReportMeasures And Not removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If (Not removedReportMeasures And removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If (removedReportMeasures And removedReportOtherData) Then
                            msgInReportRule = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции"
                        End If
                    End If

                    ' At most one message is shown, for the combination of removed flags.
                    If Not String.IsNullOrEmpty(msgInReportRule) Then
                        Info(Me, msgInReportRule)
                    End If

                    ' Both flags are copied, so a flag still on here is also switched on for the
                    ' linked incoming rows.
                    For Each rowData As MailDS.MailInRow In mailins
                        DBCommon.SetDbValue(rowData, "include_report", Me.cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                        DBCommon.SetDbValue(rowData, "include_report_other_data", Me.cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                    Next

                    MailInBO.Update(mo_MailInDO, Nothing)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Offers to delete a postage expense that has a transaction id, but only when the record is
    ''' new or the expense was registered from this form.
    ''' </summary>
    Private Sub btnCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If (mb_NewMailOut Or isNeedNullTransactionId) AndAlso Not mo_MailOutRow.Istransaction_idNull AndAlso mo_MailOutRow.transaction_id <> Guid.Empty AndAlso
            YesNo(Me, "Вы уже создали запись о расходах на почтовые услуги. Удалить её?") Then

            ' The expense is deleted at once; the outgoing row itself is not saved on cancel.
            AccountTransactionBO.Delete(New Guid() {mo_MailOutRow.transaction_id}, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Fires when a recipient is picked. Contacts give their short name, debtors their full name.
    ''' The second address wins when its street part is filled, otherwise the first is used.
    ''' </summary>
    Private Sub Ucc_ContactChanged(ByVal sender As UCObjectPicker, ByVal e As DataRow) Handles linkRecipient.Selected
        Dim adress = String.Empty
        Dim name = String.Empty
        ' Any other row type leaves the name and address empty, and both boxes are cleared.
        If TypeOf e Is ContactDS.ContactRow Then
            Dim _passport = CType(e, ContactDS.ContactRow)
            ' GetShortName falls back to the full name when there is no short name.
            name = GetShortName(_passport)
            If Not _passport.Isa_address2Null AndAlso _passport.a_address2.Length > 0 Then
                adress = StringUtils.Address(_passport.post_index2, _passport.region2, _passport.city2, _passport.a_address2, StringUtils.AddressForm.Full)
            Else
                adress = StringUtils.Address(_passport.post_index, _passport.region1, _passport.city, _passport.a_address, StringUtils.AddressForm.Full)
            End If
        ElseIf TypeOf e Is DeptorDS.DeptorRow Then
            Dim _passport = CType(e, DeptorDS.DeptorRow)
            name = _passport.fullname

            If Not _passport.Isa_address2Null AndAlso _passport.a_address2.Length > 0 Then
                adress = StringUtils.Address(_passport.post_index2, _passport.region2, _passport.city2, _passport.a_address2, StringUtils.AddressForm.Full)
            Else
                adress = StringUtils.Address(_passport.post_index, _passport.region1, _passport.city, _passport.a_address, StringUtils.AddressForm.Full)
            End If
        End If

        ' убираем двойные запятые
        adress = adress.Replace(", , ", ", ")

        ' Example: "123456, , City, Street" becomes "123456, City, Street" after the ", , " pairs
        ' are collapsed above.
        txtDeliveryAddress.Text = adress
        linkRecipient.txtText.Text = name
        ' Setting the texts raises ResetMailInTextBoxes through their handlers; this call
        ' refreshes the buttons as well.
        ValidateForm()
    End Sub

    ''' <summary>
    ''' Returns the short name, or ContactBO's full name when the short name is null or empty.
    ''' </summary>
    Private Function GetShortName(ByVal _passport As ContactDS.ContactRow) As String
        If _passport.IsshortnameNull OrElse String.IsNullOrEmpty(_passport.shortname) Then
            Return ContactBO.GetFullName(_passport)
        End If
        Return _passport.shortname
    End Function

    ''' <summary>
    ''' An empty path or a missing folder gives an empty list. Only files directly in the folder are
    ''' listed, not those in subfolders.
    ''' </summary>
    Private Function GetAttachedFilesFromStorage(ByVal strPath As String) As List(Of ItemListFile)
        Dim result = New List(Of ItemListFile)

        If Not String.IsNullOrEmpty(strPath) Then
            Dim docDirInfo = New DirectoryInfo(strPath)
            If docDirInfo.Exists Then

                ' Each file becomes an ItemListFile built from its full path.
                Dim arrFileInfo As FileInfo() = docDirInfo.GetFiles
                For Each fi As FileInfo In arrFileInfo
                    result.Add(New ItemListFile(fi.FullName))
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Queues picked files for saving on OK; nothing is copied into storage here.
    ''' </summary>
    Private Sub LblAddClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAdd.Click
        Try
            ' ProPlus users need Create on a record without an id and Update otherwise; a failure
            ' during the check counts as no right.
            If OBVEVO.Common.Common.g_IsProPlus Then
                ' Проверяем права на добавление файлов в файлохранилище
                Dim addFileAvalibale = False

                ' FormFill gives a new record an id, so at this point Guid.Empty is not expected
                ' for it.
                If mg_MailID = Guid.Empty Then
                    addFileAvalibale = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Create)
                Else
                    addFileAvalibale = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Update)
                End If

                If Not addFileAvalibale Then
                    Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        Dim dlg = New OpenFileDialog()
        dlg.Multiselect = True
        ' Several files can be added at once, and each one is listed and queued.
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim fileNames = dlg.FileNames
            For Each fileName As String In fileNames
                Dim li As New ItemListFile(fileName)
                mo_itemList.Add(li)
                ' Entries are appended without a separator and go into the log text at OK.
                mo_StrEventAttachedFiles += "файл с именем " & li.FileName & ", расположен: " & li.FilePath
                lstItems.Items.Add(li)
            Next

            ' The last added file is selected, which triggers the preview handler.
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected attachment. A file that is only queued is dropped from the list. A
    ''' stored file is deleted from disk after confirmation, and that cannot be undone by Cancel.
    ''' </summary>
    Private Sub lblDeleteClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDelete.Click

        ' Deleting needs the Delete right for ProPlus users; any failure during the check stops
        ' the deletion.
        Try
            ' Проверяем права на удаление файлов из файлохранилища
            If OBVEVO.Common.Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Delete) Then
                Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        If lstItems.SelectedItem IsNot Nothing Then
            Dim li As ItemListFile = CType(lstItems.SelectedItem, ItemListFile)
            ' A queued file has not been copied yet, so removing it from the queue is enough.
            If mo_itemList.Contains(li) Then
                mo_itemList.Remove(li)
            Else
                If Not YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", CType(lstItems.SelectedItem, ItemListFile).FileName)) Then Return
                ' The stored file is deleted at once, before the record itself is saved.
                System.IO.File.Delete(li.FullFilePath)
            End If
            lstItems.Items.Remove(li)
            ' Paths are appended without a separator for the change log text.
            mo_StrEventAttachedFilesDeleted += li.FullFilePath
        End If

    End Sub

    ' mouse entered on label
    Private Sub LblAddMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.MouseEnter
        ' Hover feedback: the label swaps to the alternate icon and turns gray, and the leave
        ' handler restores the normal icon and black text.
        Dim label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TAddElement2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    ' mouse leaved label
    Private Sub LblAddMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.MouseLeave
        Dim label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TAddElement.png")
        label.ForeColor = Color.Black
    End Sub
    Private Sub LblDeleteMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseEnter
        Dim label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TDelete2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    ' mouse leaved label
    Private Sub LblDeleteMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseLeave
        Dim label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TDelete.png")
        label.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Shows a preview of the selected attachment. An EVRONO package preview comes first, then an
    ''' image file is shown directly, and otherwise a generic icon is shown.
    ''' </summary>
    Private Sub LstItemsSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstItems.SelectedIndexChanged
        Dim listBox = DirectCast(sender, ListBox)
        If listBox IsNot Nothing Then
            ' The EVRONO button is hidden on every selection change and shown again only when a
            ' package preview succeeds.
            Dim isSelectedEvronoFile = False
            btnEVRONO.Visible = False
            If Not listBox.SelectedItem Is Nothing Then
                Dim bufer As Byte()
                Dim bmp As Bitmap
                Dim currentItem As ItemListFile = CType(listBox.SelectedItem, ItemListFile)

                ' The EVRONO preview and button apply only when the setting is on and the request
                ' type value is 3.
                If Settings.Instance.EVRONO AndAlso CInt(comboTypeRequest.SelectedValue) = 3 Then
                    ' Errors from the EVRONO module are logged and do not stop the preview.
                    Try
                        ' FileCheck decides whether the file is a package; FilePreview returns
                        ' image bytes, or Nothing when there is no preview.
                        If valvinia.[mod].evrono.[Module].FileCheck(currentItem.FullFilePath) Then
                            bufer = valvinia.[mod].evrono.[Module].FilePreview(currentItem.FullFilePath)
                            If Not bufer Is Nothing Then
                                Using ms As New MemoryStream(bufer)
                                    bmp = DirectCast(Image.FromStream(ms), Bitmap)
                                End Using
                                PreviewBox.Image = bmp
                                btnEVRONO.Visible = True
                                isSelectedEvronoFile = True
                            End If
                        End If
                    Catch ex As System.Exception
                        log.Error("Ошибка формы модуля evrono: {0}", ex)
                    End Try
                End If

                ' An image file replaces any preview and returns, so the generic icon below is not
                ' shown.
                If currentItem.FileType = ItemListFile.FileTypes.Image Then
                    PreviewBox.Image = currentItem.AFile
                    Return
                End If
                ' The generic icon is used only when no EVRONO preview was set.
                If Not isSelectedEvronoFile Then
                    PreviewBox.Image = IconList.GetImage("preview.png")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the picker from the chosen incoming set. The sets were loaded in FormFill, so no
    ''' query runs here.
    ''' </summary>
    Private Sub cbWithOutReply_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbWithOutReply.CheckedChanged
        _replySearchControl.ComboBox.Items.Clear()
        If cbWithOutReply.Checked Then
            _replySearchControl.Init(mo_MailInWithoutReplyDO, ReplyFormatTitle, ReplyColumnTitle)
        Else
            _replySearchControl.Init(mo_MailInDO, ReplyFormatTitle, ReplyColumnTitle)
        End If
    End Sub

    ''' <summary>
    ''' Ticking the measures box opens the wording box and rebuilds the text from the template,
    ''' overwriting any typed wording. Unticking closes the box only when the journal box is also
    ''' off, because both share the same wording.
    ''' </summary>
    Private Sub CBInReportCheckedChanged(sender As Object, e As EventArgs) Handles cbInReportMeasures.CheckedChanged
        ' При изменении признака мер сохранности меняем доступность формулировки

        If cbInReportMeasures.Checked Then

            ' Делаем поле формулировки доступным для редактирования и подставляем в него шаблонный текст
            txtMeasureText.ReadOnly = False
            ' Both ReadOnly and Enabled are switched, so the box is editable only while at least
            ' one report checkbox is ticked.
            txtMeasureText.Enabled = True
            ' Rebuilds the wording from the request type, recipient and document name.
            TextMeasureTextChanged()
            FocusMeasureText()
        ElseIf Not cbInReportOtherData.Checked Then
            'Если не стоит галочка в ЖУРНАЛ ВХ/ИСХ
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
        End If

        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    Private Sub cbIncludeOtherData_CheckedChanged(sender As Object, e As EventArgs) Handles cbInReportOtherData.CheckedChanged
        ' Mirrors the measures box: either ticked box keeps the wording open.
        If cbInReportOtherData.Checked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True

            TextMeasureTextChanged()
            FocusMeasureText()
        ElseIf Not cbInReportMeasures.Checked Then
            ' Closes the wording only when the measures box is off too.
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
        End If

        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' Index 0 ticks the measures box and any other index unticks it, so a type change also
    ''' refreshes the wording through that box's handler.
    ''' </summary>
    Private Sub comboTypeRequest_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboTypeRequest.SelectedIndexChanged
        cbInReportMeasures.Checked = (comboTypeRequest.SelectedIndex = 0)

        ' The document name is filled from the type title when it is empty, when some request
        ' title contains the current name, or when the user agrees to replace it.
        If comboTypeRequest.SelectedIndex > 0 Then
            If String.IsNullOrEmpty(txtDocumentName.Text) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Not String.IsNullOrEmpty(App.Payments.RequestCodes.RequestTitles.FirstOrDefault(Function(item) item.Value.Contains(txtDocumentName.Text)).Value) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Alert.YesNo(Me, "Заполнить поле ""Наименование"" в соответствии с указанным типом ответа?") Then
                txtDocumentName.Text = comboTypeRequest.Text
            End If
        End If

        ' Request types 1, 2 and 3 restrict the recipient lookup to tax, commissioner or bank
        ' contacts plus general contacts; any other type uses the CCD filter suite.
        Dim lookupSet As LookupSettings
        Select Case CInt(comboTypeRequest.SelectedValue)
            Case 1
                lookupSet = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Lookup)
            Case 2
                lookupSet = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Lookup)
            Case 3
                lookupSet = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsBank, LFilters.Contacts}, TypeLookup.Lookup)
            Case Else
                lookupSet = New LookupSettings("Выбор адресата", LSuiteFilters.CCD, TypeLookup.Lookup)
        End Select

        linkRecipient.Init(lookupSet, False)
    End Sub

    ''' <summary>
    ''' Собираем и подставляем текст по шаблону ОТЧЕТ АУ
    ''' </summary>
    Private Sub TextMeasureTextChanged()
        ' Sets black first; the placeholder turns gray again below.
        txtMeasureText.ForeColor = Drawing.Color.Black
        ' The returned builder is not stored here; _GetMeasureText asks the factory again.
        PacketRequestFactory.CoreFactory.BuildPacketRequestMeasureBuilder(CType(comboTypeRequest.SelectedValue, RequestTypeEnum))
        ' Without a row the text comes from the plain request-type template with no spouse
        ' relation.
        If mo_MeasureTextProvider IsNot Nothing Then
            If mo_MailOutRow Is Nothing Then
                txtMeasureText.Text = _
                mo_MeasureTextProvider.BuildRequestText(CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, RequestDescriptionBuilder.SpouseRelation.None, False, False)
            Else
                ' With a row, the stored person list and measure_report_type are taken into
                ' account.
                txtMeasureText.Text = _GetMeasureText()
            End If

            ' When the builders return the placeholder text, it is shown in gray as a hint.
            If txtMeasureText.Text = c_DefaultMeasuresText Then txtMeasureText.ForeColor = Drawing.Color.Gray
        End If

        ' Focus goes to the wording box and the buttons are refreshed, because the new text may
        ' change validity.
        FocusMeasureText()
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' Builds the report wording. Without a person list it uses the request-type template with the
    ''' stored spouse relation; with a list it uses the packet builder for the request type, falling
    ''' back to the template when there is no builder or the list is empty.
    ''' </summary>
    Private Function _GetMeasureText() As String
        Dim t As String

        ' Null or empty personList_json counts as no list.
        If mo_MailOutRow.IspersonList_jsonNull OrElse String.IsNullOrEmpty(mo_MailOutRow.personList_json) Then
            ' Если список лиц пуст, то берем формулировку по типу запроса
            Dim maybeValidValue As RequestDescriptionBuilder.SpouseRelation = CType(If(Not mo_MailOutRow Is Nothing AndAlso mo_MailOutRow.measure_report_type <= 2, mo_MailOutRow.measure_report_type, 0), RequestDescriptionBuilder.SpouseRelation)
            ' measure_report_type values above 2 fall back to 0; example: 3 gives 0, while 1 is
            ' used as stored.
            t = mo_MeasureTextProvider.BuildRequestText(CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, maybeValidValue, False, False)
        Else
            ' А если список лиц есть, то формируем по нему
            Dim tm As IPacketRequestMeasureBuilder = PacketRequestFactory.CoreFactory.BuildPacketRequestMeasureBuilder(CType(comboTypeRequest.SelectedValue, RequestTypeEnum))

            ' Request types without a packet builder use the plain template with no spouse
            ' relation.
            If tm Is Nothing Then
                t = mo_MeasureTextProvider.BuildRequestText(CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, RequestDescriptionBuilder.SpouseRelation.None, False, False)
            Else
                ' The JSON is read as an array of PersonInfo.
                Dim personList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PersonInfo())(mo_MailOutRow.personList_json)

                ' An empty array is handled the same way as a missing list.
                If personList.Length = 0 Then
                    Dim maybeValidValue As RequestDescriptionBuilder.SpouseRelation = CType(If(Not mo_MailOutRow Is Nothing AndAlso mo_MailOutRow.measure_report_type <= 2, mo_MailOutRow.measure_report_type, 0), RequestDescriptionBuilder.SpouseRelation)
                    t = mo_MeasureTextProvider.BuildRequestText(CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text, maybeValidValue, False, False)
                Else
                    ' Summarises the person list; when it includes a spouse, the first spouse's
                    ' Sex is passed to the builder, otherwise False is passed.
                    Dim sp As AboutWhoRequest = PacketRequestFactory.CoreFactory.BuildAboutWhoRequest(personList)

                    If sp.HasSpouse Then
                        t = tm.GetMeasureText(linkRecipient.txtText.Text, sp, DirectCast(sp.FirstSpouse, PersonInfo).Sex)
                    Else
                        t = tm.GetMeasureText(linkRecipient.txtText.Text, sp, False)
                    End If
                End If
            End If
        End If
        Return t
    End Function

    ''' <summary>
    ''' Opens the selected attachment with the program registered for its file type.
    ''' </summary>
    Private Sub LstItemsDoubleClick(ByVal sender As System.Object, ByVal e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem Is Nothing Then Return
        Process.Start(CType(lstItems.SelectedItem, ItemListFile).FullFilePath)
    End Sub

    ''' <summary>
    ''' For the opener after the dialog closes. A new record returns its generated id even when it
    ''' was never saved.
    ''' </summary>
    Public Function GetMailOutId() As Guid
        Return mg_MailID
    End Function


    ' Получаем текст изменений записи для письма с исходящей корреспонденцией
    Private Function GetEventChangeMailOut() As String
        ' Empty for new records and copies, because only existing records have a snapshot.
        Dim result = String.Empty
        ' Unchanged fields are listed too, as context, while only the differences set LogEvent.
        ' Example: "Номер исх. 12, Письмо, получатель X, изменена дата отправки с 01.03.2024 на
        ' 02.03.2024".
        If Not mo_mailOutDO_Old Is Nothing AndAlso mo_mailOutDO_Old.MailOut.Count > 0 Then
            Dim mailOutRowOld = mo_mailOutDO_Old.MailOut(0)

            'проверяем номер
            If mailOutRowOld.mail_number.Equals(txtMailNumber.Text) Then
                ' Comparisons use the raw control text against the stored value, so any difference
                ' in text, even whitespace, counts as a change.
                result += "Номер исх. " + txtMailNumber.Text
            Else
                result += "Изменен номер исх. с " + mailOutRowOld.mail_number + " на " + txtMailNumber.Text
                LogEvent = True
            End If

            'проверяем наименование
            If mailOutRowOld.document_name.Equals(txtDocumentName.Text) Then
                result += ", " + txtDocumentName.Text
            Else
                result += ", изменено название с " + mailOutRowOld.document_name + " на " + txtDocumentName.Text
                LogEvent = True
            End If

            'проверяем получателя
            If mailOutRowOld.sender.Equals(linkRecipient.txtText.Text) Then
                result += ", получатель " + linkRecipient.txtText.Text
            Else
                result += ", изменен получатель с " + mailOutRowOld.sender + " на " + linkRecipient.txtText.Text
                LogEvent = True
            End If

            'проверяем дату отправки
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not mailOutRowOld.Issend_dateNull() AndAlso mailOutRowOld.send_date.ToShortDateString() = mtbSendDate.Text Then
                ' Four date cases: valid and equal, changed, cleared (only when a date was
                ' stored), or added where none was stored.
                result += ", дата отправки " + mtbSendDate.Text
            ElseIf Not mailOutRowOld.Issend_dateNull AndAlso Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                result += ", изменена дата отправки с " + mailOutRowOld.send_date.ToShortDateString + " на " + mtbSendDate.Text
                LogEvent = True
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                If Not mailOutRowOld.Issend_dateNull Then
                    result += ", очищена дата отправки " + mailOutRowOld.send_date.ToShortDateString
                    LogEvent = True
                End If
            Else
                result += ", добавлена дата отправки на " + mtbSendDate.Text
                LogEvent = True
            End If

            'проверяем дату получения
            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) AndAlso Not mailOutRowOld.Isreceipt_dateNull() AndAlso mailOutRowOld.receipt_date.ToShortDateString() = mtbReceiptDate.Text Then
                result += ", дата получения " + mtbReceiptDate.Text
            ElseIf Not mailOutRowOld.Isreceipt_dateNull() AndAlso Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                result += ", изменена дата получения с " + mailOutRowOld.receipt_date.ToShortDateString + " на " + mtbReceiptDate.Text
                LogEvent = True
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                If Not mailOutRowOld.Isreceipt_dateNull Then
                    result += ", очищена дата получения " + mailOutRowOld.receipt_date.ToShortDateString
                    LogEvent = True
                End If
            Else
                result += ", добавлена дата получения " + mtbReceiptDate.Text
                LogEvent = True
            End If

            ' The wording is compared only while the measures box is ticked. The placeholder
            ' counts as cleared, and a wording that was empty before counts as added.
            If cbInReportMeasures.Checked Then
                If mailOutRowOld.include_report = False Then
                    result += ", установлен признак отображения в отчёте"
                    LogEvent = True
                End If
                If txtMeasureText.Text <> mailOutRowOld.report_string Then
                    If txtMeasureText.Text = c_DefaultMeasuresText Then
                        If Not String.IsNullOrEmpty(mailOutRowOld.report_string) Then
                            result += ", очищена формулировка для отчёта"
                        End If
                    Else
                        If String.IsNullOrEmpty(mailOutRowOld.report_string) Then
                            result += ", добавлена формулировка для отчёта: """ + txtMeasureText.Text + """"
                        Else
                            result += ", изменена формулировка для отчёта с """ + mailOutRowOld.report_string + """ на """ + txtMeasureText.Text + """"
                        End If
                    End If
                    LogEvent = True
                End If
            End If

            ' Removal of a report flag is logged separately from setting it.
            If cbInReportMeasures.Checked = False AndAlso mailOutRowOld.include_report = True Then
                result += ", снят признак отображения в отчёте"
                LogEvent = True
            End If

            'проверяем признак отображения в журнале вх/исх
            If cbInReportOtherData.Checked AndAlso mailOutRowOld.include_report_other_data = False Then
                result += ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
                LogEvent = True
            End If

            If cbInReportOtherData.Checked = False AndAlso mailOutRowOld.include_report_other_data = True Then
                result += ", снят признак отображения в отчeте АУ в разделе ""Журнал вх/исх"""
                LogEvent = True
            End If

            'проверяем заметки
            If txtNotes.Text <> mailOutRowOld.notes Then
                ' The notes placeholder counts as cleared notes; an old empty value with the
                ' placeholder still showing logs nothing.
                If txtNotes.Text = c_DefaultNotesText Then
                    If Not String.IsNullOrEmpty(mailOutRowOld.notes) Then
                        result += ", очищены заметки: """ + mailOutRowOld.notes + """"
                        LogEvent = True
                    End If
                Else
                    If String.IsNullOrEmpty(mailOutRowOld.notes) Then
                        result += ", добавлены заметки: """ + txtNotes.Text + """"
                    Else
                        result += ", изменены заметки с """ + mailOutRowOld.notes + """ на """ + txtNotes.Text + """"
                    End If
                    LogEvent = True
                End If
            End If
            'Добавление вложения

            If Not mo_StrEventAttachedFiles.Equals(String.Empty) Then
                ' Attachment lists gathered by the add and delete handlers are appended as they
                ' were built.
                result += ", добавлено вложение: " + mo_StrEventAttachedFiles
                LogEvent = True
            End If

            'Удаление вложения

            If Not mo_StrEventAttachedFilesDeleted.Equals(String.Empty) Then
                result += ", удалено вложение: " + mo_StrEventAttachedFilesDeleted
                LogEvent = True
            End If
        End If
        Return result
    End Function

    'Получаем текст создания записи для письма с исходящей корреспонденцией
    Private Function GetEventCreateMailOut() As String
        ' Lists the filled fields of a new record. Each part starts with ", ", so an empty number
        ' leaves the text starting with a comma.
        Dim result = String.Empty

        ' Creation is always logged, whatever the content.
        LogEvent = True

        ' Texts are compared with the placeholders so that hint texts are not logged as content.
        If txtMailNumber.Text <> String.Empty Then
            result += "Номер исх. " + txtMailNumber.Text
        End If
        If txtDocumentName.Text <> String.Empty Then
            result += ", " + txtDocumentName.Text
        End If
        If linkRecipient.txtText.Text <> String.Empty Then
            result += ", получатель " + linkRecipient.txtText.Text
        End If
        If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
            result += ", дата отправки " + mtbSendDate.Text
        End If
        If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
            result += ", дата получения " + mtbReceiptDate.Text
        End If
        If txtNotes.Text <> String.Empty AndAlso txtNotes.Text <> c_DefaultNotesText Then
            result += ", заметки: """ + txtNotes.Text + """"
        End If
        If cbInReportMeasures.Checked Then
            result += ", установлен признак отображения в отчёте"
            If txtMeasureText.Text <> String.Empty AndAlso txtMeasureText.Text <> c_DefaultMeasuresText Then
                result += ", формулировка для отчёта: """ + txtMeasureText.Text + """"
            End If
        End If
        If Not mo_StrEventAttachedFiles.Equals(String.Empty) Then
            result += ", добавлено вложение: " + mo_StrEventAttachedFiles
            LogEvent = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Writes one log entry tied to the row, with the prefix from the constructor, the event text
    ''' and the current user, and saves it at once.
    ''' </summary>
    Private Sub LogRowChanged()
        ' Checked again here, because the change text may have found no differences.
        If LogEvent = True Then
            ' A fresh controller per save; entries are added and then written in a single call.
            Dim mailOutLgc As New LogsController()
            mailOutLgc.AddLogsToRow(mo_MailOutRow, _logTxt, mo_StrEventMailOut, CreditorClaims.WorkspaceState.CurrentUser.Id, mg_ManProcId)
            mailOutLgc.SaveLogsToDB(Nothing)
        End If
    End Sub


    'при клике выставляем в начало строки
    Private Sub txtMeasureText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMeasureText.GotFocus, txtMeasureText.Click
        ' Moves the caret to the start of the placeholder, so typing begins there; KeyDown then
        ' clears the hint.
        If txtMeasureText.Text = c_DefaultMeasuresText Then
            txtMeasureText.Select(0, 0)
        End If
    End Sub


    'при клике выставляем в начало строки
    Private Sub txtMailOutComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMailOutComment.GotFocus, txtMailOutComment.Click
        If txtMailOutComment.Text = c_DefaultMailOutComment Then
            txtMailOutComment.Select(0, 0)
        End If
    End Sub

    'при клике выставляем в начало строки
    Private Sub txtNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNotes.GotFocus, txtNotes.Click
        If txtNotes.Text = c_DefaultNotesText Then
            txtNotes.Select(0, 0)
        End If
    End Sub


    'при потере фокуса с поля формулировка для АУ если нет текста пишем дефолт
    Private Sub txtMeasureText_LostFocuse(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMeasureText.LostFocus
        ' Leaving an empty box brings the gray placeholder back and revalidates, so an empty
        ' wording under a ticked box shows its error.
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = c_DefaultMeasuresText
            txtMeasureText.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    'при потере фокуса с поля комментарий к исходящей корреспонденции если нет текста пишем дефолт
    Private Sub txtMailOutComment_LostFocuse(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMailOutComment.LostFocus
        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = c_DefaultMailOutComment
            txtMailOutComment.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    'при потере фокуса с поля Заметки, если нет текста пишем дефолт
    Private Sub txtNotes_LostFocuse(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNotes.LostFocus
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = c_DefaultNotesText
            txtNotes.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' Clears the placeholder on the first key press, but only while it is gray, so the same text
    ''' typed by the user in black is kept.
    ''' </summary>
    Private Sub txtMeasureText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMeasureText.KeyDown
        ' The color check tells the hint apart from real text that matches it.
        If txtMeasureText.Text = c_DefaultMeasuresText AndAlso txtMeasureText.ForeColor = Drawing.Color.Gray Then
            txtMeasureText.Text = String.Empty
            txtMeasureText.ForeColor = DefaultForeColor
        End If
    End Sub

    Private Sub txtMailOutComment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMailOutComment.KeyDown
        If txtMailOutComment.Text = c_DefaultMailOutComment AndAlso txtMailOutComment.ForeColor = Drawing.Color.Gray Then
            txtMailOutComment.Text = String.Empty
            txtMailOutComment.ForeColor = DefaultForeColor
        End If
    End Sub

    Private Sub txtNotes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNotes.KeyDown
        If txtNotes.Text = c_DefaultNotesText AndAlso txtNotes.ForeColor = Drawing.Color.Gray Then
            txtNotes.Text = String.Empty
            txtNotes.ForeColor = DefaultForeColor
        End If
    End Sub

    ''' <summary>
    ''' "  .  ." is how the empty date mask displays. Select is posted with BeginInvoke so it runs
    ''' after the focus handling of Enter has finished.
    ''' </summary>
    Private Sub TextBox_Enter(ByVal sender As MaskedTextBox, ByVal e As System.EventArgs) Handles mtbSendDate.Enter, mtbReceiptDate.Enter
        If sender.Text = "  .  ." Then
            ' The delegate captures sender, so the caret lands at the start of whichever date box
            ' was entered.
            BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    'ставим курсор в поле формулировки
    Private Sub FocusMeasureText()
        ' Focus and Select both target the box; the caret goes to the start of the placeholder or
        ' the end of real text.
        txtMeasureText.Focus()
        txtMeasureText.Select()
        If txtMeasureText.Text = c_DefaultMeasuresText Then
            txtMeasureText.SelectionStart = 0
        Else
            txtMeasureText.SelectionStart = txtMeasureText.Text.Length
        End If
        txtMeasureText.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Opens the tracking page built from the configured site link, "tracking#" and the stored
    ''' track number.
    ''' </summary>
    Private Sub pb_LinkLabelLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linklblPostalNumberValue.LinkClicked
        If mo_MailOutRow.post_track_number IsNot Nothing Then
            System.Diagnostics.Process.Start(Settings.Instance.RussianPostLink & "tracking#" & mo_MailOutRow.post_track_number)
        End If
    End Sub

    ''' <summary>
    ''' Only letters are blocked; digits, separators and control keys pass, and ValidateForm's
    ''' pattern rejects anything else.
    ''' </summary>
    Private Sub txtDeclaredAmount_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDeclaredAmount.KeyPress
        If Char.IsLetter(e.KeyChar) Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' The amount is not in ResetMailInTextBoxes' handler list, so this handler keeps the buttons
    ''' in step with it.
    ''' </summary>
    Private Sub txtDeclaredAmount_TextChanged(sender As Object, e As EventArgs) Handles txtDeclaredAmount.TextChanged
        btnOk.Enabled = ValidateForm()
        btnAddMore.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' Saves whether the record has files, based on what lstItems shows. It is skipped when the id
    ''' is empty or when queued files were never saved.
    ''' </summary>
    Private Sub MailOutPropsForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Сохраняем признак наличия файлов в БД
        If mg_MailID <> Guid.Empty AndAlso Not (mo_itemList.Any) Then
            ' Network socket failures are logged and the form still closes; every other exception
            ' is rethrown.
            Try
                MailOutBO.UpdateHasPinnedFile(mg_MailID, lstItems.Items.Count > 0, Nothing)
            Catch ex As System.Net.Sockets.SocketException
                log.Error(ex.Message, ex)
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Folder for this procedure and mail id in the outgoing category. With create=False the folder
    ''' is not created; FormFill and btnOkClick pass the flag they need.
    ''' </summary>
    Private Function GetFileStorageCategory(Optional ByVal create As Boolean = False) As String
        Return Global.App.Interop.CorrespondenceFolders.GetOrCreateCaseFolder(mg_ManProcId, mg_MailID, DBCommon.MailTypeEnum.MailOut, create)
    End Function

    ''' <summary>
    ''' Saves this record through btnOk and opens a fresh form for the next one, which gets the same
    ''' document name and request type.
    ''' </summary>
    Private Sub btnAddMore_Click(sender As Object, e As EventArgs) Handles btnAddMore.Click
        ' The same rights are checked here and again inside btnOkClick, so a missing right stops
        ' before any saving.
        If ValidateForm() = False Then
            Return
        End If

        ' Проверка прав доступа к операциям ПРО_ЮЛ
        Try
            If OBVEVO.Common.Common.g_IsProPlus Then
                ' Проверяем права на создание и изменение исходящей корреспонденции
                Dim creatCorrAvailable = False

                If mb_NewMailOut OrElse mb_IsCopy Then
                    creatCorrAvailable = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Create)
                Else
                    creatCorrAvailable = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Update)
                End If

                If Not creatCorrAvailable Then
                    Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        ' PerformClick runs the whole save path of btnOkClick.
        btnOk.PerformClick()

        ' The form is hidden and closed before the next dialog opens. DialogResult is Retry while
        ' the next form is shown and OK once it returns.
        With Me
            Hide()
            Close()
            DialogResult = DialogResult.Retry
            ' Guid.Empty makes the next form a new record; the related id carries over.
            Dim f As New MailOutPropsForm(mg_ManProcId, Guid.Empty, mg_RelatedId, Nothing, False, False, txtDocumentName.Text, CInt(comboTypeRequest.SelectedValue))
            f.ShowDialog(CType(AMABaseController.Instance, ManagerProcedureForms.MainController).AMAState.MainForm)
            DialogResult = DialogResult.OK
        End With
    End Sub


    ''' <summary>
    ''' Opens the linked incoming in read-only mode. It refuses when an incoming window is already
    ''' open or when this record is new and unsaved.
    ''' </summary>
    Private Sub OpenRecivedMailIn(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkedMailIn.LinkClicked
        If ManagerProcedureForms.MailCommandPage.HasOpenSectionForm(ManagerProcedureForms.MailCommandPage.MailDirection.Incoming) Then
            Info(Me, "Окно со связанным входящим уже открыто")
            Return
        End If

        If mb_NewMailOut Then
            Info(Me, "Прежде чем перейти к входящему, сохраните созданное исходящее")
            Return
        End If

        ' Вызываем форму входящего, запрещая его редактировать
        Dim mailInId = mo_MailInDO.MailIn.FirstOrDefault().mail_id
        ' Opens the first row of the incoming set loaded in FormFill, passing this record's id as
        ' the reply.
        Using mailInForm = New MailRegistryForms.MailInPropsForm(mg_ManProcId, mailInId, mg_RelatedId, mg_MailID, False)
            mailInForm._formSettings = New MailRegistryForms.MailInPropsForm.FormSettings2
            ' The read-only flag is set before ShowDialog so the incoming form loads locked.
            mailInForm._formSettings.AddFlag(MailRegistryForms.MailInPropsForm.FormMode.ReadOnlyForm)
            mailInForm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Imports the selected EVRONO package, only for request type 3 and only when FileCheck accepts
    ''' the file; errors are logged.
    ''' </summary>
    Private Sub btnEVRONO_Click(sender As Object, e As EventArgs) Handles btnEVRONO.Click
        Dim item As ItemListFile

        If Not lstItems.SelectedItem Is Nothing Then
            item = CType(lstItems.SelectedItem, ItemListFile)
            If (CInt(comboTypeRequest.SelectedValue) = 3) Then
                Try
                    If valvinia.[mod].evrono.[Module].FileCheck(item.FullFilePath) Then
                        ' The import receives the connection string, this form and the procedure
                        ' id.
                        valvinia.[mod].evrono.binded.[Module].ImportPackage(item.FullFilePath, False, DB.g_Connection.ConnectionString, Me, mg_ManProcId)
                    End If
                Catch ex As System.Exception
                    log.Error("Ошибка формы модуля evrono: {0}", ex)
                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Registers a postage expense or opens the existing one. A successful edit stores the
    ''' transaction id in the row in memory and marks it for btnCancelClick.
    ''' </summary>
    Private Sub OpenPostTransaction(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPostTransaction.LinkClicked
        Dim transactionId As Guid
        Dim tmpAccountDs As AccountDS
        Dim registerAccountTransaction As GARTARO.Data.CS.AccountTransaction.Models.AccountTransactionModel

        ' ProPlus users need the Create right; any failure during the check counts as no right.
        Try
            If OBVEVO.Common.Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, mcol_Project, AppCommands.CommonEmployer.Create) Then
                Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        transactionId = Guid.Empty
        tmpAccountDs = Nothing

        ' With no transaction, a new expense document is prebuilt from the row; otherwise the
        ' existing expense is edited by id.
        If mo_MailOutRow.Istransaction_idNull OrElse mo_MailOutRow.transaction_id = Guid.Empty Then
            tmpAccountDs = ManagerProcedureForms.AccountTransactionHelper.BuildPostageOutDocument(mo_MailOutRow)
        Else
            transactionId = mo_MailOutRow.transaction_id
        End If


        ' The helper returns Nothing when nothing was saved, and the row is then left alone.
        registerAccountTransaction = ManagerProcedureForms.AccountTransactionHelper.EditAccountTransaction(ManProcRow.manproc_id, tmpAccountDs, transactionId, Nothing, Nothing, Nothing, False, True, Nothing, Me)

        ' The first transaction row of the result supplies the id; the row is written to the
        ' database only when OK is pressed.
        If Not registerAccountTransaction Is Nothing Then
            mo_MailOutRow.transaction_id = registerAccountTransaction.AccDS.AccountTransaction(0).transaction_id
            FillRussianPostTab()
            ' Lets Cancel offer to delete the expense just registered.
            isNeedNullTransactionId = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the tracking page for the typed track number, which may differ from the stored one,
    ''' and records the click as an analytics action.
    ''' </summary>
    Private Sub OpenPostSite(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkOpenPostWebsite.LinkClicked
        If (Me.txtPostTrackNumber.Text <> String.Empty) Then
            System.Diagnostics.Process.Start(String.Format(Settings.Instance.RussianPostLink & "tracking#{0}", Me.txtPostTrackNumber.Text))
            GoogleAnalytics.Instance().SendAction("TrackingRussianPostShipment", "Click")
        End If
    End Sub

    ''' <summary>
    ''' Disposes the API tab explicitly when the form closes; a failure is logged and ignored.
    ''' </summary>
    Private Sub MailOutPropsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Not apiTabContent.IsDisposed Then
            Try
                apiTabContent.Dispose()
            Catch ex As Exception
                log.Error("Неудалось освободить вкладку АПИ почты России", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mutable bit-flag holder that openers set before showing the form.
    ''' </summary>
    Public Class FormSettings2
        Private m_FormSettingFlags As FormFlags

        Public Property FormSettingFlags As FormFlags
            Get
                Return m_FormSettingFlags
            End Get
            Set(value As FormFlags)
                m_FormSettingFlags = value
            End Set
        End Property

        ''' <summary>
        ''' True only when no flag is set.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return FormSettingFlags = FormFlags.None
            End Get
        End Property

        ''' <summary>
        ''' Bitwise OR adds a flag without touching others: None plus ReadOnlyForm gives 1.
        ''' </summary>
        Public Sub AddFlag(ByVal flag As FormFlags)
            FormSettingFlags = FormSettingFlags Or flag
        End Sub

        ''' <summary>
        ''' And Not clears just that flag: 1 with ReadOnlyForm removed gives 0.
        ''' </summary>
        Public Sub RemoveFlag(ByVal flag As FormFlags)
            FormSettingFlags = FormSettingFlags And Not flag
        End Sub
    End Class

    ''' <summary>
    ''' Flags enum; each value is a separate bit so values can be combined.
    ''' </summary>
    <Flags()>
    Public Enum FormFlags As Integer
        None = 0
        ReadOnlyForm = 1
    End Enum
End Class
End Namespace
