' Turns a clicked message item into the matching screen or action in the manager application. The
' command's Executed handler accepts only a MessageObject parameter and hands it to
' OpenMessageObject. That method branches on the message type: it opens a dialog, sends a message,
' or runs a named controller command. It also sends usage statistics through the shared
' MainController instance. The other private helpers each load one record by id, return quietly
' when nothing is found, and then show a modal form owned by the main form held since
' construction.
Imports OBVEVO.Domain.FA

Namespace ManagerProcedureForms

    ''' <summary>
    ''' A routed command handler for message items. Every modal dialog it opens, except the news
    ''' form, is owned by the main form passed to the constructor.
    ''' </summary>
    Public Class MessageObjectCommand
        Inherits OBVEVO.Common.CS.UI.Base.BaseCommand

        ''' <summary>
        ''' Owner window for the dialogs opened here, and the source of the controller in
        ''' OpenAnalyticsRequestHistory.
        ''' </summary>
        Private _mainForm As MainForm2

        Public Sub New(mainForm As MainForm2)
            _mainForm = mainForm
        End Sub

        ''' <summary>
        ''' Any parameter that is not a MessageObject, including Nothing, is ignored and nothing is
        ''' opened or recorded.
        ''' </summary>
        Public Overrides Sub Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
            If TypeOf e.Parameter Is OBVEVO.UI.MessageObject Then
                OpenMessageObject(CType(e.Parameter, OBVEVO.UI.MessageObject))
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on the message type, then records a mails_opened statistic unless the branch
        ''' cleared flag. For example, a Document message sends ken_events and then mails_opened. A
        ''' title containing the checked phrase, or an unlisted type, sends neither.
        ''' </summary>
        Private Sub OpenMessageObject(messageObject As OBVEVO.UI.MessageObject)
            ' The shared controller instance is assumed to be a MainController; the cast throws
            ' otherwise.
            Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            Dim flag As Boolean = True

            Select Case messageObject.Type
                Case OBVEVO.Data.DBCommon.MessageObjectType.Document
                    ShowActionDocument(messageObject)
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ken_events, Nothing)
                Case OBVEVO.Data.DBCommon.MessageObjectType.Contact
                    OpenContactMessage(messageObject.MessageRow.object_id)
                Case OBVEVO.Data.DBCommon.MessageObjectType.Manager
                    SendAssemblyMessage(messageObject)
                Case OBVEVO.Data.DBCommon.MessageObjectType.Assembly
                    ShowAssemblyNotifications(messageObject)

                Case OBVEVO.Data.DBCommon.MessageObjectType.ElrolorMessage
                    ' IndexOf is a culture-sensitive, case-sensitive search of the title. When the
                    ' phrase is found, nothing is sent and the mails_opened statistic is skipped.
                    If messageObject.Title.IndexOf("направить в БКИ") < 0 Then
                        SendElrolorMessage(messageObject)
                    Else
                        flag = False
                    End If

                Case OBVEVO.Data.DBCommon.MessageObjectType.ElrolorMessageGroup
                    ' The message row's object_id is used as the news id. If no news row comes
                    ' back, nothing opens, but flag stays True, so mails_opened is still sent.
                    Dim newsDS As OBVEVO.Data.NewsDS = OBVEVO.Data.NewsBO.GetById(messageObject.MessageRow.object_id)

                    If newsDS.News.Count > 0 Then
                        Dim newsRow As OBVEVO.Data.NewsDS.NewsRow = newsDS.News(0)
                        OpenNews(newsRow)
                        ' Only news whose title matches the mobile-app pattern adds a ken_events
                        ' statistic, on top of the mails_opened sent at the end.
                        If IsMobileAppNews(newsRow) Then
                            controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ken_events, Nothing)
                        End If
                    End If
                Case OBVEVO.Data.DBCommon.MessageObjectType.News
                    ' News-type messages are routed to the analytics query handler, which looks up
                    ' object_id as an analytics query id.
                    OpenAnalyticsQuery(messageObject.MessageRow)
                Case OBVEVO.Data.DBCommon.MessageObjectType.FileDbMaintenance
                    ' Runs a controller command by its string name; the name has to match a
                    ' command the controller knows.
                    OBVEVO.UIBase.AMABaseController.Instance.DoCommand("FileDbAdminMaintenance")
                Case Else
                    flag = False
            End Select

            ' flag starts True, so every handled type except the skipped branches reaches here.
            If flag = True Then
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.mails_opened, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Returns False for a missing row or an empty title. Otherwise it returns True when the
        ''' regex matches anywhere in the title, ignoring case.
        ''' </summary>
        Private Function IsMobileAppNews(news As OBVEVO.Data.NewsDS.NewsRow) As Boolean
            If news Is Nothing Then
                Return False
            End If

            If String.IsNullOrEmpty(news.title) Then
                Return False
            End If

            ' Two alternatives, each a word stem, then one or more non-word characters, then a
            ' second stem; the * applies only to the single letter before it.
            Dim text As String = "(мобильн*\W+приложен*)|(мобильн*\W+верси*)"
            Dim options As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.ECMAScript Or System.Text.RegularExpressions.RegexOptions.IgnoreCase
            Return System.Text.RegularExpressions.Regex.IsMatch(news.title, text, options)
        End Function

        ''' <summary>
        ''' Opens the document's template file in the Word editor, but only if the resolved full
        ''' path exists on disk. It returns early when no document row is found.
        ''' </summary>
        Private Sub EditDocumentTemplate(documentId As Guid)
            Dim documentDS As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetById(documentId)

            If documentDS.Document.Count = 0 Then Return

            Dim documentTable As OBVEVO.Data.DocumentDS.DocumentDataTable

            documentTable = documentDS.Document
            If documentTable.Count = 0 Then Return
            Dim templateRow As OBVEVO.Data.DocumentDS.DocumentRow = documentTable(0)

            ' The second argument True is passed both times, so the existence check and the editor
            ' receive the same resolved path.
            If System.IO.File.Exists(OBVEVO.Reports.TemplatesFM.FullTemplateFileName(templateRow.template, True)) Then
                OBVEVO.Reports.CS.ReportLib.MSWordEditor.EditTemplate(OBVEVO.Reports.TemplatesFM.FullTemplateFileName(templateRow.template, True))
            End If
        End Sub

        ''' <summary>
        ''' The lookup only confirms the contact exists; the form is given the id and does its own
        ''' loading.
        ''' </summary>
        Private Sub ShowContact(contactId As Guid)
            If OBVEVO.Data.BO.ContactBO.GetById(contactId, Nothing, Nothing).Contact.Count = 0 Then Return

            Dim contactForm As New ContactEditForm(contactId)
            contactForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' Same existence-check-then-open pattern as ShowContact, with False as the second form
        ''' argument.
        ''' </summary>
        Private Sub ShowManager(managerId As Guid)
            If OBVEVO.Data.BO.ManagerBO.GetById(managerId).Manager.Count = 0 Then Return

            Dim managerForm As New FormManagerProps(managerId, False)
            managerForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' Unlike the other dialogs, this one is shown without an owner window.
        ''' </summary>
        Private Sub OpenNews(news As OBVEVO.Data.NewsDS.NewsRow)
            Dim newsForm As New NewsForm
            newsForm.ShowNews(news)
            newsForm.ShowDialog()
        End Sub

        ''' <summary>
        ''' Loads the analytics query named by the message's object_id. When the row's access value
        ''' converts to 1, it first runs the web request history command, and then applies the query
        ''' in every case.
        ''' </summary>
        Private Sub OpenAnalyticsQuery(messageRow As OBVEVO.Data.MessagesDS.MessagesRow)
            Dim analyticsQueryDS As OBVEVO.Data.AnalyticsQueryDS = OBVEVO.Data.AnalyticsQueryBO.GetById(messageRow.object_id)

            If analyticsQueryDS.AnalyticsQuery.Count = 0 Then Return

            Dim analyticsQueryRow As OBVEVO.Data.AnalyticsQueryDS.AnalyticsQueryRow = analyticsQueryDS.AnalyticsQuery.Item(0)

            Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

            ' access is converted with Convert.ToInt32, so it must hold a value convertible to an
            ' integer.
            If Convert.ToInt32(analyticsQueryRow.access) = 1 Then
                controller.DoCommand("AnalyticsRequestHistoryWEB")
            End If

            controller.ApplyAnalyticsQuery(analyticsQueryRow)
        End Sub

        ''' <summary>
        ''' reference_id must hold at least three semicolon-separated GUID strings, in the order
        ''' debtor, manager, manager procedure. Fewer parts throw IndexOutOfRangeException, and a
        ''' badly formed part throws FormatException from the Guid constructor.
        ''' </summary>
        Private Sub ShowActionDocument(messageObject As OBVEVO.UI.MessageObject)
            Dim GuidArray() As String = messageObject.MessageRow.reference_id.Split(";"c)
            Dim temp As Guid = messageObject.MessageRow.object_id

            Dim tempGuid1 As Guid = New Guid(GuidArray(0))
            Dim tempGuid2 As Guid = New Guid(GuidArray(1))
            Dim tempGuid3 As Guid = New Guid(GuidArray(2))
            Dim deptor As Guid = tempGuid1
            Dim manager As Guid = tempGuid2
            Dim manager_procedure As Guid = tempGuid3
            Dim messageId As Guid = temp
            Dim assemblyId As Guid = Guid.Empty
            Dim newForm As Form = Nothing
            ' The Using block disposes the form once its modal dialog closes. The assembly id is
            ' left empty and no parent form is passed.
            Using actionForm As New ActionEditForm(deptor, manager, manager_procedure, messageId, assemblyId, newForm, True, Guid.Empty)
                actionForm.ShowDialog(_mainForm)
            End Using

        End Sub

        ''' <summary>
        ''' Opens the procedure form for the manager, procedure and debtor stored on the procedure
        ''' row.
        ''' </summary>
        Private Sub ShowManagerProcedure(manProcId As Guid)
            Dim managerProcedureDS As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)

            If managerProcedureDS.ManagerProcedure.Count = 0 Then Return

            Dim managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = managerProcedureDS.ManagerProcedure.Item(0)

            Dim procedureForm As New ManagerProcedureForm(managerProcedureRow.manager_id, managerProcedureRow.procedure_id, managerProcedureRow.deptor_id)
            Dim dr As DialogResult = procedureForm.ShowDialog(_mainForm)

            ' The procedure list is refreshed after OK, and also after a debtor change or a
            ' deletion even when the dialog was not closed with OK.
            If dr = DialogResult.OK OrElse procedureForm.CurrentAction = ProcedureNotice.DeptorChanged OrElse procedureForm.CurrentAction = ProcedureNotice.ProcedureDelete Then
                CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
            End If
        End Sub

        ''' <summary>
        ''' Tries the inbound mail table first and falls back to the outbound table, returning
        ''' without a dialog if neither has the id. authorId stays Guid.Empty when the row's author
        ''' is null.
        ''' </summary>
        Private Sub ShowMail(mailObjectId As Guid)
            Dim mailId As Guid
            Dim manProcId As Guid
            Dim authorId As Guid
            Dim MailType As OBVEVO.Data.DBCommon.MailTypeEnum
            Dim mailInDataTable As OBVEVO.Data.MailDS.MailInDataTable = OBVEVO.Data.BO.Mail.MailInBO.GetById(mailObjectId).MailIn

            If mailInDataTable.Count <> 0 Then
                Dim mailInRow As OBVEVO.Data.MailDS.MailInRow = mailInDataTable(0)
                mailId = mailInRow.mail_id
                manProcId = mailInRow.manproc_id
                If Not mailInRow.IsauthorNull Then authorId = mailInRow.author
                MailType = OBVEVO.Data.DBCommon.MailTypeEnum.MailIn
            Else

                Dim MailOutDataTable As OBVEVO.Data.MailOutDS.MailOutDataTable = OBVEVO.Data.BO.MailOutBO.GetById(mailObjectId).MailOut
                If MailOutDataTable.Count = 0 Then
                    Return
                Else
                    Dim MailOutRow As OBVEVO.Data.MailOutDS.MailOutRow = MailOutDataTable(0)
                    mailId = MailOutRow.mail_id
                    manProcId = MailOutRow.manproc_id
                    If Not MailOutRow.IsauthorNull Then authorId = MailOutRow.author
                    MailType = OBVEVO.Data.DBCommon.MailTypeEnum.MailOut
                End If
            End If

            ' MailType is set in both found branches, so exactly one of these cases runs.
            Select Case MailType
                Case OBVEVO.Data.DBCommon.MailTypeEnum.MailIn
                    Dim mailInForm As New MailRegistryForms.MailInPropsForm(manProcId, mailId, authorId, Guid.Empty, False)
                    mailInForm.ShowDialog(_mainForm)
                Case OBVEVO.Data.DBCommon.MailTypeEnum.MailOut
                    Dim mailOutForm As New MailOutProps.MailOutPropsForm(manProcId, mailId, authorId, Guid.Empty, False, False, Nothing, 0)
                    mailOutForm.ShowDialog(_mainForm)
            End Select
        End Sub

        ''' <summary>
        ''' Looks up the mail by id and type. The properties form is shown even when no row is
        ''' found; mailId, manProcId and authorId are then all Guid.Empty.
        ''' </summary>
        Private Sub ShowMailOther(mailObjectId As Guid, mailType As OBVEVO.Data.DBCommon.MailTypeEnum)
            Dim mailId As Guid
            Dim manProcId As Guid
            Dim authorId As Guid
            Dim MailOtherDataTable As OBVEVO.Data.MailOtherDS.MailOtherDataTable = OBVEVO.Data.BO.MailOtherBO.GetByIdAndType(mailObjectId, mailType).MailOther

            If MailOtherDataTable.Count <> 0 Then
                Dim MailOtherRow As OBVEVO.Data.MailOtherDS.MailOtherRow = MailOtherDataTable(0)
                mailId = MailOtherRow.mail_id
                manProcId = MailOtherRow.manproc_id
                If Not MailOtherRow.IsauthorNull Then authorId = MailOtherRow.author
            End If
            Dim mailOtherForm As New MailRegistryForms.MailPropertiesForm(manProcId, mailId, mailType, authorId, False)
            mailOtherForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' Fills a caller-created dataset rather than receiving one; the claim form then needs the
        ''' claim's manager procedure id.
        ''' </summary>
        Private Sub ShowCreditorClaim(claimId As Guid)
            Dim creditorRegistryDS As New OBVEVO.Data.CreditorRegistryDS
            OBVEVO.Data.BO.CreditorClaimBO.GetById(claimId, creditorRegistryDS, Nothing, Nothing)

            If creditorRegistryDS.CreditorClaim.Count = 0 Then Return

            Dim claimForm As New CreditorClaimForm(claimId, creditorRegistryDS.CreditorClaim(0).manproc_id, False, False, False, Guid.Empty)
            claimForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' Opens the financial analysis properties form. Before showing it, the form is seeded with
        ''' the debtor name and a procedure type derived from the procedure name.
        ''' </summary>
        Private Sub ShowFinanalysis(finanalizId As Guid)
            Dim finanalizDS As OBVEVO.Data.FinanalizDS = OBVEVO.Data.BO.FA.FinanalizBO.GetById(finanalizId)

            If finanalizDS.Finanaliz.Count = 0 Then Return

            Dim finanalizRow As OBVEVO.Data.FinanalizDS.FinanalizRow = finanalizDS.Finanaliz.Item(0)
            Dim userId As Guid = Guid.Empty

            If Not finanalizRow.IsauthorNull Then userId = finanalizRow.author

            Dim propsForm As New App.Financial.FinanalysisPropsForm(finanalizId, finanalizRow.manproc_id, userId)

            ' Assumes the analysis's manager procedure exists; an empty result throws on
            ' ManagerProcedure(0).
            Dim manProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(finanalizRow.manproc_id).ManagerProcedure(0)
            propsForm.ResultsOfFAUserControl.Наименование_должника = manProcRow.d_name
            ' The procedure name p_name is converted through Результаты.По_названию before being
            ' assigned.
            propsForm.ResultsOfFAUserControl.тип_процедуры = Результаты.По_названию(manProcRow.p_name)

            propsForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' The transaction's account is loaded separately because the form needs that account's
        ''' manproc_id. Item(0) assumes the account row exists.
        ''' </summary>
        Private Sub ShowAccountTransaction(transactionId As Guid)
            Dim accountDs As OBVEVO.Data.AccountDS = OBVEVO.Data.BO.AccountTransactionBO.GetById(transactionId, Nothing)

            If accountDs.AccountTransaction.Count = 0 Then Return

            Dim transactionRow As OBVEVO.Data.AccountDS.AccountTransactionRow = accountDs.AccountTransaction.Item(0)

            Dim accountRow As OBVEVO.Data.AccountDS.AccountRow = OBVEVO.Data.BO.AccountBO.GetById(transactionRow.account_id).Account.Item(0)

            ' The transaction_type value is cast to AccountingTypeEnum; the remaining arguments
            ' are fixed flags and empty values.
            Dim transactionForm As New AccountTransactionForm(accountRow.manproc_id,
                                transactionRow.transaction_id,
                                transactionRow.account_id,
                                CType(transactionRow.transaction_type, OBVEVO.Data.DBCommon.AccountingTypeEnum),
                                False, False, False, False, Nothing,
                                Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
            transactionForm.ShowDialog(_mainForm)
        End Sub

        ''' <summary>
        ''' Opens the account group form for the account and its manager procedure.
        ''' </summary>
        Private Sub ShowAccount(accountId As Guid)
            Dim accountDs As OBVEVO.Data.AccountDS = OBVEVO.Data.BO.AccountBO.GetById(accountId)

            If accountDs.Account.Count = 0 Then Return

            Dim accountRow As OBVEVO.Data.AccountDS.AccountRow = accountDs.Account.Item(0)

            Dim accountForm As New AccountGroupForm2(accountId, accountRow.manproc_id)
            accountForm.ShowDialog(_mainForm)
        End Sub


        ''' <summary>
        ''' Receives the message row's object_id as the contact id.
        ''' </summary>
        Private Sub OpenContactMessage(contactId As Guid)

        End Sub

        ''' <summary>
        ''' Confirms the assembly exists, then builds an AssemblyAdapter from the same object_id.
        ''' The adapter's ManProcId is used to find the procedure whose manager, procedure and
        ''' debtor ids go to the assembly message call.
        ''' </summary>
        Private Sub SendAssemblyMessage(messageObject As OBVEVO.UI.MessageObject)
            Dim temp As Guid = messageObject.MessageRow.object_id

            If OBVEVO.Data.BO.AssemblyBO.GetByID(temp).Assembly.Count = 0 Then Return

            Dim Adapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(messageObject.MessageRow.object_id)
            Dim managerProcedureDS As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Adapter.ManProcId)
            ' Assumes the adapter's ManProcId matches an existing procedure; an empty table throws
            ' here.
            Dim managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = managerProcedureDS.ManagerProcedure(0)
            GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage(Adapter, managerProcedureRow.manager_id, managerProcedureRow.procedure_id, managerProcedureRow.deptor_id, _mainForm, Nothing)
        End Sub

        ''' <summary>
        ''' Here object_id is read as a manager procedure id. Nothing is posted when no procedure
        ''' row matches.
        ''' </summary>
        Private Sub SendElrolorMessage(messageObject As OBVEVO.UI.MessageObject)
            Dim managerProcedureDS As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(messageObject.MessageRow.object_id)

            If managerProcedureDS.ManagerProcedure.Count > 0 Then
                Dim managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = managerProcedureDS.ManagerProcedure(0)
                OBVEVO.Interop.Elrolor.PostElrolorMessage(managerProcedureRow.manager_id, managerProcedureRow.procedure_id, managerProcedureRow.deptor_id, _mainForm, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Builds creditor-meeting notifications for an assembly. Procedures of the deceased-debtor
        ''' type only get an info alert. Other procedures first become the selected procedure, then
        ''' get a notification template chosen by the parent procedure type, and then an action form
        ''' for that template.
        ''' </summary>
        Private Sub ShowAssemblyNotifications(messageObject As OBVEVO.UI.MessageObject)
            Dim temp As Guid = messageObject.MessageRow.object_id

            If OBVEVO.Data.BO.AssemblyBO.GetByID(temp).Assembly.Count = 0 Then Return

            Dim Adapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(messageObject.MessageRow.object_id)

            Dim managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Adapter.ManProcId).ManagerProcedure(0)

            Dim procedureId As Guid = managerProcedureRow.procedure_id
            ' This check uses the procedure's own id, so the DeceasedDebtor case in the Select
            ' below is reached only when a different procedure has DeceasedDebtor as its parent.
            If procedureId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                OBVEVO.Common.Alert.Info(Nothing, "Формирование уведомлений из данного раздела находится в стадии разработки." & vbCrLf & "Перейдите в раздел Собрания, чтобы подготовить уведомления.")

                Return
            End If

            ' Selection happens before the template lookup, so the procedure stays selected even
            ' if the lookup below fails.
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).SelectManagerProcedure(managerProcedureRow.manager_id, managerProcedureRow.deptor_id, managerProcedureRow.procedure_id, Nothing)
            Dim templateId As Guid = Guid.Empty
            Dim actionId As Guid
            ' The template is chosen from the parent procedure when p_parent_id is set, and from
            ' the procedure itself otherwise. For example, a child of an Observation procedure
            ' gets the NotifyNabludCreditor template.
            Dim parentProcId As Guid = procedureId
            If Not managerProcedureRow.Isp_parent_idNull Then
                parentProcId = managerProcedureRow.p_parent_id
            End If

            ' A procedure id that matches no case leaves templateId at Guid.Empty, and then no form is
            ' shown.
            Select Case parentProcId
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtor),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtorNew)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.SroCreditors)
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.Observation),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.NotifyNabludCreditor)
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagement),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagementNew)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.NotifyRestructCreditor)
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedings),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.NotifyBankrotCreditor)
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.NotifyVneshCreditor)
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor)
                    templateId = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.NotifyAssemblyTemplate.NotifyUippCreditor)
            End Select
            Try
                ' This lookup runs even when templateId is Guid.Empty. An empty result makes
                ' ActionDocument(0) throw, which the Catch reports as a missing template.
                Dim actionDocumentDS As OBVEVO.Data.ActionDocumentDS = OBVEVO.Data.BO.ActionDocumentBO.GetByDocumentAndProcedure(procedureId, templateId)
                actionId = actionDocumentDS.ActionDocument(0).action_id


                If templateId <> Guid.Empty Then
                    Dim documentGroupValuesDS As OBVEVO.Data.DocumentGroupValuesDS = OBVEVO.Data.BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(templateId, actionId)
                    ' Assumes a group-values row exists for the template and action; otherwise
                    ' this throws and lands in the same Catch.
                    Dim documentGroupValuesRow As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow = documentGroupValuesDS.DocumentGroupValues(0)

                    ' The meeting is deserialized from the adapter's JSON once, before the form is
                    ' built, and the callback below captures it.
                    Dim meeting = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.CreditorMeetings.Meeting)(Adapter.Json)
                    Dim actionForm As New ActionEditForm(Adapter.ManProcId, documentGroupValuesRow.action_id, documentGroupValuesRow.document_id, Nothing, True, Nothing,
                        Sub(form)
                            ' Collects recipient ids in a fixed order: creditors, court,
                            ' Rosreestr, SRO, representatives, then any other members. Members
                            ' without an id are skipped and duplicates are kept. The Creditors,
                            ' Representatives and AnyMembers lists must be non-null, while the
                            ' three single recipients are null-checked.
                            Dim creditors As New List(Of Guid)
                            creditors.AddRange(meeting.NotifyMembers.Creditors.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            If meeting.NotifyMembers.Court IsNot Nothing Then
                                If meeting.NotifyMembers.Court.Id.HasValue Then creditors.Add(meeting.NotifyMembers.Court.Id.Value)
                            End If
                            If meeting.NotifyMembers.Rosreestr IsNot Nothing Then
                                If meeting.NotifyMembers.Rosreestr.Id.HasValue Then creditors.Add(meeting.NotifyMembers.Rosreestr.Id.Value)
                            End If
                            If meeting.NotifyMembers.SRO IsNot Nothing Then
                                If meeting.NotifyMembers.SRO.Id.HasValue Then creditors.Add(meeting.NotifyMembers.SRO.Id.Value)
                            End If
                            creditors.AddRange(meeting.NotifyMembers.Representatives.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            creditors.AddRange(meeting.NotifyMembers.AnyMembers.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            ' The collected ids go to the form's id list dialog under the
                            ' "creditor" key.
                            form.ShowIdListDialog("creditor", creditors, 0)
                        End Sub, "")
                    actionForm.ShowDialog(_mainForm)
                End If
            Catch ex As Exception
                ' Every failure inside the Try, not only a missing template, is reported with this
                ' same message.
                OBVEVO.Common.Alert.Error("Не найден шаблон документа", ex, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Marks the analytics section as entered before running the web history command. This
        ''' happens only for queries whose access value converts to 1. Any exception, including a
        ''' failed controller cast, is passed to _log.Debug and not rethrown.
        ''' </summary>
        Private Sub OpenAnalyticsRequestHistory(queryId As Guid)
            Try
                Dim analyticsQueryDS As OBVEVO.Data.AnalyticsQueryDS = OBVEVO.Data.AnalyticsQueryBO.GetById(queryId)
                If analyticsQueryDS.AnalyticsQuery.Count = 0 Then
                    Return
                End If
                Dim analyticsQueryRow As OBVEVO.Data.AnalyticsQueryDS.AnalyticsQueryRow = analyticsQueryDS.AnalyticsQuery.Item(0)
                ' Takes the controller from the main form rather than from the shared instance
                ' used elsewhere in this class.
                Dim controller As MainController = CType(_mainForm.Controller, MainController)
                controller.AMAState.IsAnalyticsSectionEnter = True
                If Convert.ToInt32(analyticsQueryRow.access) = 1 Then
                    OBVEVO.UIBase.AMABaseController.Instance.DoCommand("AnalyticsRequestHistoryWEB")
                    ' Succeeds only if the shared controller instance is a
                    ' RequestHistoryController that is also a MainController, and its current
                    ' content view is a RequestHistoryPage.
                    Dim current As App.Analytics.History.RequestHistoryPage = CType(CType(CType(OBVEVO.UIBase.AMABaseController.Instance, Accounting.RequestHistoryController), MainController).AMAState.ContentView, App.Analytics.History.RequestHistoryPage)
                End If
            Catch ex As Exception
                _log.Debug(ex)
            End Try
        End Sub
    End Class
End Namespace
