' Serves the mail-registry list view: it decides which toolbar commands are enabled from the
' current selection, runs them, builds a Russian Post Excel file from a registry's letters, prints
' registries and opens a registry's properties form. It also deletes registries together with
' their linked records. Availability checks in EnabledCommand gate DoCommand, which handles file
' generation itself and passes every other command to the base controller. Deletion gathers the
' selected rows, asks for confirmation, detaches the letters and then saves everything in one
' database transaction. Only after the commit does it remove shipment batches on the Russian Post
' side, so the remote call cannot undo database work.
#Region " Imports "

Imports log4net
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.UIBase
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Documents
Imports CreditorClaims
Imports MailRegistryForms

#End Region

Namespace Collections

''' <summary>
''' Works on MailRegistryRow selections: properties, deletion and file generation all cast selected
''' or current rows to that type.
''' </summary>
Public Class MailRegistryController
    Inherits MailController

#Region " Private Fields "

    Private Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(MailRegistryController))

    ''' <summary>
    ''' Both CreateInstance and the constructor write this field, so it always holds the most
    ''' recently built controller.
    ''' </summary>
    Private Shared _mailRegistryControllerInstance As MailRegistryController = Nothing
#End Region

#Region " Public Properties "

    Protected Overrides ReadOnly Property FirstAction() As OBVEVO.UIBase.Action
        Get
            ' The command name "Print" is what EnabledCommand receives for this button, so its
            ' Case label must match it exactly.
            Return New ActionToolbar("Print", "Печать реестра", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True, .IsPrintPlus = False}
        End Get
    End Property

    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            ' The array order sets the toolbar order, with the print button first and the shared
            ' delete and file actions after it.
            Return {FirstAction, MailActions.DeleteMailAction, MailActions.GenerateFileAction}
        End Get
    End Property

    Public Shared Property MailRegistryControllerInstance() As MailRegistryController
        Get
            Return _mailRegistryControllerInstance
        End Get

        Set(ByVal value As MailRegistryController)
            _mailRegistryControllerInstance = value
        End Set
    End Property
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Создание экземляра контроллера.
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal view As IView)
        ' The constructor already stores itself in the shared field, so this assignment only
        ' repeats what New has done.
        _mailRegistryControllerInstance = New MailRegistryController(view)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Конструктор.
    ''' </summary>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Because the constructor registers itself, every way of building a controller replaces
        ' the shared instance, not only CreateInstance.
        _mailRegistryControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Определяет доступность команды
    ''' </summary>
    ''' <param name="commandName">Параметр переданный в кнопку.</param>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
        ' Each listed command starts from whether a procedure is selected, and its Case can only
        ' narrow this value or force it to False.
        Dim lEnabled As Boolean = AMAState.IsProcedureSelected
        Select Case commandName
            ' Creating single letters is switched off in the registry view whatever the selection.
            Case "NewMail"
                lEnabled = False

            Case "ShowMailProps"
                ' Properties need exactly one row, because DoMailProps reads CurrentRow and casts
                ' it to a registry row.
                lEnabled = lEnabled AndAlso AMAState.IsSingle

            Case "DeleteMail"
                lEnabled = lEnabled AndAlso AMAState.IsHasSelection

            Case "Print"
                lEnabled = lEnabled AndAlso AMAState.IsHasSelection

            Case "CreateMailRegistry"
                ' Creating a registry is also switched off in this view whatever the selection.
                lEnabled = False

            ' This empty Case keeps the procedure-selected value, so filtering needs only a chosen
            ' procedure.
            Case "FilterMail"

            ' This label must match, character for character, the command sent by the
            ' generate-file action and the label in DoCommand.
            Case "GenereateFile"
                lEnabled = lEnabled AndAlso AMAState.IsHasSelection

            Case Else
                ' Unlisted commands return the base class decision directly and skip the procedure
                ' check above.
                Return MyBase.EnabledCommand(commandName)

        End Select
        Return lEnabled
    End Function

    ''' <summary>
    ''' Обрабатывает нажатие на кнопки
    ''' </summary>
    ''' <param name="commandName">Параметр переданный в кнопку.</param>
    Public Overrides Sub DoCommand(ByVal commandName As String)
        ' Every dispatch goes through EnabledCommand, so calls made in code, such as Refresh after
        ' the properties dialog, are gated the same way.
        If EnabledCommand(commandName) Then
            ' The cursor is reset in Finally, so an error shown by Alert does not leave the main
            ' form looking busy.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case "GenereateFile"
                        ' Only file generation is handled here; every other command goes to the
                        ' base DoCommand.
                        DoRussianPostGenerateExcel()

                    Case Else
                        MyBase.DoCommand(commandName)

                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Формирование файла для Почты России
    ''' </summary>
    Public Sub GenerateRussianPostFile(manProcId As Guid, registryId As Guid)

        ' In enterprise mode the Create permission in the project group is required, and without
        ' it the method warns and returns. An exception thrown by the check is only logged, and
        ' generation then continues.
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, CommonEmployer.Create) Then
                Alert.Warning(MyBase.AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' Loads every letter attached to the registry. A missing dataset or an empty registry gets
        ' the same message as having no registry chosen.
        Dim mailDs As MailOutDS = MailOutBO.GetMailByMailRegistryID(manProcId, registryId)
        If mailDs Is Nothing OrElse mailDs.MailOut.Count = 0 Then
            MessageBox.Show(GAppContext.Instance.MainForm, "Для формирования файла для Почты России необходимо выбрать почтовый реестр")
            Return
        End If
        ' Takes the first procedure row, so this method expects the lookup to return at least one
        ' row.
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        ' Stays empty when the column is null. It is used in each letter's comment and is passed
        ' to the generator.
        Dim verdictDefId As String = String.Empty
        If Not procedureRow.Isverdict_def_idNull() Then
            verdictDefId = procedureRow.verdict_def_id
        End If
        ' One registry row supplies the payment, mail type, notification and return settings for
        ' all of its letters.
        Dim registryRow As MailRegistryDS.MailRegistryRow = MailRegistryBO.GetById(manProcId, registryId).MailRegistry(0)
        Dim russianPostMailInfoList As New List(Of GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostMailInfo)
        For Each mailRow As MailOutDS.MailOutRow In mailDs.MailOut
            ' The recipient name for the file is read from the letter's sender column.
            Dim recepient_name As String = mailRow.sender
            ' Names longer than 147 characters are first replaced by the linked contact's short
            ' name, when a contact is linked and has one. For example, a 200-character name whose
            ' contact has a 40-character short name becomes those 40 characters.
            If recepient_name.Length > 147 Then
                If Not mailRow.Iscontact_idNull Then
                    Dim _contactDs As ContactDS = ContactBO.GetById(mailRow.contact_id, Nothing)
                    If _contactDs.Contact.Count > 0 AndAlso Not _contactDs.Contact(0).IsshortnameNull Then
                        recepient_name = _contactDs.Contact(0).shortname
                    End If
                End If
            End If
            ' A name still over 147 characters, for instance with no contact, is cut to its first
            ' 146 characters. A name of exactly 147 characters passes unchanged.
            If recepient_name.Length > 147 Then
                recepient_name = recepient_name.Substring(0, 146)
            End If
            ' The stored weight is divided by 1000, so 250 becomes 0.25.
            Dim weight As Decimal = mailRow.weight / 1000.0
            Dim envelopeType As String = String.Empty
            If Not mailRow.Istype_envelopeNull Then
                envelopeType = mailRow.type_envelope
            End If

            ' Matches a space or comma, then г, гсп or нгс in any letter case, then a hyphen and
            ' digits, as in " г-12".
            Dim districtPattern As String = "[ ,](([гГ]|[гГ][сС][пП]|[нН][гГ][сС])(-\d+))"
            Dim districtMatches As String() = (From addressMatch As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(mailRow.sender_address, districtPattern) Select addressMatch.Value).ToArray()
            ' The comment starts as the mail number and the verdict id joined by @, so letter 15
            ' with verdict X gives "15@X".
            Dim commentPostLetter As String = String.Format("{0}@{1}", mailRow.mail_number, verdictDefId)
            For Each districtMatch As String In districtMatches
                ' Each match is removed from the address without its leading separator, and any "
                ' ," left behind is removed; the whole match is added to the comment. For example,
                ' "Москва, г-12" becomes "Москва, " and the comment becomes "15@X  г-12". This
                ' changes only the in-memory row, and nothing in this method saves it.
                mailRow.sender_address = mailRow.sender_address.Replace(districtMatch.Substring(1), "").Replace(" ,", "")
                commentPostLetter &= String.Format(" {0}", districtMatch)
            Next

            Dim russianPostMailInfo As New GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostMailInfo()
            russianPostMailInfo.RecepientAddress = mailRow.sender_address
            russianPostMailInfo.Recepient = recepient_name
            russianPostMailInfo.Weight = weight
            russianPostMailInfo.DeclaredAmount = mailRow.declared_amount
            russianPostMailInfo.Comment = commentPostLetter
            russianPostMailInfo.EnvelopeType = envelopeType
            ' Each text code maps to an enum value; any other code leaves PaymentMethod at its
            ' default.
            Select Case registryRow.type_payment
                Case "franking"
                    russianPostMailInfo.PaymentMethod = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostPaymentMethods.Franking
                Case "stamp"
                    russianPostMailInfo.PaymentMethod = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostPaymentMethods.Stamp
                Case "online_payment_mark"
                    russianPostMailInfo.PaymentMethod = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostPaymentMethods.OnlinePaymentMark
                Case "cashless"
                    russianPostMailInfo.PaymentMethod = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostPaymentMethods.Cashless
            End Select
            ' Types 1, 4 and 2 set an explicit mail type, while 0 and any other value leave
            ' MailType at its default.
            Select Case registryRow.mail_type
                Case 1
                    russianPostMailInfo.MailType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostMailTypes.Package
                Case 4
                    russianPostMailInfo.MailType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostMailTypes.BusinessLetter
                Case 2
                    russianPostMailInfo.MailType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostMailTypes.EMS
                Case 0
            End Select

            russianPostMailInfo.IsSimpleCategory = False
            ' Mail types 0 and 3 mark the item as simple category; all other types keep the False
            ' set just above.
            Select Case registryRow.mail_type
                Case 0, 3

                    russianPostMailInfo.IsSimpleCategory = True
            End Select

            ' An unknown notification code leaves NotificationType at its default.
            Select Case registryRow.type_notification
                Case "without_notice"
                    russianPostMailInfo.NotificationType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostNotificationTypes.WithoutNotice
                Case "simple_notice"
                    russianPostMailInfo.NotificationType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostNotificationTypes.SimpleNotice
                Case "order_notice"
                    russianPostMailInfo.NotificationType = GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostNotificationTypes.OrderedNotice
            End Select
            ' The no-return flag is True only when the column equals 1.
            russianPostMailInfo.IsNoReturn = registryRow.no_return = 1
            russianPostMailInfoList.Add(russianPostMailInfo)
        Next

        ' The file is written to Корреспонденция\Реестры under the procedure folder, and each
        ' level is created if it does not exist.
        Dim folderPath As String = FileStorageBO.GetProcedureFolderPath(manProcId)
        folderPath = System.IO.Path.Combine(folderPath, "Корреспонденция")
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If
        folderPath = System.IO.Path.Combine(folderPath, "Реестры")
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If

        Dim generator As New GARTARO.Data.CS.Documents.RussianPostExcel.RussianPostExcelGeneration()
        ' The registry number and verdict id are passed along with the letter list and the target
        ' folder.
        generator.GenerateFile(MyBase.AMAState.MainForm, russianPostMailInfoList, registryRow.registry_number, verdictDefId, folderPath)
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Toolbar entry for file generation: it runs the same permission check, then builds the file
    ''' for the first selected registry.
    ''' </summary>
    Private Sub DoRussianPostGenerateExcel()
        'Проверяем наличие прав у сотрудника
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If AMAState.SelectedRows IsNot Nothing And AMAState.SelectedRows.Count > 0 Then
            ' When several registries are selected, only the first one is used.
            Dim registryRow As MailRegistryDS.MailRegistryRow = CType(AMAState.SelectedRows(0), Global.OBVEVO.Data.MailRegistryDS.MailRegistryRow)
            GenerateRussianPostFile(AMAState.ManProcId, registryRow.registry_id)
        Else
            MessageBox.Show(GAppContext.Instance.MainForm, "Для формирования файла для Почты России необходимо выбрать почтовый реестр")
        End If

    End Sub

    ''' <summary>
    ''' Opens the registry form. A new registry passes Guid.Empty as its id; otherwise the id comes
    ''' from the current row.
    ''' </summary>
    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim registryId As Guid
        If isNew Then
            registryId = Guid.Empty
        Else
            registryId = CType(AMAState.CurrentRow, MailRegistryDS.MailRegistryRow).registry_id
        End If

        Dim registryForm As New MailRegistryForm(AMAState.ManProcId, registryId, WorkspaceState.CurrentUser.Id, False, isNew)
        ' The file is generated only when the dialog returns OK and the form reports that a save
        ' is needed. The list is refreshed in every case.
        If registryForm.ShowDialog(AMAState.MainForm) = DialogResult.OK AndAlso registryForm.IsSaveRequired Then
            GenerateRussianPostFile(AMAState.ManProcId, registryId)
        End If
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        Try
            ' Deletion requires the Delete permission. As with the other checks, an exception from
            ' the check is only logged and the method continues.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' Collects copies of the selected rows, so they can be marked deleted and saved in one
        ' batch without touching the grid's own rows.
        Dim registryDs As New MailRegistryDS
        Dim registryNames As String = String.Empty
        Dim accountTransactionExists As Boolean
        Dim CreditorClaimExists As Boolean
        Dim russianPostRegistryNames As String = String.Empty
        Dim transactionIds As New List(Of Guid)
        Dim _isSpecialMailRussianPost As Boolean 'Является ли реестр специальным для Почты России

        For Each selectedRow As MailRegistryDS.MailRegistryRow In AMAState.SelectedRows

            ' Builds the list of names for the confirmation text; registries 3 and 7 give "№3,
            ' №7".
            If String.IsNullOrEmpty(registryNames) Then
                registryNames = String.Format("№{0}", selectedRow.registry_number)
            Else
                registryNames = String.Format("{0}, №{1}", registryNames, selectedRow.registry_number)
            End If

            ' A registry counts as sent to Russian Post only when it has a non-empty Russian Post
            ' id and the service can be used right now.
            If Not selectedRow.Isrussian_post_idNull AndAlso Not String.IsNullOrEmpty(selectedRow.russian_post_id) Then
                If RussianPostHelper.CanUseService() Then
                    _isSpecialMailRussianPost = True

                    If String.IsNullOrEmpty(russianPostRegistryNames) Then
                        russianPostRegistryNames = String.Format("№{0}", selectedRow.registry_number)
                    Else
                        russianPostRegistryNames = String.Format("{0}, №{1}", russianPostRegistryNames, selectedRow.registry_number)
                    End If
                End If
            End If

            ' Every non-empty transaction id is collected for deletion. The lookups stop once a
            ' match is found, so the two flags tell whether any selected registry has a linked
            ' expense or claim.
            If CBool(Not selectedRow.Istransaction_idNull AndAlso selectedRow.transaction_id <> Guid.Empty) Then
                transactionIds.Add(selectedRow.transaction_id)
                If Not accountTransactionExists Then
                    Dim lOperations = AccountTransactionBO.GetById(selectedRow.transaction_id, Nothing)
                    If lOperations.AccountTransaction.Any Then accountTransactionExists = True
                End If
                If Not CreditorClaimExists Then
                    Dim claimDs As CreditorRegistryDS = _
                        CreditorClaimBO.GetByTransactionId(selectedRow.transaction_id, Nothing)
                    If claimDs.CreditorClaim.Any Then CreditorClaimExists = True
                End If
            End If

            ' ImportRow copies the row into registryDs, and later changes apply to that copy.
            registryDs.MailRegistry.ImportRow(selectedRow)

        Next

        ' The confirmation may clear both flags by reference. Linked expenses and claims are then
        ' kept, and only the registries and the letters' links are removed.
        If GetConfirmationDeleteMailRegistry(registryDs.MailRegistry.Count, registryNames, accountTransactionExists, CreditorClaimExists) Then
            Dim batchIds As New List(Of String) 'Номер партии почтового реестра
            Dim _newMailEntireDS As New MailOutDS 'Новый датасет для писем

            If _isSpecialMailRussianPost Then
                ' The user's answer replaces the flag. Declining keeps the remote batch and leaves
                ' the letters' Russian Post ids as they are.
                _isSpecialMailRussianPost = Alert.YesNo(AMAState.MainForm, String.Format("Для реестра {1} создана партия отправлений на сайте Почта России.{0}{0}Удалить партию?", vbCrLf, russianPostRegistryNames))
            End If
            ' For each registry, every letter is detached and copied into a single dataset that is
            ' saved later in the transaction.
            For Each registryRow As MailRegistryDS.MailRegistryRow In registryDs.MailRegistry
                Dim registryMailDs As MailOutDS = MailOutBO.GetMailByMailRegistryID(AMAState.ManProcId, registryRow.registry_id)
                For Each mailRow As MailOutDS.MailOutRow In registryMailDs.MailOut

                    ' Russian Post ids are cleared only for registries that carry one, and only
                    ' when the user agreed and the service is usable.
                    If (_isSpecialMailRussianPost AndAlso Not registryRow.Isrussian_post_idNull AndAlso registryRow.russian_post_id <> String.Empty) And RussianPostHelper.CanUseService() Then

                        Dim batchId As String = ResetRussianPostId(mailRow)

                        If Not String.IsNullOrEmpty(batchId) Then
                            batchIds.Add(batchId)
                        End If
                    End If

                    mailRow.Setmail_registry_idNull()
                    _newMailEntireDS.MailOut.ImportRow(mailRow)
                Next

                ' The deletion is logged only when the save-log setting is on and MaxDebtors is 0.
                If OBVEVO.Common.Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    LogRegistryDeletion(registryRow)
                End If

                ' Marks the copied row as deleted; the database delete happens in
                ' MailRegistryBO.UpdateAll below.
                registryRow.Delete()

            Next

            Dim lTransaction As IDbTransaction = Nothing
            Dim lCommitted As Boolean = False
            Try

                ' Expense, claim, letter and registry changes share one ReadCommitted transaction,
                ' so they commit or roll back together.
                lTransaction = OBVEVO.Data.DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

                If accountTransactionExists Then
                    AccountTransactionBO.Delete(transactionIds, lTransaction)
                End If

                If CreditorClaimExists Then
                    ' Expenses found through claim history are deleted before the claims, because
                    ' DeleteCreditorClaims finds the claims by transaction id.
                    DeleteCreditorClaims(transactionIds, lTransaction)
                    CreditorClaimBO.DeleteByTransactionId(transactionIds, lTransaction)
                End If

                ' Letters are saved before registries, so they no longer point at a registry when
                ' its row is removed.
                MailOutBO.UpdateAll(_newMailEntireDS, lTransaction)
                MailRegistryBO.UpdateAll(registryDs, lTransaction)

                lTransaction.Commit()
                ' This flag guards the rollback. If the remote batch deletion fails after the
                ' commit, the finished transaction is not rolled back.
                lCommitted = True
                'Удаляем партию в АПИ Почты России
                If _isSpecialMailRussianPost AndAlso batchIds.Any Then
                    ' The remote deletion runs after the commit. If it fails, the error is shown
                    ' but the database changes stay.
                    RussianPostBatchService.DeleteShipments(batchIds)
                End If
            Catch ex As Exception
                If lTransaction IsNot Nothing AndAlso Not lCommitted Then lTransaction.Rollback()
                Logger.Error(ex)
                Alert.Error(ex.Message, ex)
            End Try

            ' The list is refreshed whether or not the save succeeded.
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    '''     Удаляет записи расходов, связанные с кредиторскими требованиями по истории изменений
    ''' </summary>
    Private Shared Sub DeleteCreditorClaims(ByVal transactionIds As IEnumerable(Of Guid), _
                                            Optional ByVal transaction As IDbTransaction = Nothing)
        'удаляются расходы, привязанные по историям
        Dim lOutcomes As New List(Of Guid)
        ' For each transaction with a claim, this loads the first claim's change history into the
        ' same dataset. It collects outcome ids that are not empty and are not among the ids the
        ' caller deletes itself, then deletes them all in one call.
        For Each transactionId As Guid In transactionIds
            Dim lClaim As CreditorRegistryDS = CreditorClaimBO.GetByTransactionId(transactionId, transaction)
            If lClaim.CreditorClaim.Any Then
                'получаем историю изменений
                CreditorClaimHistoryBO.GetListByClaimID(lClaim.CreditorClaim(0).claim_id, Date.MaxValue, lClaim, transaction)
                For Each outcomeId As Guid In (From historyRow As CreditorRegistryDS.CreditorClaimHistoryRow In lClaim.CreditorClaimHistory _
                                           Where (Not historyRow.Isoutcome_idNull _
                                               AndAlso historyRow.outcome_id <> Guid.Empty _
                                               AndAlso Not transactionIds.Contains(historyRow.outcome_id)) _
                                  Select historyRow.outcome_id)
                    lOutcomes.Add(outcomeId)
                Next
            End If
        Next
        If lOutcomes.Any Then
            AccountTransactionBO.Delete(lOutcomes, transaction)
        End If

    End Sub

    '''<param name="MailRegistrsCnt">Кол-во почтовых регистров</param>
    '''<param name="MailRegistrs">Имена удаляемых регистров</param>
    '''<param name="IsAccountTransaction">Существуют ли связанные операции в расчетах (True/False)</param>
    '''<param name="IsCreditorClaim">Существуют ли связанные кредиторские требования (True/False)</param>
    Private Function GetConfirmationDeleteMailRegistry(ByVal MailRegistrsCnt As Integer, _
                                                            ByVal MailRegistrs As String, _
                                                            ByRef IsAccountTransaction As Boolean, _
                                                            ByRef IsCreditorClaim As Boolean) As Boolean
        ' With no linked expenses or claims, the method skips the custom dialog and asks a plain
        ' yes/no question.
        If IsAccountTransaction OrElse IsCreditorClaim Then
            Dim lMessage As New Text.StringBuilder()
            Dim lOuterTitle, lInnerTitle As String
            Dim lInnerHeight As Integer
            ' The dialog height depends on the message variant, while the line count stays the
            ' same for all of them.
            Dim lInnerLineCount As Integer = 150

            ' The text depends on how many registries there are and whether claims exist. When
            ' claims exist, the claim wording is used even if expenses exist too.
            If MailRegistrsCnt = 1 Then
                If IsCreditorClaim Then
                    lMessage.AppendFormat("Почтовый реестр {0} имеет связанные с ним записи расхода, текущего требования и погашения.",
                        MailRegistrs).AppendLine()
                    lMessage.Append("Удалить связанные записи?")
                    lOuterTitle = "Удалить почтовый реестр"
                    lInnerTitle = "Удалить почтовый реестр и связанный расход, текущее требование и погашение"
                    lInnerHeight = 750
                Else
                    lMessage.AppendFormat("Почтовый реестр {0} имеет связанный расход.", MailRegistrs).AppendLine()
                    lMessage.Append("Удалить связанную запись о расходе?")
                    lOuterTitle = "Удалить почтовый реестр"
                    lInnerTitle = "Удалить почтовый реестр и связанный расход"
                    lInnerHeight = 570
                End If
            Else
                If IsCreditorClaim Then
                    lMessage.AppendFormat("Почтовые реестры {0} имеют связанные записи расходов, текущих требований и погашений.",
                        MailRegistrs).AppendLine()
                    lMessage.Append("Удалить связанные записи?")
                    lOuterTitle = "Удалить почтовые реестры"
                    lInnerTitle = "Удалить почтовые реестры и связанные расходы, текущие требования и погашения"
                    lInnerHeight = 770
                Else
                    lMessage.AppendFormat("Почтовые реестры {0} имеют связанные записи расхода.", MailRegistrs).AppendLine()
                    lMessage.Append("Удалить связанные записи о расходах?")
                    lOuterTitle = "Удалить почтовые реестры"
                    lInnerTitle = "Удалить почтовые реестры и связанные расходы"
                    lInnerHeight = 590
                End If
            End If

            Using lDialog As New FormCustomDialog("Удаление почтового реестра", _
                         lMessage.ToString(), lOuterTitle, lInnerTitle, SystemIcons.Information, _
                         lInnerHeight, lInnerLineCount, True, True)
                lDialog.ShowDialog()
                Select Case lDialog.CustomDialogResult
                    ' The outer choice removes only the registries; clearing both ByRef flags
                    ' makes the caller skip the linked records.
                    Case FormCustomDialog.CustomDialogResults.Outer
                        IsAccountTransaction = False
                        IsCreditorClaim = False
                        Return True

                    ' The inner choice keeps both flags and sends statistics for the
                    ' correspondence section before confirming.
                    Case FormCustomDialog.CustomDialogResults.Inner
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.Correspondence, Nothing)
                        Return True

                    ' Closing the dialog, or any other result, cancels the deletion.
                    Case Else
                        Return False
                End Select
            End Using
        End If

        ' The word ending depends on the count: one gives "запись", more than one gives "записи".
        Return Alert.YesNo(AMAState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(MailRegistrsCnt > 1, _
                                                                                                "и", "ь")))
    End Function


    ''' <summary>
    ''' Returns the letter's Russian Post id as the batch id, or an empty string when it is null or
    ''' blank. It also clears the id and the track number on the row.
    ''' </summary>
    Private Function ResetRussianPostId(mailRow As MailOutDS.MailOutRow) As String
        Dim batchId As String = If(mailRow.Isrussian_post_idNull OrElse String.IsNullOrEmpty(mailRow.russian_post_id), String.Empty, mailRow.russian_post_id)
        mailRow.Setrussian_post_idNull()
        mailRow.Setpost_track_numberNull()
        Return batchId
    End Function

    Protected Overrides Sub DoPrint()
        Try

            ' Printing requires the Create permission. An exception from the check is logged and
            ' printing continues.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If

        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)

        End Try

        ' Prints all selected rows, not only the current one.
        OBVEVO.Reports.BO.ReportBO.PrintMailOutList(AMAState.SelectedRows)
    End Sub


    Private Sub LogRegistryDeletion(registryRow As MailRegistryDS.MailRegistryRow)
        ' Builds text such as "Реестр исх. корреспонденции № 5 наименование: X, дата отправления:
        ' …", leaving out parts whose columns are null.
        Dim _Message As String = "Реестр исх. корреспонденции № " & registryRow.registry_number
        If Not registryRow.Isregistry_nameNull Then _Message &= " наименование: " & registryRow.registry_name
        If Not registryRow.Issend_dateNull Then _Message &= ", дата отправления: " & registryRow.send_date
        Dim lLogsController As New LogsController
        lLogsController.AddLogsToRow(registryRow, _
                                      "Удалена запись ", _
                                      _Message, _
                                      WorkspaceState.CurrentUser.Id, _
                                      AMAState.ManProcId)
        ' The log is saved at once with no transaction, so it is written apart from the deletion
        ' transaction that runs after it.
        lLogsController.SaveLogsToDB(Nothing)
    End Sub

#End Region

End Class

End Namespace
