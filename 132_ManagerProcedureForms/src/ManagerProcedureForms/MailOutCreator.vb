' Creates outgoing-mail records for one manager procedure and then shows them in the mail-out
' grid. CreateRecipientMailOuts turns recipient models into one record each. It assigns mail
' numbers, derives the request type, response deadline and physical-person flag, and passes them
' to CreateMailOutRecord, which decides whether and how the record appears in the report and saves
' it. AddMailOutRecord and CreateMailOutRecords copy prepared MailOutInfo values instead,
' serializing person lists and moving attached files into the record's folder. Each saved record
' is written to the activity log, and when the view is updated the controller switches to the
' mail-out section, refreshes and selects the new rows by mail number.
Imports App.Tuples
Imports App.Analytics.Requests
Imports Approvals
Imports GARTARO.PacketRequest.Factory
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
''' <summary>
''' An instance is bound to one manager procedure through _manProcId. That id is written into every
''' created row as manproc_id and is also used for the mail number sequence, the case folder and the
''' log entries.
''' </summary>
Public Class MailOutCreator
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailOutCreator))
    Private ReadOnly _owner As Form
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' Reloaded at the start of each CreateRecipientMailOuts call with contacts of the Tax contact
    ''' type. CheckIsPhysicalContact tests recipient contact ids against this set.
    ''' </summary>
    Private _officialContacts As ContactDS

    ''' <summary>
    ''' Casts the controller singleton to MainController on every read, so the cast throws if
    ''' another controller type is active.
    ''' </summary>
    Private ReadOnly Property CurrentState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(owner As Form, manProcId As Guid)

        Me._owner = owner
        Me._manProcId = manProcId
    End Sub

    ''' <summary>
    ''' Серилизация массива получателей с последующим добавлением в таблицу исходящих
    ''' </summary>
    Public Sub CreateRecipientMailOuts(recipients As RecipientsModel(), Optional isPacket As Boolean = False, Optional hasMailNumber As Boolean = False, Optional documentName As String = "", Optional recipientKind As PartyKind = PartyKind.Debtor, Optional reportOption As RequestDescriptionBuilder.SpouseRelation = RequestDescriptionBuilder.SpouseRelation.None, Optional mailNumber As String = Nothing, Optional documentId As Guid = Nothing)
        Try
            ' Loads the procedure, its debtor and the request settings access object once, before
            ' the loop, so every recipient shares them.
            _officialContacts = ContactBO.GetByTypeId(DBCommon.GetGuid(DBCommon.ContactType.Tax))
            Dim manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            Dim index_mail_number As String = manProcRow.mask_mail_out
            Dim deptorrow = DeptorBO.GetById(manProcRow.deptor_id).Deptor(0)
            ' Holds one slot per recipient. A recipient whose field filling throws leaves its slot
            ' unset, so later consumers can see Nothing entries at the end of the array.
            Dim mailNumbers As String() = New String(recipients.Length - 1) {}
            Dim requestSettingsDao = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(DB.g_Connection)
            Dim mailnumber_str As String
            ' With hasMailNumber the caller's number is used as given. Otherwise the next number
            ' in the procedure's sequence is fetched once, here, for the whole call.
            If hasMailNumber Then mailnumber_str = CType(mailNumber, String) Else mailnumber_str = MailOutBO.GetNextMailNumber(_manProcId)
            Dim mailNumberIndex = 0
            For Each recipient As RecipientsModel In recipients
                Dim recipientName As String = String.Empty
                Dim recipientAddress As String = String.Empty
                Dim currentMailNumber As String = String.Empty
                Dim recipientTitle As String = String.Empty
                Dim resultDocumentName As String = String.Empty
                Dim responseWaitingDate As Date = Nothing
                Dim counterparty_is_person As Boolean = False
                Dim request_direct_type As Integer
                ' The lowercased title picks the request type. A title that matches no case leaves
                ' request_direct_type at its default 0, and the settings lookup then runs with
                ' type 0.
                Me.GetRequestType(recipient.Title.ToLower, request_direct_type)
                Dim requestsettingrow = requestSettingsDao.GetByRequestType(CShort(request_direct_type))
                ' For a non-packet recipient titled exactly "Должник", the debtor row decides the
                ' physical-person flag. Every other recipient is checked against the Tax contacts.
                If (isPacket = False AndAlso recipient.Title = "Должник") Then
                    counterparty_is_person = DeptorBO.IsPhysical(deptorrow)
                Else
                    Me.CheckIsPhysicalContact(_officialContacts, recipient.Contact_id, counterparty_is_person)
                End If
                ' In a non-packet call every recipient receives the same mailnumber_str, so all
                ' their rows share one number. In a packet call the number is cleared, so
                ' FillRecipientFields fetches a fresh number for each recipient.
                recipient.MailOutNumber = CStr(IIf(isPacket, Nothing, mailnumber_str))
                ' The inner Try isolates recipients: a failure is logged and the loop moves on, so
                ' the other recipients still get records.
                Try
                    Me.FillRecipientFields(recipient, requestsettingrow, recipientName, recipientAddress, currentMailNumber, isPacket, documentName, recipientTitle, resultDocumentName, responseWaitingDate)
                    mailNumbers(mailNumberIndex) = currentMailNumber
                    ' The index advances only after FillRecipientFields succeeds. If
                    ' CreateMailOutRecord then throws, the number stays in the array even though
                    ' no row was saved.
                    mailNumberIndex += 1
                    Me.CreateMailOutRecord(recipientName, recipientAddress, recipientTitle, Date.Now, currentMailNumber, manProcRow.procedure_id, deptorrow.sex, isPacket, hasMailNumber, resultDocumentName, recipientKind, responseWaitingDate, counterparty_is_person, documentId, reportOption)
                Catch ex As Exception
                    If isPacket = True Then
                        _log.Error("Ошибка при получении данных при создании исходящего из пакетной генерации", ex)
                    Else
                        _log.Error("Ошибка при получении данных при создании исходящего из формы получателей", ex)
                    End If
                End Try
            Next
            Dim maskConverter As New MailNumberMaskHelper
            ' Passes the collected numbers together with the procedure's mask_mail_out to the mask
            ' helper. This happens after the loop, so all of this call's numbers are handled in
            ' one call.
            maskConverter.DoConvertMailNumberToLong(mailNumbers, index_mail_number)
            Dim manproc_id As Guid = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            ' If the workspace currently shows another procedure, that procedure is selected first
            ' so that the refresh and row selection below act on this procedure's mail list.
            If _manProcId <> manproc_id Then CType(AMABaseController.Instance, MainController).SelectManagerProcedure(manProcRow.manager_id, manProcRow.deptor_id, manProcRow.procedure_id, Nothing)
            ' The order matters: open the mail section, then the mail-out subsection, record it as
            ' current, and refresh. Only then does the grid contain the new rows to select.
            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            CurrentState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")
            ' A packet call selects every collected number. A non-packet call selects only the
            ' first number; because all rows share that number, SelectMailRow still highlights all
            ' of them.
            If isPacket Then Me.SelectMailRows(mailNumbers) Else If mailNumbers.Length > 0 Then Me.SelectMailRow(mailNumbers(0))
        Catch ex As Exception
            ' Any failure outside the per-recipient block, such as loading the procedure or
            ' refreshing the view, is rethrown wrapped, with a message that depends on isPacket.
            If isPacket = True Then Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", ex) Else Throw New Exception("Ошибка при добавлении записей об исходящих при печати для нескольких получателях", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only ever sets the flag to True, when contactId parses as a Guid found among the given
    ''' contacts. An empty id, an unmatched id or a parse error leaves the caller's value unchanged;
    ''' a parse error is also logged.
    ''' </summary>
    Private Sub CheckIsPhysicalContact(contacts As ContactDS, contactId As String, ByRef isPhysicalPerson As Boolean)
        Try
            If Not String.IsNullOrEmpty(contactId) Then
                Dim contactGuid As New Guid(contactId)
                If contacts.Contact.Where(Function(currRow) currRow.contact_id = contactGuid).Count() > 0 Then isPhysicalPerson = True
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при проверке, является ли контрагент физ. лицом", ex)
        End Try
    End Sub
    ''' <summary>
    '''  Устанавливаются значения полей ФИО, факс, адрес
    ''' </summary>
    Private Sub FillRecipientFields(recipient As RecipientsModel, ByVal requestSetting As RequestSetting, ByRef recipientName As String, ByRef recipientAddress As String, ByRef mailNumber As String, ByVal isPacket As Boolean, ByVal documentNameOverride As String, ByRef recipientTitle As String, ByRef documentName As String, ByRef responseWaitingDate As Date)

        ' Names longer than 145 characters are replaced by the short name, but only if that short
        ' name exists and itself fits in 145 characters. Otherwise the long name is kept as is.
        recipientName = recipient.SenderName
        If recipientName.Length > 145 AndAlso Not String.IsNullOrEmpty(recipient.ShortSenderName) AndAlso recipient.ShortSenderName.Length <= 145 Then
            recipientName = recipient.ShortSenderName
        End If

        recipientAddress = recipient.Address

        ' A number preset on the recipient is reused. A null or empty one, as in packet calls,
        ' draws the next number from the procedure's sequence.
        If recipient.MailOutNumber <> Nothing Then mailNumber = recipient.MailOutNumber Else mailNumber = MailOutBO.GetNextMailNumber(_manProcId)

        ' The title is passed on only for packet calls. For other calls it stays empty, so
        ' CreateMailOutRecord finds no request type from the title.
        recipientTitle = CType(IIf(isPacket, recipient.Title, String.Empty), String)

        ' A non-empty documentNameOverride wins for every recipient; otherwise each recipient's
        ' own RequestTitle is used.
        documentName = CType(IIf(documentNameOverride <> "", documentNameOverride, recipient.RequestTitle), String)

        ' Without a setting or with zero calendar days the date stays Date.MinValue, which
        ' CreateMailOutRecord stores as null. For example, 30 days gives the current moment plus
        ' 30 days, including the time of day.
        If requestSetting IsNot Nothing AndAlso requestSetting.CalendarDays > 0 Then
            responseWaitingDate = Now.AddDays(requestSetting.CalendarDays)
        End If
    End Sub

    Private Sub CreateMailOutRecord(recipientName As String, recipientAddress As String, recipientTitle As String, sendDate As Date, mailNumber As String, procedureId As Guid, debtorSex As Boolean, isPacket As Boolean, hasMailNumber As Boolean, documentName As String, recipientKind As PartyKind, responseWaitingDate As Date, Optional isPhysicalPerson As Boolean = False, Optional documentId As Guid = Nothing, Optional reportOption As RequestDescriptionBuilder.SpouseRelation = RequestDescriptionBuilder.SpouseRelation.None)
        ' Documents whose id, converted by Util.ConvertGuidToLong, is in this list never appear in
        ' the report in the non-packet branch below.
        Dim excludedDocumentIds As Long() = {10130, 10244, 10067, 284, 373}
        ' IIf evaluates both arguments and returns Object, so the result is cast back to Guid.
        Dim documentIdValue As Object = IIf(IsNothing(documentId), New Guid, documentId)
        documentId = CType(documentIdValue, Guid)
        Dim mailOutData = New MailOutDS
        Dim mailoutrow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutData)
        DBCommon.SetDbValue(mailoutrow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)
        ' Only the calendar date of sendDate is stored; the time of day is dropped.
        DBCommon.SetDbValue(mailoutrow, "send_date", Util.GetDate(sendDate.Date), DBCommon.DBTypeEnum.DateTime)

        ' Date.MinValue is the marker for "no deadline" and becomes a database null.
        If responseWaitingDate <> Date.MinValue Then
            DBCommon.SetDbValue(mailoutrow, "response_waiting_date", Util.GetDate(responseWaitingDate), DBCommon.DBTypeEnum.DateTime)
        Else : DBCommon.SetDbValue(mailoutrow, "response_waiting_date", Nothing, DBCommon.DBTypeEnum.DateTime)
        End If

        DBCommon.SetDbValue(mailoutrow, "mail_number", mailNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "sender", recipientName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "sender_address", recipientAddress, DBCommon.DBTypeEnum.String)

        Dim strMailRegistryTypeEnvelope = Settings.Instance.AMailRegistryTypeEnvelope
        If (Not String.IsNullOrEmpty(strMailRegistryTypeEnvelope)) Then
            DBCommon.SetDbValue(mailoutrow, "type_envelope", strMailRegistryTypeEnvelope, DBCommon.DBTypeEnum.String)
        End If

        Dim typerequest = 0
        ' Looks the type up again from recipientTitle. In non-packet calls that title is empty, so
        ' type_request stays 0 unless the petition rule further down overrides it.
        Me.GetRequestType(recipientTitle, typerequest)

        DBCommon.SetDbValue(mailoutrow, "type_request", typerequest, DBCommon.DBTypeEnum.Number)
        ' Report rules: a packet row is included unless IsExcludedFromReport says otherwise. A row
        ' with a caller-supplied number is never included. Other rows are excluded when the name
        ' contains "Ходатайство" or the document id is in the list, and included otherwise.
        If isPacket Then
            If Not Me.IsExcludedFromReport(typerequest, recipientTitle, recipientKind) Then
                DBCommon.SetDbValue(mailoutrow, "include_report", "True", DBCommon.DBTypeEnum.Boolean)
                Dim phraseBuilder As New RequestDescriptionBuilder(procedureId, procedureId)
                ' The packet text uses the caller's spouse relation and always passes False for
                ' the physical-person flag.
                Dim _reportstring = phraseBuilder.BuildRequestText(CType(typerequest, DBCommon.RequestTypeEnum), recipientName, documentName, reportOption, debtorSex, False)
                DBCommon.SetDbValue(mailoutrow, "report_string", _reportstring, DBCommon.DBTypeEnum.String)
            Else
                DBCommon.SetDbValue(mailoutrow, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
            End If
        ElseIf hasMailNumber Then
            DBCommon.SetDbValue(mailoutrow, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
        ElseIf documentName.Contains("Ходатайство") OrElse excludedDocumentIds.Contains(Util.ConvertGuidToLong(CType(documentId, Guid))) Then
            DBCommon.SetDbValue(mailoutrow, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
        Else
            Dim phraseBuilder As New RequestDescriptionBuilder(procedureId, procedureId)
            DBCommon.SetDbValue(mailoutrow, "include_report", "True", DBCommon.DBTypeEnum.Boolean)
            ' The non-packet text always uses SpouseRelation.None but passes the computed
            ' physical-person flag.
            Dim report_string = phraseBuilder.BuildRequestText(CType(typerequest, DBCommon.RequestTypeEnum), recipientName, documentName, RequestDescriptionBuilder.SpouseRelation.None, debtorSex, isPhysicalPerson)
            DBCommon.SetDbValue(mailoutrow, "report_string", report_string, DBCommon.DBTypeEnum.String)
        End If
        DBCommon.SetDbValue(mailoutrow, "document_name", documentName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "measure_report_type", reportOption, DBCommon.DBTypeEnum.Number)

        ' This runs after include_report has been decided. A document name starting with
        ' "ходатайство" in any letter case is retyped as a court petition, while the report flag
        ' set above is kept.
        Dim regex As New Text.RegularExpressions.Regex("^ходатайство", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If regex.IsMatch(mailoutrow.document_name) Then
            DBCommon.SetDbValue(mailoutrow, "type_request", CInt(OBVEVO.Domain.PacketRequest.RequestTypeEnum.PetitionToCourt).ToString, DBCommon.DBTypeEnum.Number)
        End If

        mailOutData.MailOut.AddMailOutRow(mailoutrow)
        ' Each recipient gets its own dataset and its own save, so rows saved earlier in the loop
        ' stay saved even if a later one fails.
        MailOutBO.Create(mailOutData)
        LogCreatedRecord(mailoutrow)
    End Sub
    ''' <summary>
    ''' Collects all rows in one shared dataset, saves them with a single Create call and logs them
    ''' in one batch. Only then does it refresh the view and select every given mail number.
    ''' </summary>
    Public Sub CreateMailOutRecords(mailOuts As MailOutInfo(), Optional updateView As Boolean = True)

        Dim mailOutData = New MailOutDS
        Dim mailoutrow = MailOutBO.NewMailOutRow(mailOutData)
        DBCommon.SetDbValue(mailoutrow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.String)

        For Each i As MailOutInfo In mailOuts
            ' Because the shared dataset is passed in, AddMailOutRecord only adds the row and
            ' neither saves, logs nor refreshes.
            Me.AddMailOutRecord(i, mailOutData, updateView)
        Next

        MailOutBO.Create(mailOutData)
        Me.LogCreatedRecords(mailOutData)

        If updateView Then
            Dim baseController = CType(AMABaseController.Instance, MainController)
            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            CurrentState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")
            Me.SelectMailRows(mailOuts.Select(Function(mailOut) mailOut.MailNumber).ToArray())
        End If
    End Sub

    ''' <summary>
    ''' Works alone or as part of a batch. When mailOutData is Nothing, the method creates, saves,
    ''' logs and optionally displays its own dataset. When a dataset is given, it only appends the
    ''' row and leaves the rest to the caller.
    ''' </summary>
    Public Sub AddMailOutRecord(mailOut As MailOutInfo, Optional mailOutData As MailOutDS = Nothing, Optional updateView As Boolean = True)
        Dim isOwnDataSet = False
        If mailOutData Is Nothing Then
            isOwnDataSet = True
            mailOutData = New MailOutDS
        End If
        Dim mailoutrow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutData)
        DBCommon.SetDbValue(mailoutrow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)
        ' send_date is set only when SendDate compares greater than Nothing; otherwise the new
        ' row's default value remains.
        If mailOut.SendDate > Nothing Then DBCommon.SetDbValue(mailoutrow, "send_date", Util.GetDate(mailOut.SendDate), DBCommon.DBTypeEnum.DateTime)
        DBCommon.SetDbValue(mailoutrow, "mail_number", mailOut.MailNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "sender", mailOut.RecipientName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "sender_address", mailOut.RecipientAddress, DBCommon.DBTypeEnum.String)

        Dim strMailRegistryTypeEnvelope = Settings.Instance.AMailRegistryTypeEnvelope
        If (Not String.IsNullOrEmpty(strMailRegistryTypeEnvelope)) Then
            DBCommon.SetDbValue(mailoutrow, "type_envelope", strMailRegistryTypeEnvelope, DBCommon.DBTypeEnum.String)
        End If

        ' Unlike CreateMailOutRecord, the request type, report flag, report text and measure type
        ' are copied as prepared by the caller, with no title lookup or petition rule.
        DBCommon.SetDbValue(mailoutrow, "type_request", CType(mailOut.RequestType, String), DBCommon.DBTypeEnum.Number)
        DBCommon.SetDbValue(mailoutrow, "include_report", mailOut.IncludeReport.ToString, DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(mailoutrow, "report_string", mailOut.ReportString, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "document_name", mailOut.DocumentName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(mailoutrow, "measure_report_type", CType(mailOut.MeasureReportType, String), DBCommon.DBTypeEnum.Number)
        ' A missing deadline is stored as a database null.
        If mailOut.ResponseWaitingDate <> Nothing Then
            DBCommon.SetDbValue(mailoutrow, "response_waiting_date", Util.GetDate(CType(mailOut.ResponseWaitingDate, Date)), DBCommon.DBTypeEnum.DateTime)
        Else
            DBCommon.SetDbValue(mailoutrow, "response_waiting_date", Nothing, DBCommon.DBTypeEnum.DateTime)
        End If


        If mailOut.PacketRequestPersons IsNot Nothing Then
            Dim jsonSerializerSettings As New Newtonsoft.Json.JsonSerializerSettings
            ' TypeNameHandling.All writes .NET type names into the JSON, so the person list can
            ' later be deserialized back into its concrete types.
            jsonSerializerSettings.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.All
            Dim personList_json As String = Newtonsoft.Json.JsonConvert.SerializeObject(mailOut.PacketRequestPersons, jsonSerializerSettings)
            DBCommon.SetDbValue(mailoutrow, "personList_json", personList_json, DBCommon.DBTypeEnum.String)
        End If

        If mailOut.AttachedFiles IsNot Nothing Then
            Dim hasPinnedFile = False
            ' Paths that do not exist are skipped without error. Existing files are moved, not
            ' copied, so they disappear from their source location.
            For Each attachedFilePath In mailOut.AttachedFiles
                If System.IO.File.Exists(attachedFilePath) Then
                    ' The folder is keyed by procedure, this row's mail_id and the outgoing-mail
                    ' type, so the row must already come from NewMailOutRow at this point.
                    Dim mailFolder = Global.App.Interop.CorrespondenceFolders.GetOrCreateCaseFolder(_manProcId, mailoutrow.mail_id, DBCommon.MailTypeEnum.MailOut, True)
                    Dim fileName = System.IO.Path.GetFileName(attachedFilePath)
                    ' On a name clash, the date and time are appended before the extension, with
                    ' colons in the time turned into dots because file names cannot contain
                    ' colons; for example "scan.pdf" becomes "scan_<date>_<time>.pdf".
                    If System.IO.File.Exists(System.IO.Path.Combine(mailFolder, fileName)) Then fileName = System.IO.Path.GetFileNameWithoutExtension(fileName) & "_" & Date.Now.ToShortDateString & "_" & Date.Now.ToLongTimeString.Replace(":", ".") & System.IO.Path.GetExtension(fileName)
                    System.IO.File.Move(attachedFilePath, System.IO.Path.Combine(mailFolder, fileName))
                    hasPinnedFile = True
                End If
            Next
            ' The flag is set only if at least one file was actually moved.
            If hasPinnedFile Then DBCommon.SetDbValue(mailoutrow, "has_pinned_file", CType(True, String), DBCommon.DBTypeEnum.Boolean)
        End If

        ' The RPSS fields are written together, and only when an RPSS id is present.
        If Not String.IsNullOrEmpty(mailOut.RpssId) Then
            DBCommon.SetDbValue(mailoutrow, "rpss_id", mailOut.RpssId, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailoutrow, "rpss_status", CType(mailOut.RpssStatus, String), DBCommon.DBTypeEnum.Number)
            mailoutrow.rpss_created = mailOut.RpssCreateDate
        End If

        mailOutData.MailOut.AddMailOutRow(mailoutrow)
        If isOwnDataSet Then
            MailOutBO.Create(mailOutData)
            LogCreatedRecord(mailoutrow)
            ' updateView applies only on this standalone path; in a batch, CreateMailOutRecords
            ' decides on the refresh.
            If updateView Then
                Dim baseController = CType(AMABaseController.Instance, MainController)
                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")
                CurrentState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")
                Me.SelectMailRow(mailOut.MailNumber)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True if any one of three tests matches: the request type is one of six listed types,
    ''' the title equals one of five exact strings (case-sensitive), or the party kind is
    ''' Subsidiary, CreditorsNotification or Bank.
    ''' </summary>
    Private Function IsExcludedFromReport(requestType As Integer, recipientTitle As String, kind As Integer) As Boolean
        Return If(requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.SocialInsurance OrElse requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.PensionFund OrElse requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Bailiffs OrElse requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.RegistryOffice OrElse requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.CKKI OrElse requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.SFR OrElse recipientTitle.Equals("ЕГРЮЛ") OrElse recipientTitle.Equals("Коммерсант") OrElse recipientTitle.Equals("УВМ") OrElse recipientTitle.Equals("АО ""НСИС""") OrElse recipientTitle.Equals("БКИ") OrElse kind = PartyKind.Subsidiary OrElse kind = PartyKind.CreditorsNotification OrElse kind = PartyKind.Bank, True, False)
    End Function
    ''' <summary>
    ''' Matching is case-insensitive because the title is lowercased. An unmatched title leaves
    ''' requestType unchanged, so the caller's initial value acts as the default. The "ифнс" case
    ''' takes its value from DBCommon.RequestTypeEnum; all other cases use the PacketRequest enum.
    ''' </summary>
    Private Sub GetRequestType(recipientTitle As String, ByRef requestType As Integer)
        Select Case recipientTitle.ToLower
            Case "ифнс"
                requestType = DBCommon.RequestTypeEnum.ИФНС
            Case "гибдд"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport
            Case "фсс"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.SocialInsurance
            Case "пенсионный фонд"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.PensionFund
            Case "ссп"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Bailiffs
            Case "руководителю"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Director
            Case "должнику"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor
            Case "росреестр"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.RealEstate
            Case "гимс"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.GIMS
            Case "гостехнадзор"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Gostekhnadzor
            Case "росимущество"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Rosimushchestvo
            Case "егрн"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.EGRN
            Case "загс"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.RegistryOffice
            Case "бти"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.BTI
            Case "роспатент"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Rospatent
            Case "ростехнадзор"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Rostechnadzor
            Case "ломбард"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Pawnshop
            Case "службу занятости"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.EmploymentService
            Case "администрацию"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Administration
            Case "работодателю"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Employer
            Case "депозитарию"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Depositary
            Case "регистратору ценных бумаг"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.SecuritiesRegistrar
            Case "бки"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.BKI
            Case "увм"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.UVM
            Case "ао ""нсис"""
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.NSIS
            Case "росгвардию"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Regardie
            Case "росавиацию"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Aviation
            Case "банк"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.BankRequest
            Case "цкки через бки"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.CKKI
            Case "сфр"
                requestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.SFR
        End Select
    End Sub

    ''' <summary>
    ''' Clears the selection and then selects every grid row whose "_mail_no" cell text equals
    ''' mailNumber, so rows that share one number are all highlighted.
    ''' </summary>
    Private Sub SelectMailRow(mailNumber As String)
        Dim xg = CurrentState.ContentView.ContentViewState.GridControl.Grid
        xg.SelectedRows.Clear()
        For Each rowDb1 In xg.DataRows.Cast(Of Xceed.Grid.DataRow)()
            If rowDb1 IsNot Nothing AndAlso ((CType(rowDb1, Xceed.Grid.CellRow)).Cells("_mail_no").Value).ToString = mailNumber Then
                xg.SelectedRows.Add(rowDb1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the selection once, then adds the rows matching each number in turn, so the final
    ''' selection is the union of all numbers' matches.
    ''' </summary>
    Private Sub SelectMailRows(mailNumbers As String())
        Dim xg = CurrentState.ContentView.ContentViewState.GridControl.Grid
        xg.SelectedRows.Clear()
        For Each mailNumber In mailNumbers
            For Each rowDb As Xceed.Grid.DataRow In xg.DataRows.Cast(Of Xceed.Grid.DataRow)().Where(Function(row) (DirectCast(row, Xceed.Grid.CellRow)).Cells("_mail_no").Value.ToString = mailNumber)
                If rowDb IsNot Nothing Then
                    xg.SelectedRows.Add(rowDb)
                End If
            Next
        Next
    End Sub

    Public Function BuildMailOutDescription(row As MailOutDS.MailOutRow) As String
        Dim log = String.Empty
        log &= "Номер исх. " & row.mail_number
        log &= ", " & row.document_name
        log &= ", получатель " & row.sender

        If Not row.Issend_dateNull Then log &= ", дата отправки " & row.send_date.ToShortDateString
        If row.include_report Then
            log &= ", установлен признак отображения в отчёте"
            log &= ", формулировка для отчёта: """ & row.report_string & """"
        End If
        Return log
    End Function


    ''' <summary>
    ''' Creates one log entry for the saved row and writes it to the database at once, tagged with
    ''' the current user and this procedure.
    ''' </summary>
    Private Sub LogCreatedRecord(row As MailOutDS.MailOutRow)
        Dim ll As New LogsController
        ll.AddLogsToRow(row, "Создана запись ", BuildMailOutDescription(row), WorkspaceState.CurrentUser.Id, _manProcId)
        ll.SaveLogsToDB()
    End Sub
    ''' <summary>
    ''' Queues one entry per row in the dataset and writes them all with a single save.
    ''' </summary>
    Private Sub LogCreatedRecords(mailOutData As MailOutDS)
        Dim ll As New LogsController
        For Each row As MailOutDS.MailOutRow In mailOutData.MailOut
            ll.AddLogsToRow(row, "Создана запись ", Me.BuildMailOutDescription(row), WorkspaceState.CurrentUser.Id, _manProcId)
        Next
        ll.SaveLogsToDB()
    End Sub

End Class

End Namespace
