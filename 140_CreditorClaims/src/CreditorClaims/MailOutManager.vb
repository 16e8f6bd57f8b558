' Turns recipient lists, or already prepared MailOutInfo objects, into outgoing-mail rows for one
' manager procedure. It saves them through MailOutBO, writes an audit log entry per row, then
' moves the main window to the mail-out section and highlights the new rows. CreateMailOuts is the
' recipient path: for each recipient it works out a mail number, a request type, a person flag and
' a response deadline, and CreateMailOutNew builds and saves one row. SaveMailOutInfos lets
' SaveMailOutInfo fill one shared dataset and saves it once. Grid selection must come after the
' Refresh command, because it searches the rows currently shown by their _mail_no cell.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.UIBase
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports GARTARO.PacketRequest.Data.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports App.Tuples
Imports App.Tuples.RequestDescriptionBuilder

Namespace CreditorClaims
Public Class MailOutManager

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(MailOutManager))

    Private ReadOnly _ownerForm As Form
    ''' <summary>
    ''' Procedure key written into the manproc_id column of every row this class creates, and passed
    ''' to every log entry and mail-number request.
    ''' </summary>
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' Person-type contacts, reloaded at the start of each CreateMailOuts call and read by
    ''' AMA_GetDateForAOCNew to decide whether a recipient is a natural person.
    ''' </summary>
    Private _physicalContacts As ContactDS

    ''' <summary>
    ''' Casts the shared controller to MainController on every access, so it assumes that controller
    ''' is the active instance.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(ownerForm As Form, manProcId As Guid)
        _ownerForm = ownerForm
        _manProcId = manProcId
    End Sub

    ''' <summary>
    ''' Создаёт записи об исходящих
    ''' </summary>
    Public Sub CreateMailOuts(recipients() As RecipientsModel,
              Optional isPacket As Boolean = False, Optional useExternalNumber As Boolean = False,
              Optional documentTitle As String = "", Optional recipientKind As PartyKind = PartyKind.Debtor,
              Optional spouseState As SpouseRelation = SpouseRelation.None, Optional externalMailNumber As String = Nothing,
              Optional templateId As Guid = Nothing)

        ' Each recipient is handled in its own inner Try, so one failing recipient is logged and
        ' skipped while the rest are still saved. Any failure outside that inner block is
        ' rethrown, wrapped with a message that depends on isPacket. requestType is declared once,
        ' outside the loop, and is not reset per recipient.
        Dim requestType As Integer = 0
        Try
            _physicalContacts = ContactBO.GetByTypeId(DBCommon.GetGuid(DBCommon.ContactType.Person), Guid.Empty)
            Dim procRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            Dim mask As String = procRow.mask_mail_out
            Dim Deptor As DeptorDS.DeptorRow = DeptorBO.GetById(procRow.deptor_id).Deptor(0)
            ' Sized to the recipient count. For an empty recipients array this is Length 0, which
            ' the selection step at the end checks for.
            Dim MailNumbers(recipients.Length - 1) As String
            Dim Manager As IRequestSettingsDAO(Of RequestSetting) = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(DB.g_Connection)
            Dim ProcID As Guid, MailOutputNumber As String
            Dim isPhysical As Boolean = False
            Dim ValidDate As Date = Nothing
            Dim senderName As String = String.Empty, senderAddress As String = Nothing, RecipientMailNumber As String = String.Empty, RecipientTitle As String = String.Empty, DocumentName As String = String.Empty

            ' The external number is used as given. Otherwise one number is fetched here and,
            ' outside packet mode, every recipient shares it.
            If useExternalNumber = True Then
                MailOutputNumber = externalMailNumber
            Else
                MailOutputNumber = MailOutBO.GetNextMailNumber(_manProcId, Nothing)
            End If
            Dim counter As Integer = 0
            For Each recipient As RecipientsModel In recipients
                senderName = String.Empty
                senderAddress = String.Empty
                RecipientMailNumber = String.Empty
                RecipientTitle = String.Empty
                DocumentName = String.Empty
                ValidDate = DateTime.MinValue
                isPhysical = False

                ' A title with no match leaves requestType unchanged, so it keeps the previous
                ' recipient's value (0 for the first recipient).
                ManagerCommandToRequestType(recipient.Title.ToLower(), requestType)

                ' May return Nothing. FillFromEntity then leaves ValidDate at DateTime.MinValue.
                Dim requestSetting As RequestSetting = Manager.GetByRequestType(CShort(requestType))
                ' Only an exact "Должник" title outside packet mode takes the person flag from the
                ' debtor record. Every other recipient is looked up among the cached person
                ' contacts.
                If isPacket = False AndAlso recipient.Title = "Должник" Then
                    isPhysical = DeptorBO.IsPhysical(Deptor)
                Else
                    AMA_GetDateForAOCNew(_physicalContacts, recipient.Contact_id, isPhysical)
                End If
                'Проставляем номер
                recipient.MailOutNumber = IIf(isPacket, Nothing, MailOutputNumber)
                Try
                    FillFromEntity(recipient, requestSetting, senderName, senderAddress, RecipientMailNumber, isPacket, documentTitle, RecipientTitle,
                                   DocumentName, ValidDate)
                    ' counter only advances on success, so successful numbers fill the front of
                    ' MailNumbers and unused slots stay Nothing.
                    MailNumbers(counter) = RecipientMailNumber
                    counter += 1
                    CreateMailOutNew(senderName, senderAddress, RecipientTitle, DateTime.Now, RecipientMailNumber, procRow.procedure_id, Deptor.sex, isPacket, useExternalNumber, DocumentName,
                                     recipientKind, ValidDate, isPhysical, templateId, spouseState)
                Catch EX As Exception
                    If isPacket = True Then
                        _log.Error("Ошибка при получении данных при создании исходящего из пакетной генерации", EX)
                    Else
                        _log.Error("Ошибка при получении данных при создании исходящего из формы получателей", EX)
                    End If

                End Try
            Next
            Dim config As New MailNumberMaskHelper
            ' Receives the collected numbers together with the procedure's mask_mail_out.
            config.DoConvertMailNumberToLong(MailNumbers, mask)


            ' If the workspace shows a different procedure, it is switched first, so that the
            ' refreshed mail-out grid contains the rows just created.
            ProcID = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            If _manProcId <> ProcID Then CType(AMABaseController.Instance, MainController).SelectManagerProcedure(procRow.manager_id, procRow.deptor_id, procRow.procedure_id)
            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            AMAState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")
            ' Outside packet mode all recipients share one number, so selecting MailNumbers(0)
            ' highlights every row created in this call.
            If isPacket = True Then
                SelectMailOutRows(MailNumbers)
            Else
                If MailNumbers.Length > 0 Then
                    SelectMailOutRow(MailNumbers(0))
                End If
            End If
        Catch Ex As Exception
            If isPacket = True Then
                Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", Ex)
            Else
                Throw New Exception("Ошибка при добавлении записей об исходящих при печати для нескольких получателях", Ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A contact counts as a natural person when its id appears in the person-type contact set.
    ''' Otherwise isPhysical keeps the False that the caller set. An empty id skips the check. A
    ''' malformed id makes New Guid throw; this is logged here and isPhysical stays unchanged.
    ''' </summary>
    Private Sub AMA_GetDateForAOCNew(contacts As ContactDS, contactId As String, ByRef isPhysical As Boolean)
        Try
            If Not String.IsNullOrEmpty(contactId) Then
                Dim contactGuid = New Guid(contactId)
                If contacts.Contact.Where(Function(h) h.contact_id = contactGuid).Count > 0 Then isPhysical = True
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при проверке, является ли контрагент физ. лицом", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Заполнение переменных полученными данными
    ''' </summary>
    Private Sub FillFromEntity(recipient As RecipientsModel, requestSetting As RequestSetting, ByRef senderName As String,
                               ByRef senderAddress As String, ByRef mailNumber As String, withTitle As Boolean, documentTitle As String,
                               ByRef RecipientTitle As String,
                               ByRef documentName As String,
                               ByRef ValidDate As Date)
        ' Fills the caller's ByRef variables from the recipient model. Sender names longer than
        ' 145 characters are swapped for ShortSenderName only if that is non-empty and at most 145
        ' characters. For example, 200 characters with a short name of 80 uses the short name;
        ' with a short name of 160 the long name is kept.
        senderName = recipient.SenderName
        If senderName.Length > 145 AndAlso Not String.IsNullOrEmpty(recipient.ShortSenderName) AndAlso recipient.ShortSenderName.Length <= 145 Then
            senderName = recipient.ShortSenderName
        End If
        senderAddress = recipient.Address
        ' In VB, comparing a String with Nothing treats Nothing as an empty string, so both an
        ' empty and a missing MailOutNumber fetch a fresh number.
        If recipient.MailOutNumber <> Nothing Then
            mailNumber = recipient.MailOutNumber
        Else
            mailNumber = MailOutBO.GetNextMailNumber(_manProcId, Nothing)
        End If
        ' withTitle receives isPacket, so only packet rows keep the recipient title.
        ' CreateMailOutNew maps that title to a request type, so non-packet rows get an empty
        ' title and type_request 0.
        RecipientTitle = IIf(withTitle, recipient.Title, String.Empty)
        ' A non-empty documentTitle overrides every recipient's own RequestTitle.
        documentName = IIf(documentTitle <> "", documentTitle, recipient.RequestTitle)

        'Здесь заполняем ValidDate
        If requestSetting IsNot Nothing Then
            ' With CalendarDays of 10, the deadline is now plus 10 days. Zero, a negative value or
            ' no setting leaves ValidDate as the caller set it (DateTime.MinValue).
            If requestSetting.CalendarDays > 0 Then
                ValidDate = Now.AddDays(requestSetting.CalendarDays)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds one MailOut row in its own dataset and saves it at once, then logs it. The order
    ''' matters: type_request is set from the title, include_report and report_string depend on the
    ''' mode, and a final document-name check can still overwrite type_request.
    ''' </summary>
    Private Sub CreateMailOutNew(senderName As String, senderAddress As String, recipientTitle As String, sendDate As DateTime, mailNumber As String, procedureId As Guid, sex As Boolean, isPacket As Boolean, useExternalNumber As Boolean, documentName As String, recipientKind As PartyKind, ValidDate As DateTime, Optional isPhysical As Boolean = False, Optional templateId As Guid = Nothing, Optional spouseState As SpouseRelation = SpouseRelation.None)
        Dim num(4) As Long
        num(0) = 10130L
        num(1) = 10244L
        num(2) = 10067L
        num(3) = 284L
        num(4) = 373L

        templateId = IIf(IsNothing(templateId), CType(Nothing, Guid), templateId)
        Dim MailOutRow As MailOutDS.MailOutRow
        Dim TypeOfMO As Integer

        Dim MOutDS As MailOutDS = New MailOutDS
        MailOutRow = MailOutBO.NewMailOutRow(MOutDS)
        DBCommon.SetDbValue(MailOutRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(MailOutRow, "is_list", Boolean.FalseString, DBCommon.DBTypeEnum.Boolean)
        ' .Date drops the time part, so only the calendar day is stored.
        DBCommon.SetDbValue(MailOutRow, "send_date", Util.GetDate(sendDate.Date), DBCommon.DBTypeEnum.Date)
        ' Nothing for a Date is DateTime.MinValue, so the MinValue left by FillFromEntity produces
        ' a null response_waiting_date.
        If ValidDate <> Nothing Then
            DBCommon.SetDbValue(MailOutRow, "response_waiting_date", Util.GetDate(ValidDate), DBCommon.DBTypeEnum.Date)
        Else
            DBCommon.SetDbValue(MailOutRow, "response_waiting_date", Nothing, DBCommon.DBTypeEnum.Date)
        End If
        DBCommon.SetDbValue(MailOutRow, "mail_number", mailNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(MailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(MailOutRow, "sender", senderName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(MailOutRow, "sender_address", senderAddress, DBCommon.DBTypeEnum.String)

        Dim MailOutputtypeenvelope As String = Settings.Instance.AMailRegistryTypeEnvelope
        If Not String.IsNullOrEmpty(MailOutputtypeenvelope) Then
            DBCommon.SetDbValue(MailOutRow, "type_envelope", MailOutputtypeenvelope, DBCommon.DBTypeEnum.String)
        End If

        ' Reset before mapping, so an unmatched or empty title stores type 0.
        TypeOfMO = 0
        ManagerCommandToRequestType(recipientTitle, TypeOfMO)
        DBCommon.SetDbValue(MailOutRow, "type_request", CStr(TypeOfMO), DBCommon.DBTypeEnum.Integer)

        If isPacket Then
            ' In packet mode Instance returning True turns the report off. Otherwise the report
            ' text is built with the given spouseState and with isPhysical passed as False.
            If (Instance(TypeOfMO, recipientTitle, CInt(recipientKind))) Then
                DBCommon.SetDbValue(MailOutRow, "include_report", Boolean.FalseString, DBCommon.DBTypeEnum.Boolean)
            Else
                DBCommon.SetDbValue(MailOutRow, "include_report", Boolean.TrueString, DBCommon.DBTypeEnum.Boolean)
                Dim Report As RequestDescriptionBuilder = New RequestDescriptionBuilder(procedureId, procedureId)
                Dim ReportString As String = Report.BuildRequestText(CType(TypeOfMO, DBCommon.RequestTypeEnum), senderName, documentName, spouseState, sex, False)
                DBCommon.SetDbValue(MailOutRow, "report_string", ReportString, DBCommon.DBTypeEnum.String)
            End If
        Else
            If useExternalNumber Then
                DBCommon.SetDbValue(MailOutRow, "include_report", Boolean.FalseString, DBCommon.DBTypeEnum.Boolean)
            Else
                ' Outside packet mode the report is off for external numbers, for document names
                ' containing "Ходатайство" (case-sensitive, anywhere in the name) and for
                ' templates whose converted id is in num. In every other case the text is built
                ' with SpouseRelation.None and the real isPhysical.
                If documentName.Contains("Ходатайство") OrElse num.Contains(Util.ConvertGuidToLong(templateId)) Then
                    DBCommon.SetDbValue(MailOutRow, "include_report", Boolean.FalseString, DBCommon.DBTypeEnum.Boolean)
                Else
                    Dim Report As RequestDescriptionBuilder = New RequestDescriptionBuilder(procedureId, procedureId)
                    DBCommon.SetDbValue(MailOutRow, "include_report", Boolean.TrueString, DBCommon.DBTypeEnum.Boolean)
                    Dim ReportString As String = Report.BuildRequestText(CType(TypeOfMO, DBCommon.RequestTypeEnum), senderName, documentName, SpouseRelation.None, sex, isPhysical)
                    DBCommon.SetDbValue(MailOutRow, "report_string", ReportString, DBCommon.DBTypeEnum.String)
                End If
            End If
        End If
        DBCommon.SetDbValue(MailOutRow, "document_name", documentName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(MailOutRow, "measure_report_type", CStr(CInt(spouseState)), DBCommon.DBTypeEnum.Integer)
        'для ходатайств не показывать в отчетах
        Dim ReportEtn As New Regex("^ходатайство", RegexOptions.IgnoreCase)
        If ReportEtn.IsMatch(MailOutRow.document_name) Then
            DBCommon.SetDbValue(MailOutRow, "type_request", (32).ToString(),
                                DBCommon.DBTypeEnum.Integer)
        End If
        MOutDS.MailOut.AddMailOutRow(MailOutRow)
        ' Saves immediately, so the next GetNextMailNumber call already sees this row.
        MailOutBO.Create(MOutDS)
        LogsMailOutIsAdded(MailOutRow)
    End Sub

    ''' <summary>
    ''' Создаёт записи об исходящих
    ''' </summary>
    Public Sub SaveMailOutInfos(mailOutInfos As MailOutInfo(), Optional refreshList As Boolean = True)

        ' A row is created from MOutDS here, and each SaveMailOutInfo call adds its own row to the
        ' same dataset. Passing MOutDS makes every SaveMailOutInfo call non-standalone, so the
        ' single Create and LogIsAdded below persist and log all rows together.
        Dim MOutDS As MailOutDS = New MailOutDS
        Dim newMOutDSRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(MOutDS)
        DBCommon.SetDbValue(newMOutDSRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)

        For Each outgoing_info As MailOutInfo In mailOutInfos
            SaveMailOutInfo(outgoing_info, MOutDS, refreshList)
        Next

        MailOutBO.Create(MOutDS)
        LogIsAdded(MOutDS)

        ' Selection uses the numbers from the input objects, so every row matching any of them is
        ' highlighted.
        If refreshList Then
            'обновляем список исходящих
            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            AMAState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")

            'Выделяем созданные исходящие в списке исходящих
            SelectMailOutRows(mailOutInfos.Select(Function(info) info.MailNumber).ToArray())
        End If
    End Sub

    ''' <summary>
    ''' Создаёт записи об исходящих
    ''' </summary>
    Public Sub SaveMailOutInfo(outgoing_info As MailOutInfo, Optional mailOutData As MailOutDS = Nothing, Optional refreshList As Boolean = True)

        ' When mailOutData is supplied, the row is only added to it: saving, logging and
        ' refreshing are left to the caller, and refreshList is ignored. Without it, the method
        ' builds, saves, logs and optionally refreshes one row by itself.
        Dim newMOutDSRow As MailOutDS.MailOutRow
        Dim isStandalone As Boolean = False
        If mailOutData Is Nothing Then
            isStandalone = True
            mailOutData = New MailOutDS
        End If
        newMOutDSRow = MailOutBO.NewMailOutRow(mailOutData)

        DBCommon.SetDbValue(newMOutDSRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(newMOutDSRow, "is_list", Boolean.FalseString, DBCommon.DBTypeEnum.Boolean)

        DBCommon.SetDbValue(newMOutDSRow, "send_date", Util.GetDate(outgoing_info.SendDate), DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(newMOutDSRow, "mail_number", outgoing_info.MailNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newMOutDSRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newMOutDSRow, "sender", outgoing_info.RecipientName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newMOutDSRow, "sender_address", outgoing_info.RecipientAddress, DBCommon.DBTypeEnum.String)

        Dim typeEnvelope As String = Settings.Instance.AMailRegistryTypeEnvelope
        If Not String.IsNullOrEmpty(typeEnvelope) Then
            DBCommon.SetDbValue(newMOutDSRow, "type_envelope", typeEnvelope, DBCommon.DBTypeEnum.String)
        End If

        DBCommon.SetDbValue(newMOutDSRow, "type_request", CStr(CInt(outgoing_info.RequestType)), DBCommon.DBTypeEnum.Integer)
        DBCommon.SetDbValue(newMOutDSRow, "include_report", outgoing_info.IncludeReport.ToString(), DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(newMOutDSRow, "report_string", outgoing_info.ReportString, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newMOutDSRow, "document_name", outgoing_info.DocumentName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newMOutDSRow, "measure_report_type", CStr(CInt(outgoing_info.MeasureReportType)),
                            DBCommon.DBTypeEnum.Integer)

        ' DateTime.MinValue, which is the default Date, is stored as a null response_waiting_date.
        If outgoing_info.ResponseWaitingDate <> Nothing Then
            DBCommon.SetDbValue(newMOutDSRow, "response_waiting_date", Util.GetDate(outgoing_info.ResponseWaitingDate), DBCommon.DBTypeEnum.Date)
        Else
            DBCommon.SetDbValue(newMOutDSRow, "response_waiting_date", Nothing, DBCommon.DBTypeEnum.Date)
        End If


        If outgoing_info.PacketRequestPersons IsNot Nothing Then

            ' TypeNameHandling.All writes $type entries into the JSON, so the person list can be
            ' deserialized back into its concrete types.
            Dim jsonSettings As JsonSerializerSettings = New JsonSerializerSettings() With {
                    .TypeNameHandling = TypeNameHandling.All
            }
            Dim strJson = JsonConvert.SerializeObject(outgoing_info.PacketRequestPersons, jsonSettings)
            DBCommon.SetDbValue(newMOutDSRow, "personList_json", strJson, DBCommon.DBTypeEnum.String)
        End If

        mailOutData.MailOut.AddMailOutRow(newMOutDSRow)
        If isStandalone Then
            MailOutBO.Create(mailOutData)

            'Выполняем стандартные действия для обычных запросов
            LogsMailOutIsAdded(newMOutDSRow)
            If refreshList = True Then
                'обновляем список исходящих
                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")
                AMAState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")

                'Выделяем созданные исходящие в списке исходящих
                SelectMailOutRow(outgoing_info.MailNumber)
            End If
        End If
    End Sub



    ''' <summary>
    ''' Returns True when the report should be turned off for a packet row. It matches on request
    ''' type, on the exact recipient title (case-sensitive), or on the recipientKind value.
    ''' </summary>
    Private Function Instance(TypeOfRequest As Integer, recipientTitle As String, TypeOfMail As Integer) As Boolean
        If TypeOfRequest = 5 OrElse TypeOfRequest = 6 OrElse TypeOfRequest = 7 OrElse TypeOfRequest = 15 OrElse TypeOfRequest = 31 OrElse
           TypeOfRequest = 33 OrElse recipientTitle.Equals("ЕГРЮЛ") OrElse recipientTitle.Equals("Коммерсант") OrElse
           recipientTitle.Equals("УВМ") OrElse recipientTitle.Equals("АО ""НСИС""") OrElse recipientTitle.Equals("БКИ") OrElse TypeOfMail = 2 OrElse
           TypeOfMail = 4 OrElse TypeOfMail = 3 Then
            Instance = True
        Else
            Instance = False
        End If
    End Function

    ''' <summary>
    ''' Matches the lower-cased title against fixed names. A title with no case leaves requestType
    ''' as the caller had it.
    ''' </summary>
    Private Sub ManagerCommandToRequestType(managerCommand As String, ByRef requestType As Integer)
        Select Case managerCommand.ToLower()
            Case "ифнс"
                requestType = 1
            Case "гибдд"
                requestType = 2
            Case "фсс"
                requestType = 5
            Case "пенсионный фонд"
                requestType = 6
            Case "ссп"
                requestType = 7
            Case "руководителю"
                requestType = 11
            Case "должнику"
                requestType = 13
            Case "росреестр"
                requestType = 12
            Case "гимс"
                requestType = 8
            Case "гостехнадзор"
                requestType = 9
            Case "росимущество"
                requestType = 10
            Case "егрн"
                requestType = 14
            Case "загс"
                requestType = 15
            Case "бти"
                requestType = 16
            Case "роспатент"
                requestType = 17
            Case "ростехнадзор"
                requestType = 22
            Case "ломбард"
                requestType = 18
            Case "службу занятости"
                requestType = 19
            Case "администрацию"
                requestType = 20
            Case "работодателю"
                requestType = 21
            Case "депозитарию"
                requestType = 29
            Case "регистратору ценных бумаг"
                requestType = 30
            Case "бки"
                requestType = 24
            Case "увм"
                requestType = 27
            Case "ао ""нсис"""
                requestType = 25
            Case "росгвардию"
                requestType = 26
            Case "росавиацию"
                requestType = 23
            Case "банк"
                requestType = 3
            Case "цкки через бки"
                requestType = 31
            Case "сфр"
                requestType = 33
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the current selection with every row whose _mail_no equals mailNo, which can be
    ''' several rows.
    ''' </summary>
    Private Sub SelectMailOutRow(mailNo As String)
        Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()

        For Each row As Xceed.Grid.DataRow In grid.DataRows.Cast(Of Xceed.Grid.DataRow)()
            If row IsNot Nothing AndAlso row.Cells("_mail_no").Value.ToString() = mailNo Then
                grid.SelectedRows.Add(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Выделяет строки грида
    ''' </summary>
    ''' <param name="mailNumbers"></param>
    Private Sub SelectMailOutRows(mailNumbers As String())
        ' Clears the selection once, then adds the rows matching each number in turn.
        Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()

        For Each mailno As String In mailNumbers
            Dim rows = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Where(Function(datarow) datarow.Cells("_mail_no").Value.ToString = mailno)

            For Each row In rows
                If row IsNot Nothing Then
                    grid.SelectedRows.Add(row)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the audit text, for example "Номер исх. 12, Запрос, получатель ИФНС, дата отправки
    ''' …". The report part is appended only when include_report is set. The date format follows the
    ''' current culture.
    ''' </summary>
    Public Function DescribeMailOut(dr As MailOutDS.MailOutRow) As String
        DescribeMailOut = String.Empty
        DescribeMailOut &= "Номер исх. " & dr.mail_number
        DescribeMailOut &= ", " & dr.document_name
        DescribeMailOut &= ", получатель " & dr.sender
        DescribeMailOut &= ", дата отправки " & dr.send_date.ToShortDateString

        If dr.include_report Then
            DescribeMailOut &= ", установлен признак отображения в отчёте"
            DescribeMailOut &= ", формулировка для отчёта: """ & dr.report_string & """"
        End If
    End Function

    ''' <summary>
    ''' Writes one log entry for a single row and saves it right away.
    ''' </summary>
    Private Sub LogsMailOutIsAdded(datarow As MailOutDS.MailOutRow)
        Dim logsfactory As LogsController = New LogsController
        logsfactory.AddLogsToRow(datarow, "Создана запись ", DescribeMailOut(datarow), WorkspaceState.CurrentUser.Id, _manProcId)
        logsfactory.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Adds one entry per row in the dataset and saves them all with one SaveLogsToDB call.
    ''' </summary>
    Private Sub LogIsAdded(mailOutData As MailOutDS)
        Dim logsfactory As LogsController = New LogsController
        For Each datarow As MailOutDS.MailOutRow In mailOutData.MailOut
            logsfactory.AddLogsToRow(datarow, "Создана запись ", DescribeMailOut(datarow), WorkspaceState.CurrentUser.Id, _manProcId)
        Next
        logsfactory.SaveLogsToDB(Nothing)
    End Sub

End Class
End Namespace
