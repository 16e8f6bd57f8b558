' Routes a message chosen in the application's message list to the handling for its type, then
' reports usage statistics. The routed command's Executed override accepts only a MessageObject
' parameter and passes it to the private dispatcher. The dispatcher reads the row's object_id or
' reference_id, loads the referenced record through the business-object layer and opens the
' matching dialog modally over the stored MainForm2. Most handlers return quietly when the lookup
' yields no rows. After a handled type, the dispatcher sends a mails-opened statistic to the
' datamart through the singleton MainController.
Imports Interop.Datamart

Imports System.Text.RegularExpressions

Imports OBVEVO.Data

Namespace CreditorClaims

    ''' <summary>
    ''' Holds no state besides the owner form, and every call looks records up afresh, so opening
    ''' the same message twice reloads current data.
    ''' </summary>
    Public Class MessageCommand
        Inherits OBVEVO.Common.CS.UI.Base.BaseCommand

        ''' <summary>
        ''' Owner window for the modal dialogs opened here; ExecutedAnalyticsQuery also reaches the
        ''' main controller through its Controller property.
        ''' </summary>
        Private Controller As MainForm2

        Public Sub New(ByVal mainForm As MainForm2)
            Controller = mainForm
        End Sub

        ''' <summary>
        ''' Entry point from the routed command. A parameter of any other type is ignored, so
        ''' nothing opens and no statistic is sent.
        ''' </summary>
        Public Overrides Sub Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
            If TypeOf e.Parameter Is OBVEVO.UI.MessageObject Then
                Executed(CType(e.Parameter, OBVEVO.UI.MessageObject))
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on message.Type, and each case picks the id it needs from the message row.
        ''' The mails_opened statistic is sent at the end unless a case cleared sm.
        ''' </summary>
        Private Overloads Sub Executed(ByVal message As OBVEVO.UI.MessageObject)
            Dim DMCnt = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            ' sm records whether the message counts as opened; cases that set it to False send no
            ' mails_opened statistic.
            Dim sm = True
            Select Case message.Type
                Case DBCommon.MessageObjectType.ActionDocument
                    Executed_elrolor_document(message)
                    ' Action documents send ken_events here and, since sm stays True, mails_opened
                    ' as well after the Select.
                    DMCnt.DoSendStatisticToDatamart(DMStatisticSections.ken_events, Nothing)
                Case DBCommon.MessageObjectType.Reminder
                    ExecuteReminder(message.MessageRow.object_id)
                Case DBCommon.MessageObjectType.Assembly
                    Executed_Assembly(message)
                Case DBCommon.MessageObjectType.AssemblyNotify
                    Executed_notify_assembly(message)
                Case DBCommon.MessageObjectType.Elrolor
                    ' IndexOf returns -1 when the phrase is absent. Titles containing it open
                    ' nothing and are not counted as opened.
                    If (message.Title.IndexOf("направить в БКИ") < 0) Then
                        Executed_elrolor(message)
                    Else
                        sm = False
                    End If
                Case DBCommon.MessageObjectType.News
                    ' News is loaded by object_id. mails_opened is still sent when no news row is
                    ' found, while ken_events is sent only for a mobile-app article.
                    Dim newsds = OBVEVO.Data.NewsBO.GetById(message.MessageRow.object_id)

                    If (newsds.News.Count > 0) Then
                        Dim newsa = newsds.News.Item(0)
                        Executed(newsa)
                        If IsMobileArticle(newsa) Then
                            DMCnt.DoSendStatisticToDatamart(DMStatisticSections.ken_events, Nothing)
                        End If
                    End If

                Case DBCommon.MessageObjectType.AnalyticsQuery
                    Executed_mail_income(message.MessageRow)
                Case DBCommon.MessageObjectType.AccountBill
                    ' Account-bill messages ignore the row's ids and only run a named controller
                    ' command.
                    OBVEVO.UIBase.AMABaseController.Instance.DoCommand("FileDbAdminMaintenance")
                Case Else
                    sm = False
            End Select

            If (sm) Then
                DMCnt.DoSendStatisticToDatamart(DMStatisticSections.mails_opened, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' A null row or an empty title gives False before the regex runs; otherwise the title is
        ''' tested case-insensitively against either alternative of the pattern.
        ''' </summary>
        Private Function IsMobileArticle(ByVal news As OBVEVO.Data.NewsDS.NewsRow) As Boolean
            If news Is Nothing Then Return False
            If String.IsNullOrEmpty(news.title) Then Return False
            ' In each stem the * applies only to the final letter, so that letter may repeat or be
            ' absent. \W+ requires at least one non-word character between the two stems, and with
            ' ECMAScript set, \w covers only ASCII letters, digits and underscore.
            Dim mat = "(мобильн*\W+приложен*)|(мобильн*\W+верси*)"
            Return System.Text.RegularExpressions.Regex.IsMatch(news.title, mat, RegexOptions.IgnoreCase Or RegexOptions.ECMAScript)
        End Function

        ''' <summary>
        ''' Resolves the document's template to a full file path and opens it in the Word editor
        ''' only when that file exists on disk; otherwise nothing happens.
        ''' </summary>
        Private Sub ExecutedDocument(ByVal documentId As Guid)
            Dim docds = OBVEVO.Data.BO.DocumentBO.GetById(documentId)
            If (docds.Document.Count = 0) Then Return
            Dim doct = docds.Document
            If (doct.Count = 0) Then Return
            Dim doc = doct.Item(0)


            Dim filename As String

            filename = OBVEVO.Reports.TemplatesFM.FullTemplateFileName(doc.template, True)

            If System.IO.File.Exists(filename) Then   'СТАРЫЕ документы
                OBVEVO.Reports.CS.ReportLib.MSWordEditor.EditTemplate(filename)
            End If
        End Sub

        ''' <summary>
        ''' Checks that the contact exists before opening its edit dialog, so an id with no row
        ''' opens nothing.
        ''' </summary>
        Private Sub Executed_contact(ByVal contactId As Guid)

            Dim contacts = OBVEVO.Data.BO.ContactBO.GetById(contactId, Nothing)
            If (contacts.Contact.Count = 0) Then
                Return
            End If

            Dim account_form As New ContactEditForm(contactId)

            account_form.ShowDialog(Controller)
        End Sub
        ''' <summary>
        ''' Same pattern as for contacts: the manager must exist before its properties form opens.
        ''' </summary>
        Private Sub Executed_manager(ByVal managerId As Guid)

            Dim managers = OBVEVO.Data.BO.ManagerBO.GetById(managerId)
            If managers.Manager.Count = 0 Then
                Return
            End If
            Dim managerForm As New FormManagerProps(managerId, False)

            managerForm.ShowDialog(Controller)
        End Sub
        ''' <summary>
        ''' Shows the news row in a modal NewsForm that has no owner window.
        ''' </summary>
        Private Overloads Sub Executed(ByVal news As OBVEVO.Data.NewsDS.NewsRow)

            Dim cd As New NewsForm
            cd.ShowNews(news)
            cd.ShowDialog()

        End Sub
        ''' <summary>
        ''' Loads the analytics query named by the message's object_id. When access is 1, the main
        ''' view first switches to the web request history; the query is then applied in every case.
        ''' </summary>
        Private Sub Executed_mail_income(ByVal messageRow As OBVEVO.Data.MessagesDS.MessagesRow)
            Dim queries = OBVEVO.Data.AnalyticsQueryBO.GetById(messageRow.object_id)
            If (queries.AnalyticsQuery.Count = 0) Then Return
            Dim rowAQ = queries.AnalyticsQuery(0)

            Dim amaController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

            Select Case (Convert.ToInt32(rowAQ.access))
                Case 1
                    amaController.DoCommand("AnalyticsRequestHistoryWEB")
            End Select
            amaController.ApplyAnalyticsQuery(rowAQ)

        End Sub

        Private Sub Executed_elrolor_document(ByVal message As OBVEVO.UI.MessageObject)

            ' reference_id must hold at least three GUIDs separated by semicolons, in the order
            ' manager procedure, action, document. For example, "A;B;C" gives manProcId A,
            ' actionId B and documentId C. Fewer parts raise IndexOutOfRangeException and an
            ' unparsable part raises FormatException, neither of which is caught here.
            Dim referenceIds = message.MessageRow.reference_id.Split(";"c)
            Dim objectId = message.MessageRow.object_id
            Dim manProcId = New Guid(referenceIds(0))
            Dim actionId = New Guid(referenceIds(1))
            Dim documentId = New Guid(referenceIds(2))
            Dim manProcArg = manProcId
            Dim actionArg = actionId
            Dim documentArg = documentId
            Dim objectArg = objectId
            ' No template and no parent form are passed; the message's object_id becomes the
            ' form's object argument.
            Dim templateId = Guid.Empty

            Dim form As System.Windows.Forms.Form = Nothing
            Dim documentForm As New ActionDocumentForm(manProcArg, actionArg, documentArg, objectArg, templateId, form, True, Guid.Empty)

            documentForm.ShowDialog(Controller)
        End Sub
        ''' <summary>
        ''' Opens the procedure form for the first matching row. The procedure list is refreshed
        ''' when the dialog returns OK, and also when it closed after the debtor changed or the
        ''' procedure was deleted, since those alter the list even without OK.
        ''' </summary>
        Private Sub Executed_manager_procedure(ByVal manProcId As Guid)


            Dim mp = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)


            If mp.ManagerProcedure.Count <> 0 Then
                Dim option_rowMP = mp.ManagerProcedure(0)

                Dim procedureForm As New ManagerProcedureForm(option_rowMP.manager_id, option_rowMP.procedure_id, option_rowMP.deptor_id)
                If (procedureForm.ShowDialog(Controller) = DialogResult.OK) OrElse (procedureForm.LastAction = ProcedureChange.DeptorChanged) OrElse (procedureForm.LastAction = ProcedureChange.ProcedureDelete) Then

                    CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Searches incoming mail first and falls back to outgoing mail with the same id; if
        ''' neither has a row, nothing opens. authorId stays Guid.Empty when the row's author is
        ''' null.
        ''' </summary>
        Private Sub Executed_mail(ByVal mailObjectId As Guid)
            Dim authorId As Guid
            Dim mailId, manProcId As Guid
            Dim mailType As DBCommon.MailTypeEnum
            Dim mailIn = OBVEVO.Data.BO.Mail.MailInBO.GetById(mailObjectId).MailIn
            If mailIn.Count <> 0 Then
                Dim inRow = mailIn(0)
                mailId = inRow.mail_id
                manProcId = inRow.manproc_id
                If Not inRow.IsauthorNull() Then
                    authorId = inRow.author
                End If
                mailType = DBCommon.MailTypeEnum.MailIn
            Else
                Dim mailOut = OBVEVO.Data.BO.MailOutBO.GetById(mailObjectId).MailOut
                If mailOut.Count = 0 Then
                    Return
                End If
                Dim outRow = mailOut(0)
                mailId = outRow.mail_id
                manProcId = outRow.manproc_id
                If Not outRow.IsauthorNull() Then
                    authorId = outRow.author
                End If
                mailType = DBCommon.MailTypeEnum.MailOut
            End If

            ' mailType is set only by the branch that found the row, so exactly one of the two
            ' forms opens.
            Select Case mailType
                Case DBCommon.MailTypeEnum.MailIn
                    Dim inForm As New MailRegistryForms.MailInPropsForm(manProcId, mailId, authorId, Guid.Empty, False)
                    inForm.ShowDialog(Controller)
                Case DBCommon.MailTypeEnum.MailOut
                    Dim outForm As New MailRegistryForms.MailOutForm(manProcId, mailId, authorId, Guid.Empty, False, False, Nothing, 0)
                    outForm.ShowDialog(Controller)
            End Select
        End Sub

        ''' <summary>
        ''' Unlike the other handlers, this one opens the properties form even when no row is found,
        ''' passing Guid.Empty for the mail, procedure and author.
        ''' </summary>
        Private Sub Executed_mailexchange(ByVal mailOtherId As Guid, ByVal mailType As DBCommon.MailTypeEnum)
            Dim mailId, manProcId, authorId As Guid
            Dim mailOther = OBVEVO.Data.BO.MailOtherBO.GetByIdAndType(mailOtherId, CInt(mailType)).MailOther
            If mailOther.Count <> 0 Then
                Dim otherRow = mailOther(0)
                mailId = otherRow.mail_id
                manProcId = otherRow.manproc_id
                If Not otherRow.IsauthorNull() Then
                    authorId = otherRow.author
                End If
            End If
            Dim rst As New MailRegistryForms.MailPropertiesForm(manProcId, mailId, CInt(mailType), authorId, False)

            rst.ShowDialog(Controller)
        End Sub

        ''' <summary>
        ''' The claim is loaded into a CreditorRegistryDS filled by the business object, and the
        ''' claim's manproc_id is passed on to the claim form.
        ''' </summary>
        Private Sub Executed_creditor_claim(ByVal claimId As Guid)
            Dim registryDs As New OBVEVO.Data.CreditorRegistryDS()
            OBVEVO.Data.BO.CreditorClaimBO.GetById(claimId, registryDs, Nothing)

            If (registryDs.CreditorClaim.Count = 0) Then
                Return
            End If

            Dim form As New CreditorClaimForm(claimId, registryDs.CreditorClaim(0).manproc_id, False, False, False, Guid.Empty)
            form.ShowDialog(Controller)
        End Sub
        ''' <summary>
        ''' Builds the financial analysis form, then fills its results control before showing it:
        ''' the debtor name, plus a procedure type resolved by name, both taken from the owning
        ''' manager procedure.
        ''' </summary>
        Private Sub Executed_finanaliz(ByVal finanalizId As Guid)
            Dim finanaliz = OBVEVO.Data.BO.FA.FinanalizBO.GetById(finanalizId)


            If finanaliz.Finanaliz.Count = 0 Then

                Return
            End If

            Dim row = finanaliz.Finanaliz(0)
            Dim authorId As Guid = Guid.Empty
            If Not (row.IsauthorNull()) Then
                authorId = row.author
            End If

            Dim form As New App.Balance.FinanalizPropertiesForm(finanalizId, row.manproc_id, authorId)
            Dim procedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(row.manproc_id).ManagerProcedure(0)
            form.ResultsOfFAUserControl.Наименование_должника = procedureRow.d_name
            form.ResultsOfFAUserControl.тип_процедуры = OBVEVO.Domain.FA.Результаты.По_названию(procedureRow.p_name)
            form.ShowDialog(Controller)

        End Sub

        ''' <summary>
        ''' The transaction's account supplies the manager procedure id, which the transaction form
        ''' needs together with the account and the transaction type.
        ''' </summary>
        Private Sub Executed_account_journal(ByVal transactionId As Guid)

            Dim mp = OBVEVO.Data.BO.AccountTransactionBO.GetById(transactionId, Nothing)

            If (mp.AccountTransaction.Count = 0) Then
                Return
            End If
            Dim option_rowAT = mp.AccountTransaction(0)

            Dim account_rows = OBVEVO.Data.BO.AccountBO.GetById(option_rowAT.account_id).Account
            Dim procId As Guid = account_rows(0).manproc_id

            Dim form As New AccountTransactionForm(procId, option_rowAT.transaction_id, option_rowAT.account_id, CType(option_rowAT.transaction_type, DBCommon.AccountingTypeEnum),
                                                   False, False, False, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
            form.ShowDialog(Controller)
        End Sub

        ''' <summary>
        ''' The account's manproc_id is passed to the group form along with the account id.
        ''' </summary>
        Private Sub Executed_account(ByVal accountId As Guid)

            Dim mp = OBVEVO.Data.BO.AccountBO.GetById(accountId)


            If mp.Account.Count = 0 Then
                Return
            End If
            Dim procId As Guid = mp.Account(0).manproc_id

            Dim form As New AccountGroupForm2(accountId, procId)
            form.ShowDialog(Controller)

        End Sub

        Private Sub ExecuteReminder(ByVal reminderId As Guid)
        End Sub
        ''' <summary>
        ''' Once the assembly is confirmed to exist, an AssemblyAdapter built from the same id
        ''' supplies the procedure id. That procedure's manager, procedure and debtor ids go to the
        ''' meeting message routine.
        ''' </summary>
        Private Sub Executed_Assembly(ByVal message As OBVEVO.UI.MessageObject)
            Dim cd = OBVEVO.Data.BO.AssemblyBO.GetByID(message.MessageRow.object_id)
            If (cd.Assembly.Count = 0) Then
                Exit Sub
            End If

            Dim adapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(message.MessageRow.object_id)

            Dim row = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(adapter.ManProcId).ManagerProcedure(0)

            GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage(adapter, row.manager_id, row.procedure_id,
                                                                            row.deptor_id, Controller, Nothing)
        End Sub

        ''' <summary>
        ''' Here object_id is a manager procedure id, and its manager, procedure and debtor ids are
        ''' posted to Elrolor with MainForm2 as owner.
        ''' </summary>
        Private Sub Executed_elrolor(ByVal message As OBVEVO.UI.MessageObject)
            Dim cd = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(message.MessageRow.object_id)
            If (cd.ManagerProcedure.Count = 0) Then
                Exit Sub
            End If
            Dim row = cd.ManagerProcedure.Item(0)
            OBVEVO.Interop.Elrolor.PostElrolorMessage(row.manager_id, row.procedure_id, row.deptor_id, Controller, Nothing)
        End Sub

        ''' <summary>
        ''' Opens the creditor-notification document for a meeting. It loads the assembly and its
        ''' procedure, selects that procedure in the main controller, picks a notification template
        ''' by procedure type, and pre-selects the meeting's notify members as recipients.
        ''' </summary>
        Private Sub Executed_notify_assembly(ByVal message As OBVEVO.UI.MessageObject)
            Dim cd = OBVEVO.Data.BO.AssemblyBO.GetByID(message.MessageRow.object_id)
            If (cd.Assembly.Count = 0) Then
                Exit Sub
            End If
            Dim adapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(message.MessageRow.object_id)
            Dim procedures = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(adapter.ManProcId)
            Dim managerProcedure = procedures.ManagerProcedure(0)
            Dim procedureId = managerProcedure.procedure_id

            ' Deceased-debtor procedures stop here with an informational alert, before the main
            ' controller's selection is changed.
            If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                OBVEVO.Common.Alert.Info(Nothing, "Формирование уведомлений из данного раздела находится в стадии разработки." & vbCrLf & "Перейдите в раздел Собрания, чтобы подготовить уведомления.")
                Exit Sub
            End If

            ' Selects the procedure in the main controller so that the rest of the UI works on the
            ' same manager, debtor and procedure.
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).SelectManagerProcedure(
                managerProcedure.manager_id, managerProcedure.deptor_id, managerProcedure.procedure_id)

            Dim templateId = Guid.Empty
            ' The template is chosen by the parent procedure type when one is set, and otherwise
            ' by the procedure's own type. For example, a procedure whose p_parent_id is
            ' ObservationNew gets NotifyNabludCreditor. Types outside these cases leave templateId
            ' empty, and then no form is shown.
            Dim parentProcedureId = procedureId
            If Not managerProcedure.Isp_parent_idNull Then
                parentProcedureId = managerProcedure.p_parent_id
            End If
            Select Case parentProcedureId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.SroCreditors)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyNabludCreditor)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyRestructCreditor)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyBankrotCreditor)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyVneshCreditor)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyUippCreditor)

            End Select
            Try

                ' If no action document is found, ActionDocument(0) throws, and the catch below
                ' reports it as a missing template instead of letting it escape.
                Dim actionDocuments = OBVEVO.Data.BO.ActionDocumentBO.GetByDocumentAndProcedure(procedureId, templateId)

                Dim actionId = actionDocuments.ActionDocument(0).action_id
                If templateId <> Guid.Empty Then
                    Dim groupValues = OBVEVO.Data.BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(templateId, actionId)
                    Dim groupValue = groupValues.DocumentGroupValues(0)
                    ' The meeting description is kept as JSON on the adapter and is deserialized
                    ' before the form runs its callback.
                    Dim meeting = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.CreditorMeetings.Meeting)(adapter.Json)
                    Dim parentform = New ActionDocumentForm(adapter.ManProcId, groupValue.action_id, groupValue.document_id, Nothing, True, Guid.Empty,
                        Sub(documentForm As ActionDocumentForm)
                            Dim creditorsId = New List(Of Guid)()
                            creditorsId.AddRange(meeting.NotifyMembers.Creditors.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            If meeting.NotifyMembers.Court IsNot Nothing AndAlso meeting.NotifyMembers.Court.Id.HasValue Then _
                                creditorsId.Add(meeting.NotifyMembers.Court.Id.Value)
                            If meeting.NotifyMembers.Rosreestr IsNot Nothing AndAlso meeting.NotifyMembers.Rosreestr.Id.HasValue Then _
                                creditorsId.Add(meeting.NotifyMembers.Rosreestr.Id.Value)
                            If meeting.NotifyMembers.SRO IsNot Nothing AndAlso meeting.NotifyMembers.SRO.Id.HasValue Then _
                                creditorsId.Add(meeting.NotifyMembers.SRO.Id.Value)
                            creditorsId.AddRange(meeting.NotifyMembers.Representatives.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            creditorsId.AddRange(meeting.NotifyMembers.AnyMembers.Where(Function(member) member.Id.HasValue).Select(Function(member) member.Id.Value))
                            documentForm.ApplyGuidSelection("creditor", creditorsId, 0)
                        End Sub, "")
                    parentform.ShowDialog(Controller)
                End If
            Catch ex As Exception
                OBVEVO.Common.Alert.Error("Не найден шаблон документа", ex)
            End Try


        End Sub

        ''' <summary>
        ''' Marks the analytics section as entered on the main controller, then switches to the web
        ''' request history when access is 1. Any exception is only logged at debug level, so the
        ''' user sees no error.
        ''' </summary>
        Private Sub ExecutedAnalyticsQuery(ByVal queryId As Guid)
            Try

                Dim queries = OBVEVO.Data.AnalyticsQueryBO.GetById(queryId)
                If (queries.AnalyticsQuery.Count = 0) Then Return

                Dim rowAQ = queries.AnalyticsQuery(0)

                CType(Controller.Controller, MainController).AMAState.IsAnalyticsSectionEnter = True

                Select Case (Convert.ToInt32(rowAQ.access))
                    Case 1
                        OBVEVO.UIBase.AMABaseController.Instance.DoCommand("AnalyticsRequestHistoryWEB")
                        Dim aq = CType(CType(CType(OBVEVO.UIBase.AMABaseController.Instance, App.Messaging.RequestHistoryWebController), MainController).AMAState.ContentView, App.Payments.RequestHistoryPage)

                End Select
            Catch ex As Exception
                _log.Debug(ex)
            End Try
        End Sub
    End Class
End Namespace
