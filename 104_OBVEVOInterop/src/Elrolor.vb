' Builds and submits bankruptcy-registry (ЕФРСБ) messages from the desktop client. Most public
' entry points follow the same path: load the procedure, manager and debtor datasets; check that
' none is empty; show FormElrolorMessageEdit with a generated text; then fill the ParamsVault of a
' fresh ElrolorActionController and call OpenForm with an action name. Two module fields,
' actionController and form, carry state between calls, so the calls are not independent. Vault
' helpers write into whichever controller NewController last created, and OpenForm re-shows the
' previous form while it still has a title. Text builders such as GetLotInfo, CreateFoundation and
' GetDebtorDS turn rows and bidding JSON into Russian text, printing underscore placeholders where
' values are missing.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports Interop.Elrolor
Imports OBVEVO.Common
Imports System.Web.Script.Serialization
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Biddings
Imports OBVEVO.Domain.Biddings.BiddingLot
Imports OBVEVO.Domain.Efrsb
Imports Interop.Elrolor.Controller
Imports Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree

Namespace OBVEVO.Interop
    ''' <summary>
    ''' Модуль для работы с ЕФРСБ
    ''' </summary>
    Public Module Elrolor

        ''' <summary>
        ''' Logger for this module. PostTradeMessage2 writes bidding-JSON parse failures to it
        ''' before showing the error to the user.
        ''' </summary>
        Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Elrolor))

        ''' <summary>
        ''' Single message form shared by every flow. OpenForm creates it through actionController
        ''' when it is Nothing or has an empty title, and otherwise re-shows this instance. After a
        ''' modal show with an owner, the form is disposed and reset to Nothing, so the next call
        ''' builds a fresh one.
        ''' </summary>
        Private form As FormElrolorPostMessage
        ''' <summary>
        ''' Every helper in this module writes into this controller's ParamsVault. NewController, or
        ''' ElrolorAuth, must run before SetAuthData, SetCaseAndInnData, AddManagerParamsValue,
        ''' SetArbitralDecree or AddDeptorDataToElrolorLib, or the values go to the previous
        ''' controller.
        ''' </summary>
        Private actionController As ElrolorActionController

        Private Const CONST_ACTION_LIABILITY As String = "Привлечь к субсидиарной ответственности"
        ''' <summary>
        ''' Compared verbatim with ProsecutionResult in
        ''' ElrolorChangeCreditorChoiceRightSubsidiaryMessage. Prosecutions with this result are left
        ''' out of that message, so the wording must match the stored text exactly.
        ''' </summary>
        Private Const CONST_ACTION_REFUSAL_OF_LIABILITY As String = "Отказать в привлечении к субсидиарной ответственности"
        Private Const CONST_ACTION_PARTIALLY_LIABILITY As String = "Требование о привлечении к субсидиарной ответственности удовлетворено частично"

        ''' <summary>
        ''' Config file name that NewController uses when ControllerEFRSB.IsNewEFRSB is true. In
        ''' that mode the physical/legal debtor flag is ignored.
        ''' </summary>
        Private Const CONST_ACTION_CONFIG_FILE_NAME As String = "ActionConfig.xml"

        ''' <summary>
        ''' Opens the site login action for a manager, without any debtor or message data in the
        ''' vault.
        ''' </summary>
        Public Sub ElrolorAuth(managerId As Guid)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            ' Row 0 is read without a count check, so managerId must match a stored manager.
            Dim manager As ManagerDS.ManagerRow = dsManager.Manager(0)

            ' Always uses ActionConfigNew.xml, unlike NewController, which picks the file from
            ' IsNewEFRSB and the debtor kind. The vault is cleared explicitly so that only the
            ' login values added by SetAuthData are in it.
            actionController = New ElrolorActionController("ActionConfigNew.xml")
            actionController.ParamsVault.ClearVault()
            SetAuthData(manager)

            ' Called after SetAuthData, so the login action opens with the credentials already in
            ' the vault.
            OpenForm("Вход на сайт ЕФРСБ от имени пользователя")
        End Sub

        ''' <summary>
        ''' Replaces the shared actionController with a new one and returns it; every caller in this
        ''' module ignores the return value and works through the field. File choice: in new EFRSB
        ''' mode, ActionConfig.xml. Otherwise isPhysical True gives ActionConfigPhysicalNew.xml and
        ''' False gives ActionConfigNew.xml.
        ''' </summary>
        Public Function NewController(isPhysical As Boolean) As ElrolorActionController

            Dim configFileName As String
            If ControllerEFRSB.IsNewEFRSB Then
                configFileName = CONST_ACTION_CONFIG_FILE_NAME
            Else
                ' The interpolation joins "ActionConfig", then "Physical" or an empty string, then
                ' "New" and ".xml".
                configFileName = $"ActionConfig{If(isPhysical, "Physical", String.Empty)}{"New"}.{"xml"}"
            End If

            actionController = New ElrolorActionController(configFileName)

            Return actionController

        End Function

        ''' <summary>
        ''' Sends an analytics event, then shows the message-filling UI. actionName labels the event
        ''' and, when a new form is built, selects the action in the controller's config. The event
        ''' label is read from the vault's ProcTypeReadable. Any flow that has not added that name
        ''' sends whatever the vault returns for a missing name.
        ''' </summary>
        Public Sub OpenForm(actionName As String, Optional owner As IWin32Window = Nothing)
            'передача отчета
            OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", actionName, actionController.ParamsVault.GetDataByParamName("ProcTypeReadable"))

            ' A title of String.Empty is treated like having no form at all, so a form whose text
            ' was cleared is replaced by a new one built for actionName.
            If form Is Nothing Then
                form = actionController.OpenFormWithAction(actionName, owner)
            Else
                If form.Text = String.Empty Then
                    form = actionController.OpenFormWithAction(actionName, owner)
                Else
                    ' The earlier form still has a title. Here actionName only labels the
                    ' analytics event, and the existing form is shown again as it is, without
                    ' OpenFormWithAction being called for the new action.
                    If owner Is Nothing Then
                        form.Show()
                        form.Focus()
                    Else
                        ' With an owner, the reused form is shown modally and then disposed, and
                        ' the field is reset, so the next OpenForm call builds a new form.
                        form.ShowDialog(owner)
                        form.Dispose()
                        form = Nothing
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Checks that all three datasets have at least one row, in the order manager, debtor,
        ''' procedure, and shows the same registration prompt for whichever is empty first. Callers
        ''' read row 0 of each dataset only after this returns True.
        ''' </summary>
        Public Function IsElrolorMessageAvailable(ByVal managerDS As ManagerDS, ByVal manProcDS As ManagerProcedureDS, ByVal debtorDS As DeptorDS) As Boolean
            If managerDS.Manager.Count = 0 Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return False
            ElseIf debtorDS.Deptor.Count = 0 Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return False
            ElseIf manProcDS.ManagerProcedure.Count = 0 Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return False
            End If
            Return True

        End Function

        ''' <summary>
        ''' Single-dataset variant, used before the manager and debtor are loaded, because their ids
        ''' come from row 0 of the procedure table.
        ''' </summary>
        Public Function IsElrolorMessageAvailable(ByVal manProcDS As ManagerProcedureDS) As Boolean
            If Not manProcDS.ManagerProcedure.Any() Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Adds the case number from the procedure's verdict_id and the debtor INN.
        ''' AddDeptorDataToElrolorLib adds "inn" again from a freshly loaded debtor row, so flows
        ''' that call both add it twice.
        ''' </summary>
        Public Sub SetCaseAndInnData(ByVal debtorRow As DeptorDS.DeptorRow, ByVal procRow As ManagerProcedureDS.ManagerProcedureRow)
            actionController.ParamsVault.AddData("CaseNumber", procRow.verdict_id)
            actionController.ParamsVault.AddData("inn", debtorRow.inn)
        End Sub

        ''' <summary>
        ''' Adds the manager's correspondence address and e-mail. Nothing is added unless both rows
        ''' are present; a null c_address becomes an empty string.
        ''' </summary>
        Public Sub AddManagerParamsValue(ByVal managerRow As ManagerDS.ManagerRow, ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow)
            If (managerRow IsNot Nothing) AndAlso (manProcRow IsNot Nothing) Then
                'Адрес для корреспонденции
                actionController.ParamsVault.AddData("CorAddressAU",
                                               If(managerRow.Isc_addressNull, String.Empty, managerRow.c_address))

                'email
                Dim email As String = manProcRow.manager_email
                ' The procedure-level e-mail takes precedence. For example, an empty manager_email
                ' with a non-null manager e-mail sends the manager's e-mail, and when both are
                ' null or empty an empty string is sent.
                If String.IsNullOrEmpty(email) Then
                    email = If(managerRow.IsemailNull, String.Empty, managerRow.email)
                End If
                actionController.ParamsVault.AddData("EMailAU", email)
            End If
        End Sub

        ''' <summary>
        ''' Notice of receipt for one creditor statement. The creditor is turned into an unsaved
        ''' contact row, so the same claim adapter and claim converter used for registry claims can
        ''' be fed from the statement. Nothing is put into the vault until the edit dialog returns
        ''' OK. The controller is created only then, so cancelling leaves the previous controller
        ''' untouched.
        ''' </summary>
        Public Sub PostDemandMessage(manProcId As Guid,
                                     creditorStatement As Global.GARTARO.CreditorRegistry.Models.CreditorStatementInfo,
                                     Optional mainForm As IWin32Window = Nothing)


            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If IsElrolorMessageAvailable(dsManProc) Then

                ' The manager and debtor ids come from this procedure row, which is why the
                ' single-dataset check has to pass first.
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
                Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

                If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                    Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                    Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                    ' The row comes from a throwaway ContactDS and is not added to its table here.
                    ' It only carries names and identifiers for the message text.
                    Dim contact As ContactDS.ContactRow = (New ContactDS).Contact.NewContactRow

                    ' An organization keeps its whole name in lastname, while a person's name is
                    ' split into parts by FillContactRowBySplittedFIO. Both keep the unsplit name
                    ' in ContactFullName, and both get INN and OGRN from the statement below.
                    If creditorStatement.CreditorIsOrganization Then
                        contact.lastname = creditorStatement.CreditorName
                        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                        contact.ContactFullName = creditorStatement.CreditorName
                    Else
                        Controller.CreditorClaim.ReceivingClaimMessageControllerForClaimStatement.FillContactRowBySplittedFIO(creditorStatement.CreditorName, contact)
                        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
                        contact.ContactFullName = creditorStatement.CreditorName
                    End If

                    contact.inn = creditorStatement.CreditorINN
                    contact.ogrn = creditorStatement.CreditorOGRN

                    ' Maps the statement fields onto the claim model one to one; ContactRow links
                    ' the claim to the contact built above.
                    Dim claimInfo As New Model.CreditorClaim.CreditorClaimInfo With {
                        .Id = creditorStatement.Id,
                        .ReceivingDate = creditorStatement.ReceiptDate,
                        .Sum = creditorStatement.ClaimSum,
                        .StatedClaimAmount = creditorStatement.StatedClaimAmount,
                        .OccurrenceReason = creditorStatement.ReasonDocName,
                        .OccurrenceReasonDocNumber = creditorStatement.ReasonDocNumber,
                        .OccurenceReasonDocDate = creditorStatement.ReasonDocDate,
                        .ContactRow = contact
                    }

                    ' Wrapped in a one-item list because the vault's claim converter takes a
                    ' sequence, while the adapter takes the single claim.
                    Dim claims As New List(Of Model.CreditorClaim.CreditorClaimInfo)
                    claims.Add(claimInfo)

                    Dim messageText = String.Empty

                    Dim messageAdapter = New MessageAdapters.ClaimMessageAdapterForCreditorStatement(
                        manProcRow,
                        managerRow,
                        debtorRow,
                        Model.MessageType.ReceivingCreditorDemand2,
                        claimInfo
                    )

                    ' False is passed as the second editor argument here and in every other
                    ' adapter-based flow in this module except DoElrolorUnimplementedMessage,
                    ' which passes True.
                    Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование уведомления о получении требования кредитора")
                    If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                        ' The text as edited by the user, not the adapter's original, is what is
                        ' sent.
                        messageText = editForm.GetMessageText
                        ' The debtor kind only matters when IsNewEFRSB is false, where it picks
                        ' the physical or legal config file.
                        NewController(DeptorBO.IsPhysical(debtorRow))
                        SetAuthData(managerRow)
                        SetCaseAndInnData(debtorRow, manProcRow)
                        AddManagerParamsValue(managerRow, manProcRow)

                        ' MessageType is resolved from ReceivingCreditorDemand2, the same enum
                        ' value the adapter was built with, so the generated text and the
                        ' submitted type refer to one message kind.
                        actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.ReceivingCreditorDemand2))
                        actionController.ParamsVault.AddData("MessageText", messageText)
                        ' Claims is converted from the one-item list, so the submitted data holds
                        ' a single claim entry.
                        actionController.ParamsVault.AddData("Claims", Controller.ControllerEFRSB.GetConvertedClaimsForEfrsbReceivingMessage(claims))

                        'в метод передается единственное требование, в нем отображается одна таблица. метод самодостаточен
                        Controller.ControllerEFRSB.GetConvertedClaimsForEfrsbReceivingMessage(claims) 'не удалять

                        ' The action name is the notice title, identical in all three
                        ' PostDemandMessage overloads.
                        OpenForm("Уведомление о получении требования кредитора")
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Notice of receipt for claims chosen in a creditor picker. GetCreditorClaimModel groups
        ''' the selection into a dictionary whose values are claim lists. The whole dictionary goes
        ''' to ClaimMessageAdapter2 and to the claim converter.
        ''' </summary>
        Public Sub PostDemandMessage(manProcId As Guid,
                                     selectedCreditor As List(Of OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb.CreditorSelectForEfrsbInfo),
                                     Optional mainForm As IWin32Window = Nothing)


            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If IsElrolorMessageAvailable(dsManProc) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
                Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

                If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                    Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                    Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                    Dim dictResult = Controller.InclusionClaimMessageController.GetCreditorClaimModel(selectedCreditor)

                    'contact
                    Dim dsContact As New ContactDS
                    ' Flattens all groups and attaches a contact row to each claim. Contacts are
                    ' cached in one ContactDS: a claim whose contact is already there reuses that
                    ' row; otherwise the contact is merged in from ContactBO and looked up again.
                    ' For example, three claims from two creditors cost two database reads. An id
                    ' with no stored contact leaves ContactRow as Nothing.
                    For Each claim In dictResult.Values.SelectMany(Function(p) p).ToList
                        Dim contactRow As ContactDS.ContactRow = dsContact.Contact.FindBycontact_id(claim.ContactId)
                        If contactRow Is Nothing Then
                            dsContact.Merge(ContactBO.GetById(claim.ContactId))
                            contactRow = dsContact.Contact.FindBycontact_id(claim.ContactId)
                        End If

                        claim.ContactRow = contactRow
                    Next

                    Dim messageText = String.Empty

                    ' The grouped dictionary, not a flattened list, is passed to the adapter.
                    Dim messageAdapter = New MessageAdapters.ClaimMessageAdapter2(manProcRow, managerRow, debtorRow, Model.MessageType.ReceivingCreditorDemand2, dictResult)

                    Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование уведомления о получении требования кредитора")
                    If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                        messageText = editForm.GetMessageText
                        ' Controller creation waits until the editor returns OK, as in the
                        ' statement overload.
                        NewController(DeptorBO.IsPhysical(debtorRow))
                        SetAuthData(managerRow)
                        SetCaseAndInnData(debtorRow, manProcRow)
                        AddManagerParamsValue(managerRow, manProcRow)

                        actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.ReceivingCreditorDemand2))
                        actionController.ParamsVault.AddData("MessageText", messageText)
                        ' The dictionary overload of the converter receives the same grouped
                        ' claims the adapter used.
                        actionController.ParamsVault.AddData("Claims", Controller.ControllerEFRSB.GetConvertedClaimsForEfrsbReceivingMessage(dictResult))
                        OpenForm("Уведомление о получении требования кредитора")
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Notice of receipt for a claim opened from the creditor registry. registryDS must hold at
        ''' least one CreditorClaim row. The first claim row drives the lookup, and every claim
        ''' found gets the single contact of the registry entry.
        ''' </summary>
        Public Sub PostDemandMessage(manProcId As Guid,
                                     registryDS As CreditorRegistryDS,
                                     Optional mainForm As IWin32Window = Nothing)

            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If IsElrolorMessageAvailable(dsManProc) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
                Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

                If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                    Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                    Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                    ' When the caller passed only claim rows, the registry row is loaded into the
                    ' same dataset by the first claim's registry_id, so CreditorRegistry(0) below
                    ' is filled either way.
                    If Not registryDS.CreditorRegistry.Any Then
                        CreditorRegistryBO.GetById(registryDS.CreditorClaim(0).registry_id, registryDS)
                    End If

                    Dim claims As IEnumerable(Of Model.CreditorClaim.CreditorClaimInfo)

                    ' Claims in the building-debtor queue come from TryGetBuildingClaims; every
                    ' other queue uses TryGetClaims. Both start from the procedure id and the
                    ' first claim row.
                    If registryDS.CreditorRegistry(0).queue = Model.CreditorClaim.CreditorClaimQueue.Building_Debtor Then
                        claims = Controller.CreditorClaim.ReceivingClaimMessageController.TryGetBuildingClaims(manProcId, registryDS.CreditorClaim(0))
                    Else
                        claims = Controller.CreditorClaim.ReceivingClaimMessageController.TryGetClaims(manProcId, registryDS.CreditorClaim(0))
                    End If

                    'contact
                    Dim contactRow As ContactDS.ContactRow =
                        ContactBO.GetById(registryDS.CreditorRegistry(0).contact_id).Contact(0)
                    ' Every claim gets the contact of the registry row. That contact must exist,
                    ' because Contact(0) is read without a count check.
                    For Each cc In claims
                        cc.ContactRow = contactRow
                    Next

                    Dim messageText = String.Empty

                    ' ClaimMessageAdapter takes the claim sequence directly, unlike the picker
                    ' overload, which passes a grouped dictionary.
                    Dim messageAdapter = New MessageAdapters.ClaimMessageAdapter(manProcRow, managerRow, debtorRow, Model.MessageType.ReceivingCreditorDemand2, claims)

                    Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование уведомления о получении требования кредитора")
                    If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                        messageText = editForm.GetMessageText
                        NewController(DeptorBO.IsPhysical(debtorRow))
                        SetAuthData(managerRow)
                        SetCaseAndInnData(debtorRow, manProcRow)
                        AddManagerParamsValue(managerRow, manProcRow)

                        actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.ReceivingCreditorDemand2))
                        actionController.ParamsVault.AddData("MessageText", messageText)
                        ' The sequence overload of the converter gets the same claims that fed the
                        ' adapter, so the text and the submitted claim table come from one set.
                        actionController.ParamsVault.AddData("Claims", Controller.ControllerEFRSB.GetConvertedClaimsForEfrsbReceivingMessage(claims))

                        OpenForm("Уведомление о получении требования кредитора")
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Message on inclusion of claims in the registry. It loads the claims for the first
        ''' registry claim, lets CheckAndShowAlert stop the flow, and normalises the queue and part
        ''' numbers of each claim. Only after the edit dialog returns OK does it build a new
        ''' controller and fill it.
        ''' </summary>
        Public Sub PostInclusionClaimMessage(ByVal manProcId As Guid,
                                             ByVal registryDS As CreditorRegistryDS,
                                             Optional owner As IWin32Window = Nothing)

            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            If IsElrolorMessageAvailable(dsManProc) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
                Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

                If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                    Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                    Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                    ' Same registry-row fallback as in the registry overload of PostDemandMessage,
                    ' so registryDS must contain at least one CreditorClaim row.
                    If Not registryDS.CreditorRegistry.Any Then
                        CreditorRegistryBO.GetById(registryDS.CreditorClaim(0).registry_id, registryDS)
                    End If

                    ' Claims are looked up from the first claim row, the procedure id and the
                    ' registry contact.
                    Dim claims = Controller.InclusionClaimMessageController.TryGetClaims(registryDS.CreditorClaim(0), manProcId, registryDS.CreditorRegistry(0).contact_id)

                    ' When CheckAndShowAlert returns False, the method ends without any dialog or
                    ' vault change; what the user sees is decided inside that controller.
                    If Controller.InclusionClaimMessageController.CheckAndShowAlert(claims, registryDS.CreditorClaim(0), manProcId, registryDS.CreditorRegistry(0).contact_id, owner) Then

                        Dim contactRow As ContactDS.ContactRow =
                            ContactBO.GetById(registryDS.CreditorRegistry(0).contact_id).Contact(0)

                        ' Read once for the debtor and copied onto every claim in the loop.
                        Dim isBuilderDebtor As Boolean = DeptorBO.IsBuilder(manProcRow.deptor_id)
                        For Each claim In claims
                            ' Part is reset before the queue is remapped, so this test still sees
                            ' the original Trade queue. Worked cases: Trade with Part 2 becomes
                            ' Part 0 and queue Temporary; Current with Part 1 becomes queue
                            ' Temporary but keeps Part 1; Temporary with Part 1 becomes Part 0.
                            If claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Temporary OrElse claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Trade Then
                                claim.Part = 0
                            End If
                            '42 и все текущие - все 41 очередь
                            If claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Trade OrElse
                                   claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Current OrElse
                                   claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Current2 Then
                                claim.Queue = Model.CreditorClaim.CreditorClaimQueue.Temporary
                            End If
                            claim.ContactRow = contactRow
                            claim.IsBuilderDebtor = isBuilderDebtor

                            '1 часть с параметрами обязательств
                            '3 часть - основания возникновения обязательства
                            If claim.Part = 1 AndAlso (Not claim.ClaimRefId = Guid.Empty) Then
                                claim.Part = 3
                            End If
                        Next

                        Dim messageText = String.Empty

                        ' CreditorsDemandRegistered drives the generated text here, and below it
                        ' drives the MessageType and the action name.
                        Dim messageAdapter As New MessageAdapters.ClaimMessageAdapter(manProcRow,
                                                                                    managerRow,
                                                                                    debtorRow,
                                                                                    Model.MessageType.CreditorsDemandRegistered,
                                                                                    claims)

                        Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о включении заявленных требований в реестр")
                        If editForm.ShowDialog(owner) = DialogResult.OK Then
                            messageText = editForm.GetMessageText

                            ' Controller creation waits until OK, as in the demand flows, so
                            ' cancelling leaves the vault of the previous controller as it was.
                            NewController(DeptorBO.IsPhysical(debtorRow))
                            SetAuthData(managerRow)
                            SetCaseAndInnData(debtorRow, manProcRow)
                            AddManagerParamsValue(managerRow, manProcRow)

                            actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.CreditorsDemandRegistered))
                            actionController.ParamsVault.AddData("MessageText", messageText)
                            ' Uses GetConvertedClaimsForEfrsbMessage, not the receiving-message
                            ' converter used by the demand flows.
                            actionController.ParamsVault.AddData("Claims", Controller.ControllerEFRSB.GetConvertedClaimsForEfrsbMessage(claims))

                            ' The action name comes from GetMessageName for the message type
                            ' instead of being written out.
                            OpenForm(Model.MessageTypeExtension.GetMessageName(Model.MessageType.CreditorsDemandRegistered))
                        End If

                    End If


                End If
            End If

        End Sub

        ''' <summary>
        ''' Message on extension of the procedure. Unlike the demand flows, the controller, auth,
        ''' case and debtor data are filled before the edit dialog. Cancelling therefore leaves a
        ''' new controller with partial data, and no form is opened.
        ''' </summary>
        Public Sub ElrolorProcedureExtensionMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)

            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            ' The procedure is looked up by manager, procedure and debtor ids together, not by a
            ' procedure-row id.
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                ' Debtor data is reloaded inside the helper by debtorId, not taken from the row
                ' loaded above.
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim messageText = String.Empty
                ' The last adapter argument is Nothing here and in every BaseMessageAdapter call
                ' in this module; the decree type ArbitralDecree29 is what distinguishes this
                ' message.
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(
                    Model.MessageType.ArbitralDecree, manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.ArbitralDecree29, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о продлении процедуры")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    Dim actDate As String = String.Empty
                    ' The decree date text is derived from the procedure's continuation-history
                    ' JSON by GetActualCourtDocDateString. With no history it stays empty.
                    If Not manProcRow.Isprocedure_continue_history_jsonNull Then
                        actDate = MessageTextGenerationController.GetActualCourtDocDateString(manProcRow.procedure_continue_history_json)
                    End If

                    Dim continueDate As String = String.Empty
                    If Not manProcRow.Isprocedure_continueNull Then
                        ' Formatted with a fixed dd.MM.yyyy pattern, so the day-month-year order
                        ' does not depend on the current culture.
                        continueDate = manProcRow.procedure_continue.ToString("dd.MM.yyyy")
                    End If

                    Dim court As String = String.Empty
                    ' The court name is the lastname of the procedure's court contact. A null
                    ' contact id, a missing contact row or an empty lastname leaves it empty.
                    If Not manProcRow.Iscontact_idNull Then
                        Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                        If dsContact.Contact.Any Then
                            Dim contact As ContactDS.ContactRow = dsContact.Contact(0)
                            If Not String.IsNullOrEmpty(contact.lastname) Then
                                court = contact.lastname
                            End If
                        End If
                    End If

                    Dim decreeType As String = "о продлении срока процедуры"
                    ' The manager's address and e-mail are added only after OK, unlike the debtor
                    ' data added above.
                    AddManagerParamsValue(managerRow, manProcRow)
                    ' GetCourtDecision maps this exact text to ProcedureTermExtension.
                    ' SetArbitralDecree then serialises it together with the procedure's dates
                    ' into ArbitralDecreeModel.
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))

                    ' ProcTypeReadable also becomes the label of the analytics event that OpenForm
                    ' sends.
                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", actDate)
                    actionController.ParamsVault.AddData("ContinueDate", continueDate)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о продлении процедуры"))

                    OpenForm("Заполнение сообщения на ЕФРСБ о продлении процедуры")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Message on the court act approving the manager. As in the extension flow, the controller
        ''' and debtor data are filled before the edit dialog.
        ''' </summary>
        Public Sub ElrolorStatementAUMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)
            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(
                    Model.MessageType.ArbitralDecree, manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.ArbitralDecree4, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о судебном акте")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    ' The decree date defaults to assigned_manager_date and is replaced by the
                    ' resolute-part date when that column is set. ToShortDateString follows the
                    ' current culture.
                    Dim actDate As String = manProcRow.assigned_manager_date.ToShortDateString
                    If Not manProcRow.Isassigned_manager_resoluteNull Then
                        actDate = manProcRow.assigned_manager_resolute.ToShortDateString
                    End If

                    Dim decreeType As String = "об утверждении арбитражного управляющего"
                    AddManagerParamsValue(managerRow, manProcRow)
                    ' GetCourtDecision maps this text to ArbitrationManagerApproval.
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", actDate)
                    actionController.ParamsVault.AddData("ManagerType",
                                                   ManagerTitleController.GetTitle(manProcRow))
                    actionController.ParamsVault.AddData("MessageType",
                                                   Controller.ControllerEFRSB.GetMessageType("Сообщение об утверждении АУ"))

                    OpenForm("Заполнение сообщения на ЕФРСБ о судебном акте")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the bracketed description of a physical debtor used in CreateFoundation, in this
        ''' shape: "NAME (дата рождения: X г., место рождения: Y, СНИЛС Z, ИНН W, регистрация по
        ''' месту жительства: ADDR) ". The optional death date, ОГРНИП and previous names are
        ''' inserted where they apply. Missing fields become underscore placeholders through
        ''' CheckDBNull.
        ''' </summary>
        Private Function GetDebtorDS(debtorRow As DeptorDS.DeptorRow, isPhysical As Boolean, Optional hasDeathDate As Boolean = False) As String
            Dim debtorName As String = StringUtils.FullName(
                ManagerProcedureBO.CheckDBNull(debtorRow, "first_name", String.Empty),
                ManagerProcedureBO.CheckDBNull(debtorRow, "middle_name", String.Empty),
                ManagerProcedureBO.CheckDBNull(debtorRow, "last_name", String.Empty)
            )
            ' Physical debtors get the nominative case and others the genitive. CreateFoundation
            ' reaches this method with isPhysical True, so the name there comes out nominative.
            Dim debtorPadezh As Domain.Declension.Padezh = If(isPhysical, Domain.Declension.Padezh.Nominative, Domain.Declension.Padezh.Genitive)

            ' Declension runs only when at least one name part is present; otherwise the
            ' placeholder is kept.
            Dim fullName As String = "____________"
            If Not String.IsNullOrEmpty(debtorName) Then
                fullName = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(debtorRow), debtorPadezh)
            End If

            Dim result As New Text.StringBuilder()
            result.Append(fullName)
            ' The birth date is printed as CheckDBNull returns it, with a placeholder for DBNull.
            result.AppendFormat(" (дата рождения: {0} г.", ManagerProcedureBO.CheckDBNull(debtorRow, "date_birth", "____________"))
            result.AppendFormat(", место рождения: {0}", ManagerProcedureBO.CheckDBNull(debtorRow, "place_birth", "____________"))
            ' The death date appears only when the caller asks for it; CreateFoundation does so
            ' for the DeceasedDebtor procedure type.
            If hasDeathDate Then
                result.AppendFormat(", дата смерти: {0} г.", ManagerProcedureBO.CheckDBNull(debtorRow, "date_death", "____________"))
            End If
            result.AppendFormat(", СНИЛС {0}", ManagerProcedureBO.CheckDBNull(debtorRow, "snils", "________________"))
            result.AppendFormat(", ИНН {0}", ManagerProcedureBO.CheckDBNull(debtorRow, "inn", "____________"))

            ' ОГРНИП is printed only when the column is non-null and non-empty.
            If Not debtorRow.IsogrnNull AndAlso Not String.IsNullOrEmpty(debtorRow.ogrn) Then
                result.AppendFormat(", ОГРНИП {0}", debtorRow.ogrn)
            End If

            ' The address counts as empty only when post index, region, city and street are all
            ' empty. In that case the label switches to actual residence and region2 is printed
            ' instead of the composed address.
            Dim isEmptyAddress As Boolean = String.IsNullOrEmpty(debtorRow.post_index) AndAlso
                                            String.IsNullOrEmpty(debtorRow.region1) AndAlso
                                            String.IsNullOrEmpty(debtorRow.city) AndAlso
                                            String.IsNullOrEmpty(debtorRow.a_address)
            result.Append(IIf(isEmptyAddress, ", фактическое место жительства: ", ", регистрация по месту жительства: "))
            ' A deregistered debtor gets the deregistration-by-death text whatever the address
            ' fields hold, but keeps the label chosen above.
            If debtorRow.deregistred Then
                result.Append("снят с регистрации в связи со смертью")
            Else
                If isEmptyAddress Then
                    result.Append(debtorRow.region2)
                Else
                    result.Append(StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address))
                End If
            End If

            Dim debtorPreviousFIO As String = GetDebtorPreviousFIO(debtorRow)
            If Not String.IsNullOrEmpty(debtorPreviousFIO) Then
                result.AppendFormat(", {0}", debtorPreviousFIO)
            End If

            ' Closes the bracket and leaves a trailing space, so the procedure sentence in
            ' CreateFoundation can follow directly.
            Return result.Append(") ").ToString()
        End Function

        ''' <summary>
        ''' Returns the previous-names phrase for the debtor, or an empty string when the row is
        ''' Nothing or previous_fio_list is null. The phrase itself is built by
        ''' PreviousFIOFormulation from the row.
        ''' </summary>
        Private Function GetDebtorPreviousFIO(debtorRow As DeptorDS.DeptorRow) As String
            If debtorRow Is Nothing Then
                Return String.Empty
            End If

            Dim currentFIO As New Domain.Debtor.DebtorFIO()
            currentFIO.Lastname = debtorRow.last_name
            currentFIO.Firstname = debtorRow.first_name
            currentFIO.Middlename = debtorRow.middle_name

            If Not debtorRow.Isprevious_fio_listNull Then
                Dim listPreviousFIO = New JavaScriptSerializer().Deserialize(Of List(Of Domain.Debtor.DebtorFIO))(debtorRow.previous_fio_list)

                Return BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow)
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Trade notice built from bidding JSON. The bidding object is the first element of the
        ''' procedure's json_biddings, or the parsed jsonBidding argument when one is given. It is
        ''' late-bound: JavaScriptSerializer returns Dictionary(Of String, Object) for JSON objects
        ''' and Object() for arrays, and the code indexes them by Russian key names.
        ''' </summary>
        Public Sub PostTradeMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window, Optional ByVal jsonBidding As String = "")
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                ' The controller, auth, case and debtor data are all set before the bidding JSON
                ' is read or any dialog is shown.
                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                ' Declared without a type, so every member access below is late-bound and a wrong
                ' key or shape fails only at run time.
                Dim biddingObject

                If jsonBidding.Equals(String.Empty) Then
                    Dim json = New JavaScriptSerializer().DeserializeObject(manProcRow.json_biddings)
                    ' A non-null parse of json_biddings is indexed as an array and its first
                    ' element taken. A null parse leaves biddingObject Nothing, which later
                    ' selects the placeholder text and the empty auction fields.
                    If json IsNot Nothing Then
                        biddingObject = json(0)
                    Else
                        biddingObject = json
                    End If
                Else
                    ' A caller-supplied bidding JSON is used directly as the bidding object,
                    ' without taking an array element.
                    biddingObject = New JavaScriptSerializer().DeserializeObject(jsonBidding)
                End If

                Dim manProcType = ManagerTitleController.GetProcedureType(manProcRow)

                Dim lotInfo As String
                ' The account-selection dialog decides the payment details. Yes passes the chosen
                ' deposit and remainder accounts to GetLotInfo; No passes Nothing for both, so
                ' placeholders are printed. Any other result ends the method before the editor,
                ' with the controller already filled with debtor data.
                Dim formDebtorAccountSelect = New FormDebtorAccountSelect(manProcRow.manproc_id)

                formDebtorAccountSelect.ShowDialog(mainForm)

                If formDebtorAccountSelect.DialogResult = DialogResult.Yes Then
                    lotInfo = Elrolor.GetLotInfo(biddingObject, managerRow.c_address, manProcRow, debtorRow, isPhysical, formDebtorAccountSelect._markingDebtorAccount, formDebtorAccountSelect._debtorAccountForRest)
                ElseIf formDebtorAccountSelect.DialogResult = DialogResult.No Then
                    lotInfo = Elrolor.GetLotInfo(biddingObject, managerRow.c_address, manProcRow, debtorRow, isPhysical, Nothing, Nothing)
                Else
                    Return
                End If

                Dim messageText = String.Empty
                ' The adapter receives the lot text built above as its prefilled body.
                Dim messageAdapter = New MessageAdapters.TradeMessageAdapter(manProcRow, managerRow, debtorRow, lotInfo)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о проведении торгов")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("TradeMessage", messageText)
                    ' In this flow TradeRuleMessage comes from ManagerProcedureBO, while
                    ' PostTradeMessage2 takes it from the bidding message.
                    actionController.ParamsVault.AddData("TradeRuleMessage", ManagerProcedureBO.GetTradeRuleMessage)
                    If Not biddingObject Is Nothing Then
                        ' Each section is looked up only if its key is present, and each date or
                        ' time only if the section has that key. A missing one becomes an empty
                        ' string.
                        Dim beginFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_приёма_заявок"), biddingObject("Начало_приёма_заявок"), Nothing)
                        Dim endFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Окончание_приёма_заявок"), biddingObject("Окончание_приёма_заявок"), Nothing)
                        Dim beginAuction As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_торгов"), biddingObject("Начало_торгов"), Nothing)
                        Dim etp As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("ЭТП"), biddingObject("ЭТП"), Nothing)
                        ' For example, a section with дата D and время T under
                        ' Начало_приёма_заявок gives DateBeginFilling D and TimeBeginFilling T.
                        actionController.ParamsVault.AddData("DateBeginFilling", If(beginFilling IsNot Nothing AndAlso beginFilling.ContainsKey("дата"), beginFilling("дата"), String.Empty))
                        actionController.ParamsVault.AddData("TimeBeginFilling", If(beginFilling IsNot Nothing AndAlso beginFilling.ContainsKey("время"), beginFilling("время"), String.Empty))
                        actionController.ParamsVault.AddData("DateEndFilling", If(endFilling IsNot Nothing AndAlso endFilling.ContainsKey("дата"), endFilling("дата"), String.Empty))
                        actionController.ParamsVault.AddData("TimeEndFilling", If(endFilling IsNot Nothing AndAlso endFilling.ContainsKey("время"), endFilling("время"), String.Empty))
                        actionController.ParamsVault.AddData("AuctionDate", If(beginAuction IsNot Nothing AndAlso beginAuction.ContainsKey("дата"), beginAuction("дата"), String.Empty))
                        actionController.ParamsVault.AddData("AuctionTime", If(beginAuction IsNot Nothing AndAlso beginAuction.ContainsKey("время"), beginAuction("время"), String.Empty))
                        ' Only the exact text "Публичное предложение" gives PublicOffer; every
                        ' other form of trade is sent as Open. The Форма_торгов key is read
                        ' without a ContainsKey check, so the bidding object must carry it.
                        If biddingObject("Форма_торгов").Equals("Публичное предложение") Then
                            actionController.ParamsVault.AddData("AuctionType", Domain.Biddings.BiddingType.PublicOffer)
                        Else
                            actionController.ParamsVault.AddData("AuctionType", BiddingType.Open)
                        End If
                        If etp IsNot Nothing Then
                            ' The platform id comes from the ЭТП section, or 0 when that section
                            ' is absent.
                            actionController.ParamsVault.AddData("AuctionLocation", etp("id"))
                        Else
                            actionController.ParamsVault.AddData("AuctionLocation", 0)
                        End If

                        ' Lots are serialised back to JSON for the controller. The Лоты key is
                        ' read without a check, so it must exist.
                        actionController.ParamsVault.AddData("AuctionLot", New JavaScriptSerializer().Serialize(biddingObject("Лоты")))

                    Else
                        ' Without a bidding object, every auction field is sent empty, with
                        ' location 0 and type Open.
                        actionController.ParamsVault.AddData("DateBeginFilling", String.Empty)
                        actionController.ParamsVault.AddData("TimeBeginFilling", String.Empty)
                        actionController.ParamsVault.AddData("DateEndFilling", String.Empty)
                        actionController.ParamsVault.AddData("TimeEndFilling", String.Empty)
                        actionController.ParamsVault.AddData("AuctionDate", String.Empty)
                        actionController.ParamsVault.AddData("AuctionTime", String.Empty)
                        actionController.ParamsVault.AddData("AuctionLocation", 0)
                        actionController.ParamsVault.AddData("AuctionLot", String.Empty)
                        actionController.ParamsVault.AddData("AuctionType", BiddingType.Open)
                    End If

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о проведении торгов"))

                    actionController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow))

                    OpenForm("Проведение торгов")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Copies a structured BiddingData message into the vault's auction fields. Each combined
        ''' date-and-time string is split at spaces and needs at least two parts. For example, "D
        ''' 10:00" gives date D and time 10:00; a string with no space leaves both empty, and any
        ''' third part is ignored.
        ''' </summary>
        Private Sub LoadAuctionInfo(data As BiddingData)
            If data IsNot Nothing AndAlso data.Message IsNot Nothing Then
                Dim info = data.Message

                'дата начала приема заявок 
                Dim dateStartTradeApplications = String.Empty
                Dim timeStartTradeApplications = String.Empty
                Dim dateEndTradeApplications = String.Empty
                Dim timeEndTradeApplications = String.Empty
                Dim auctionDate = String.Empty
                Dim auctionTime = String.Empty

                If Not String.IsNullOrEmpty(info.DateBeginFilling) Then
                    ' Split on a single space: index 0 is the date and index 1 the time.
                    Dim arr = info.DateBeginFilling.Split(" ")
                    If arr.Length >= 2 Then
                        dateStartTradeApplications = arr(0)
                        timeStartTradeApplications = arr(1)
                    End If
                End If

                If Not String.IsNullOrEmpty(info.DateEndFilling) Then
                    Dim arr = info.DateEndFilling.Split(" ")
                    If arr.Length >= 2 Then
                        dateEndTradeApplications = arr(0)
                        timeEndTradeApplications = arr(1)
                    End If
                End If


                If Not String.IsNullOrEmpty(info.AuctionDateTime) Then
                    Dim arr = info.AuctionDateTime.Split(" ")
                    If arr.Length >= 2 Then
                        auctionDate = arr(0)
                        auctionTime = arr(1)
                    End If
                End If

                actionController.ParamsVault.AddData("DateBeginFilling", dateStartTradeApplications)
                actionController.ParamsVault.AddData("TimeBeginFilling", timeStartTradeApplications)
                actionController.ParamsVault.AddData("DateEndFilling", dateEndTradeApplications)
                actionController.ParamsVault.AddData("TimeEndFilling", timeEndTradeApplications)
                actionController.ParamsVault.AddData("AuctionDate", auctionDate)
                actionController.ParamsVault.AddData("AuctionTime", auctionTime)

                'торговая площадка

                Dim doubleType = 0

                If Not String.IsNullOrEmpty(info.TradeType) Then
                    ' The trade-type text maps to the integer sent as AuctionType: open auction 0,
                    ' closed auction 1, open tender 2, closed tender 3, public offer 4, closed
                    ' public offer 5. Empty or unknown text gives 0, the same value as open
                    ' auction.
                    Select Case info.TradeType
                        Case "Открытый аукцион"
                            doubleType = 0
                        Case "Закрытый аукцион"
                            doubleType = 1
                        Case "Открытый конкурс"
                            doubleType = 2
                        Case "Закрытый конкурс"
                            doubleType = 3
                        Case "Публичное предложение"
                            doubleType = 4
                        Case "Закрытое публичное предложение"
                            doubleType = 5
                    End Select
                End If

                actionController.ParamsVault.AddData("AuctionType", doubleType)

                ' AuctionLocation is always 0 here; PostTradeMessage2 adds AuctionLocation again
                ' afterwards when the message exists.
                Dim intType = 0
                actionController.ParamsVault.AddData("AuctionLocation", intType)

                Dim lots = String.Empty
                ' Lots are serialised with Json.NET here, while PostTradeMessage uses
                ' JavaScriptSerializer.
                If data.Message.Lots IsNot Nothing Then
                    lots = JsonConvert.SerializeObject(data.Message.Lots)
                End If
                actionController.ParamsVault.AddData("AuctionLot", lots)
            Else
                ' With no data or no message, every auction field is sent empty and both location
                ' and type are 0.
                actionController.ParamsVault.AddData("DateBeginFilling", String.Empty)
                actionController.ParamsVault.AddData("TimeBeginFilling", String.Empty)
                actionController.ParamsVault.AddData("DateEndFilling", String.Empty)
                actionController.ParamsVault.AddData("TimeEndFilling", String.Empty)
                actionController.ParamsVault.AddData("AuctionDate", String.Empty)
                actionController.ParamsVault.AddData("AuctionTime", String.Empty)
                actionController.ParamsVault.AddData("AuctionLocation", 0)
                actionController.ParamsVault.AddData("AuctionLot", String.Empty)
                actionController.ParamsVault.AddData("AuctionType", 0)
            End If
        End Sub

        ''' <summary>
        ''' Trade notice built from structured BiddingData JSON. An empty jsonBidding is not an
        ''' error: bidding stays Nothing, the text starts empty and all auction fields are sent
        ''' blank. Parsing happens after the controller and debtor data are set.
        ''' </summary>
        Public Sub PostTradeMessage2(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window, jsonBidding As String)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim bidding As BiddingData = Nothing

                If Not String.IsNullOrEmpty(jsonBidding) Then
                    Try
                        bidding = JsonConvert.DeserializeObject(Of BiddingData)(jsonBidding)
                    Catch ex As Exception
                        log.Error("Ошибка при разборе данных торгов", ex)
                        Alert.Error("Ошибка при разборе данных торгов", ex)
                        ' Exit happens after NewController and AddDeptorDataToElrolorLib have
                        ' already run, so the vault holds debtor data but no form is opened.
                        Exit Sub
                    End Try
                End If

                Dim text = String.Empty


                If bidding IsNot Nothing AndAlso bidding.Message IsNot Nothing Then
                    ' The message text prefills the editor; a null Text becomes an empty string.
                    text = If(bidding.Message.Text, String.Empty)
                End If

                Dim messageAdapter = New MessageAdapters.TradeMessage2Adapter(manProcRow, managerRow, debtorRow, text)

                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о проведении торгов")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    text = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    ' Computed once and used for both the rules text and the extra fields below.
                    Dim hasMessage As Boolean = bidding IsNot Nothing AndAlso bidding.Message IsNot Nothing

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("TradeMessage", text)
                    ' Trade rules come from the bidding message, or are empty when there is none.
                    actionController.ParamsVault.AddData("TradeRuleMessage", If(hasMessage, bidding.Message.TradeApllicationsRule, String.Empty))

                    ' LoadAuctionInfo runs before the block below, which adds AuctionLocation
                    ' again with the message's own Location.
                    LoadAuctionInfo(bidding)

                    actionController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Сообщение о проведении торгов"))

                    actionController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow))

                    If hasMessage Then
                        Dim messageInfo = bidding.Message
                        ' These three fields come straight from the bidding message and are not
                        ' added at all without one.
                        actionController.ParamsVault.AddData("AuctionLocation", messageInfo.Location)
                        actionController.ParamsVault.AddData("PriceForm", messageInfo.TradePriceType)
                        actionController.ParamsVault.AddData("AdditionalInfo", messageInfo.AdditionalInfo)
                    End If
                    ' Unlike PostTradeMessage, the owner is passed, so a reused form is shown
                    ' modally and then disposed.
                    OpenForm("Проведение торгов", mainForm)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Appraiser report notice: a text-only message with no decree model, court or date fields.
        ''' The controller is filled before the editor.
        ''' </summary>
        Public Sub ElrolorAppraiserReportMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.AssessmentReport, manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.None, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование отчета оценщика об оценке имущества должника")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Отчет оценщика об оценке имущества должника"))

                    OpenForm("Заполнение отчета оценщика об оценке имущества должника")
                End If
            End If
        End Sub


        ''' <summary>
        ''' Notice on signs of deliberate or fictitious bankruptcy, with the same shape as the
        ''' appraiser-report flow: debtor data before the editor, manager fields and text after OK.
        ''' </summary>
        Public Sub ElrolorDeliberateBankruptcyMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.DeliberateBankruptcy, manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.None, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства"))

                    OpenForm("Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Message on non-application of the discharge rules to a citizen. Court and date come from
        ''' the procedure finish record when the procedure is Completed and the release type is
        ''' NotAccepted. Otherwise the court comes from the court contact and the date from
        ''' procedure_finish.
        ''' </summary>
        Public Sub ElrolorFailureToApplyRulesOnExemptionMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                ' The finish record is read before the controller is created, and it may be
                ' Nothing.
                Dim procedureStatusDAO As New Global.GARTARO.ProcedureStatus.Data.ProcedureStatusDAO()
                Dim procFinishInfo = procedureStatusDAO.GetManagerProcedureFinishById(manProcRow.manproc_id)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                ' The Date is converted to String implicitly, so its text follows the current
                ' culture. The finish-record branch below replaces it with a dd.MM.yyyy value.
                Dim actDate As String = manProcRow.procedure_finish.Date

                Dim court = String.Empty


                ' Both conditions are needed: a completed procedure with any other release type
                ' falls back to the court contact.
                If procFinishInfo IsNot Nothing AndAlso
                    procFinishInfo.ProcedureFinishStatus = Domain.ManagerProcedure.ProcedureFinishStatus.Completed AndAlso
                    procFinishInfo.ReleaseType = Domain.ManagerProcedure.ReleaseType.NotAccepted Then
                    court = procFinishInfo.CourtName
                    ' A CourtDate of Date.MinValue gives an empty string instead of a formatted
                    ' date.
                    actDate = If(procFinishInfo.CourtDate <> Date.MinValue, procFinishInfo.CourtDate.ToString("dd.MM.yyyy"), String.Empty)

                Else
                    ' Fallback court: the lastname of the first court contact, left empty when
                    ' none is found.
                    Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                    If dsContact.Contact.Count > 0 Then
                        court = dsContact.Contact(0).lastname
                    End If

                End If

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.ProcedureFinishMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                                       manProcRow,
                                                                                       managerRow,
                                                                                       debtorRow,
                                                                                       procFinishInfo,
                                                                                       Model.ArbitralDecreeType.ArbitralDecree24)

                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о неприменении правил об освобождении")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    Dim decreeType As String = "о неприменении в отношении гражданина правила об освобождении от исполнения обязательств"

                    AddManagerParamsValue(managerRow, manProcRow)

                    ' GetCourtDecision maps this text to IndividualNonDischargeFromObligations.
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))
                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", actDate)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о неприменении правил об освобождении"))

                    OpenForm("Сообщение о неприменении правил об освобождении")

                    ' A second analytics event, with the fixed label "РИ", follows the one
                    ' OpenForm has already sent.
                    OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение о неприменении правил об освобождении", "РИ")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Declaration about persons held liable. The list combines entries from the procedure's
        ''' subsidiary JSON with one entry per stored prosecution, built by GetSubsidiaryInfo with
        ''' False. When both sources are empty, an information alert lists the details the user must
        ''' type in, and the flow still goes on to the editor.
        ''' </summary>
        Public Sub ElrolorDeclarationPersonSusidiaryMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim subsidiaryList As New List(Of Domain.Procedures.SubsidiaryInfo)

                If Not manProcRow.IssubsidiaryNull Then
                    Dim jss As New JavaScriptSerializer()
                    ' Unlike the later subsidiary flows, ДатаТребований on the JSON entries is
                    ' kept here.
                    subsidiaryList = JsonConvert.DeserializeObject(Of List(Of Domain.Procedures.SubsidiaryInfo))(manProcRow.subsidiary)
                End If

                ' Prosecutions are read over the shared g_Connection for this procedure id.
                Dim cacheList = New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(OBVEVO.Data.DB.g_Connection, manProcRow.manproc_id).GetAllProsecutionsFull()

                For Each cacheListItem In cacheList

                    ' False is passed here, while the result and creditor-choice flows pass True.
                    subsidiaryList.Add(Controller.Subsidiary.SubsidiaryController.GetSubsidiaryInfo(cacheListItem, False))

                Next

                ' The alert is informational only; the editor still opens with the empty list.
                If Not subsidiaryList.Any Then
                    Dim message = "Внимание!" & vbCrLf &
                        "У физических лиц, привлекаемых к ответственности, должны быть указаны следующие сведения:" & vbCrLf &
                        "- ФИО физического лица;" & vbCrLf &
                        "- гражданство;" & vbCrLf &
                        "- СНИЛС." & vbCrLf &
                        vbCrLf &
                        "У юридических лиц, привлекаемых к ответственности, должны быть указаны следующие сведения:" & vbCrLf &
                        "- наименование юридического лица (для иностранных лиц указывается с использованием кириллических и латинских букв);" & vbCrLf &
                        "- страна регистрации;" & vbCrLf &
                        "- ИНН;" & vbCrLf &
                        "- ОГРН." & vbCrLf &
                        "При отсутствии перечисленных данных в тексте сообщения обязательно укажите их."

                    Alert.Info(mainForm, message)
                End If

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.SubsidiaryMessageAdapter(Model.MessageType.PersonResponsibilityDeclaration, manProcRow, managerRow, debtorRow, subsidiaryList)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False)
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.PersonResponsibilityDeclaration))

                    OpenForm(Model.MessageTypeExtension.GetMessageName(Model.MessageType.PersonResponsibilityDeclaration))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Message on the result of liability proceedings. It uses the same sources as the
        ''' declaration flow, but ДатаТребований is cleared on every JSON entry and prosecutions go
        ''' through GetSubsidiaryInfo with True. The alert also asks for the court act details and
        ''' the liability amount.
        ''' </summary>
        Public Sub DoElrolorActPersonSubsidiaryMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim subsidiaryList As New List(Of Domain.Procedures.SubsidiaryInfo)

                Dim cacheList = New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(OBVEVO.Data.DB.g_Connection, manProcRow.manproc_id).GetAllProsecutionsFull()

                If Not manProcRow.IssubsidiaryNull Then
                    Dim jss As New JavaScriptSerializer()
                    subsidiaryList = JsonConvert.DeserializeObject(Of List(Of Domain.Procedures.SubsidiaryInfo))(manProcRow.subsidiary)
                    ' Clears ДатаТребований only on entries loaded from JSON; entries added from
                    ' prosecutions below keep whatever GetSubsidiaryInfo sets.
                    subsidiaryList.ForEach(Sub(j) j.ДатаТребований = Nothing)
                End If

                For Each cacheListItem In cacheList
                    subsidiaryList.Add(Controller.Subsidiary.SubsidiaryController.GetSubsidiaryInfo(cacheListItem, True))
                Next


                If subsidiaryList.Count = 0 Then
                    Dim message = "Внимание!" & vbCrLf &
                        "У физических лиц, привлекаемых к ответственности, должны быть указаны следующие сведения:" & vbCrLf &
                        "- ФИО физического лица;" & vbCrLf &
                        "- гражданство;" & vbCrLf &
                        "- СНИЛС." & vbCrLf &
                        vbCrLf &
                        "У юридических лиц, привлекаемых к ответственности, должны быть указаны следующие сведения:" & vbCrLf &
                        "- наименование юридического лица (для иностранных лиц указывается с использованием кириллических и латинских букв);" & vbCrLf &
                        "- страна регистрации;" & vbCrLf &
                        "- ИНН;" & vbCrLf &
                        "- ОГРН." & vbCrLf &
                        "Кроме того, в обязательном порядке должны быть указаны реквизиты судебного акта, вынесенного по результатам  рассмотрения заявления о привлечении к субсидиарной ответственности, а также размер ответственности в соответствии с указанным судебным актом." & vbCrLf &
                        "При отсутствии перечисленных данных в тексте сообщения обязательно укажите их."

                    Alert.Info(mainForm, message)
                End If

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.SubsidiaryMessageAdapter(Model.MessageType.PersonResponsibilityResult, manProcRow, managerRow, debtorRow, subsidiaryList)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False)
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.PersonResponsibilityResult))

                    OpenForm(Model.MessageTypeExtension.GetMessageName(Model.MessageType.PersonResponsibilityResult))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Message on the creditors' right to change how a liability claim is disposed of. Only
        ''' prosecutions that pass the filter below contribute, through
        ''' AddSubsidiaryInfoChangeCreditorChoiceRightSubsidiary. Unlike most flows here, the
        ''' controller is created and filled only after the edit dialog returns OK.
        ''' </summary>
        Public Sub ElrolorChangeCreditorChoiceRightSubsidiaryMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                Dim subsidiaryList As New List(Of Domain.Procedures.SubsidiaryInfo)

                ' All prosecutions are loaded, but only those passing the filter below add entries
                ' to the list.
                Dim cacheList = New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(OBVEVO.Data.DB.g_Connection, manProcRow.manproc_id).GetAllProsecutionsFull()

                If Not manProcRow.IssubsidiaryNull Then
                    Dim jss As New JavaScriptSerializer()
                    subsidiaryList = JsonConvert.DeserializeObject(
                        Of List(Of Domain.Procedures.SubsidiaryInfo))(manProcRow.subsidiary)
                    subsidiaryList.ForEach(Sub(j) j.ДатаТребований = Nothing)
                End If

                ' One HashSet is shared by every call in the loop, so whatever it records for one
                ' prosecution is visible when the next one is added.
                Dim hs As New HashSet(Of String)
                For Each cacheListItem In cacheList
                    ' A prosecution is skipped when it is Nothing, has no control persons, has an
                    ' empty result, or has a result equal to CONST_ACTION_REFUSAL_OF_LIABILITY.
                    ' Results such as CONST_ACTION_LIABILITY or CONST_ACTION_PARTIALLY_LIABILITY
                    ' pass.
                    If cacheListItem IsNot Nothing AndAlso
                            cacheListItem.ControlPersons IsNot Nothing AndAlso
                            cacheListItem.ControlPersons.Any AndAlso
                            Not String.IsNullOrEmpty(cacheListItem.ProsecutionResult) AndAlso
                            Not cacheListItem.ProsecutionResult = CONST_ACTION_REFUSAL_OF_LIABILITY Then
                        Controller.Subsidiary.SubsidiaryController.AddSubsidiaryInfoChangeCreditorChoiceRightSubsidiary(
                            cacheListItem,
                            subsidiaryList,
                            hs)
                    End If
                Next


                Dim messageText = String.Empty
                ' The adapter gets the filtered list, and the editor opens before any controller
                ' exists for this call.
                Dim messageAdapter = New MessageAdapters.SubsidiaryMessageAdapter(Model.MessageType.ChangeCreditorChoiceRightSubsidiary,
                                                                                  manProcRow, managerRow, debtorRow, subsidiaryList)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False,
                                                         "Редактирование сообщения о праве изменить способ распоряжения правом " &
                                                         "требования о привлечении к субсидиарной ответственности")

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    ' The controller is built here, after the editor, so cancelling leaves the
                    ' previous controller and its vault as they were.
                    NewController(isPhysical)
                    SetAuthData(managerRow)
                    SetCaseAndInnData(debtorRow, manProcRow)
                    AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.ChangeCreditorChoiceRightSubsidiary))

                    OpenForm("Сообщение о праве изменить способ распоряжения правом " &
                             "требования о привлечении к субсидиарной ответственности")
                End If

            End If
        End Sub

        ''' <summary>
        ''' Message on the creditor's right to choose how a liability claim is disposed of. After
        ''' the editor it derives one court-act date shared by all entries, if there is one, and
        ''' sends it as JudActDate.
        ''' </summary>
        Public Sub DoElrolorCreditorChoiceRightSubsidiaryMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)

            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                ' Nullable, so that "no common date" can be told apart from a real date.
                Dim judActDate As DateTime? = Nothing

                Dim subsidiaryList As New List(Of Domain.Procedures.SubsidiaryInfo)

                If Not manProcRow.IssubsidiaryNull Then
                    Dim js = New JavaScriptSerializer()
                    subsidiaryList = JsonConvert.DeserializeObject(Of List(Of Domain.Procedures.SubsidiaryInfo))(manProcRow.subsidiary)
                    subsidiaryList.ForEach(Sub(j) j.ДатаТребований = Nothing)
                End If

                Dim cacheList = New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(OBVEVO.Data.DB.g_Connection, manProcRow.manproc_id).GetAllProsecutionsFull()
                For Each cacheListItem In cacheList
                    subsidiaryList.Add(Controller.Subsidiary.SubsidiaryController.GetSubsidiaryInfo(cacheListItem, True))
                Next


                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.SubsidiaryMessageAdapter(Model.MessageType.CreditorChoiceRightSubsidiary,
                                                                                  manProcRow, managerRow, debtorRow, subsidiaryList)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о распоряжении субсидиарной ответственностью")

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    ' The first entry's date is kept only when every entry has that same non-null
                    ' date: [A] gives A, [A, A] gives A, [A, B] gives Nothing and [A, Nothing]
                    ' gives Nothing. JSON entries come first and had their dates cleared, so any
                    ' JSON entry makes the result Nothing. Only a list built purely from
                    ' prosecutions can yield a date.
                    If subsidiaryList.Count > 0 Then
                        judActDate = subsidiaryList(0).ДатаТребований

                        If judActDate IsNot Nothing AndAlso subsidiaryList.Count > 1 AndAlso
                                Not subsidiaryList.All(Function(o) o.ДатаТребований IsNot Nothing AndAlso o.ДатаТребований = judActDate) Then
                            judActDate = Nothing
                        End If

                    End If

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    ' No common date is sent as an empty string; a common date is sent as the
                    ' DateTime value itself.
                    If judActDate Is Nothing Then
                        actionController.ParamsVault.AddData("JudActDate", "")
                    Else
                        actionController.ParamsVault.AddData("JudActDate", judActDate.Value)
                    End If

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности"))

                    OpenForm("Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inventory result notice: a text-only message like the appraiser report, with the
        ''' controller filled before the editor.
        ''' </summary>
        Public Sub DoElrolorPropertyInventoryResultMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.PropertyInventoryResult, manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.None, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о результатах инвентаризации имущества должника")
                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText

                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                    actionController.ParamsVault.AddData("MessageText", messageText)

                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сведения о результатах инвентаризации имущества должника"))

                    OpenForm("Сведения о результатах инвентаризации имущества должника")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Message on termination of proceedings. When the finish record says ProductionFinished,
        ''' the court, the dd.MM.yyyy court date and LinkedType come from it. Otherwise only the
        ''' court is filled, from the court contact, and the date and LinkedType stay empty.
        ''' </summary>
        Public Sub DoEfrsbOnTerminationOfProceedings(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                Dim procedureStatusDAO As New Global.GARTARO.ProcedureStatus.Data.ProcedureStatusDAO()
                ' May be Nothing, in which case the court-contact fallback is used after OK.
                Dim procFinishInfo = procedureStatusDAO.GetManagerProcedureFinishById(manProcRow.manproc_id)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim title As String = "Редактирование сообщения о прекращении производства по делу"
                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.ProcedureFinishMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                                       manProcRow,
                                                                                       managerRow,
                                                                                       debtorRow,
                                                                                       procFinishInfo,
                                                                                       Model.ArbitralDecreeType.ArbitralDecree8)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then

                    messageText = editForm.GetMessageText

                    Dim court = String.Empty
                    Dim actDate = String.Empty
                    Dim linkedType = String.Empty

                    If procFinishInfo IsNot Nothing AndAlso
                        procFinishInfo.ProcedureFinishStatus = Domain.ManagerProcedure.ProcedureFinishStatus.ProductionFinished Then
                        court = procFinishInfo.CourtName
                        actDate = If(procFinishInfo.CourtDate <> Date.MinValue, procFinishInfo.CourtDate.ToString("dd.MM.yyyy"), String.Empty)
                        ' LinkedType is the enum member name produced by ToString, not a display
                        ' text.
                        linkedType = procFinishInfo.Definition.ToString

                    Else
                        Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                        If dsContact.Contact.Count > 0 Then
                            court = dsContact.Contact(0).lastname
                        End If

                    End If

                    Dim decreeType As String = "о прекращении производства по делу"

                    AddManagerParamsValue(managerRow, manProcRow)
                    ' GetCourtDecision maps this text to ProceedingsTermination.
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))

                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("LinkedType", linkedType)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", actDate)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о прекращении производства по делу"))

                    ' The action name is the same one the completion flow uses, while the
                    ' MessageType above names the termination message.
                    OpenForm("Сообщение о завершении процедуры")

                    ' The analytics event is sent only when the procedure type has a short name.
                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    If Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение о прекращении производства по делу", actionLabel)
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Message on release or dismissal of the manager. isAboutDismissalAU changes the editor
        ''' title and the analytics title and is passed to the adapter. The decree text, the
        ''' CourtDecisionType and the MessageType are the same in both cases.
        ''' </summary>
        Public Sub DoEfrsbLiberationOrDismissalAuMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window, Optional isAboutDismissalAU As Boolean = False)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim court = String.Empty
                ' The court is looked up before the editor, directly from the court contact; no
                ' finish record is read in this flow.
                Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                If dsContact.Contact.Count > 0 Then
                    court = dsContact.Contact(0).lastname
                End If

                Dim title As String =
                    If(isAboutDismissalAU, "Редактирование сообщения об отстранении арбитражного управляющего",
                                           "Редактирование сообщения об освобождении арбитражного управляющего")
                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.LiberationOrDismissalAuMessageAdapter(manProcRow, managerRow, debtorRow, isAboutDismissalAU)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then

                    messageText = editForm.GetMessageText
                    Dim decreeType As String = "об освобождении или отстранении арбитражного управляющего"

                    AddManagerParamsValue(managerRow, manProcRow)
                    ' GetCourtDecision maps this text to ArbitrationManagerRelease.
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))

                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    ' DecreeDate is added as a Date value (procedure_finish.Date), not as
                    ' formatted text.
                    actionController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_finish.Date)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(Model.MessageType.ArbitralDecree))

                    OpenForm("Сообщение о завершении процедуры")

                    Dim actionTitle As String =
                        If(isAboutDismissalAU, "Сообщение об отстранении арбитражного управляющего",
                                               "Сообщение об освобождении арбитражного управляющего")
                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    ' Both titles are non-empty literals, so only an empty actionLabel skips the
                    ' event.
                    If Not String.IsNullOrEmpty(actionTitle) AndAlso Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", actionTitle, actionLabel)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Message on completion of the procedure. The procedure type picks the decree type and
        ''' text: debt restructuring gives ArbitralDecree21, property realisation or deceased debtor
        ''' gives ArbitralDecree25, and competitive or absent-debtor proceedings give
        ''' ArbitralDecree28. Any other type keeps None and an empty decree text. Court and date
        ''' come from the finish record when it is Completed; otherwise the court comes from the
        ''' court contact.
        ''' </summary>
        Public Sub DoElrolorCompletionOfProceduresMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)


            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                Dim procedureStatusDAO As New Global.GARTARO.ProcedureStatus.Data.ProcedureStatusDAO()
                Dim procFinishInfo = procedureStatusDAO.GetManagerProcedureFinishById(manProcRow.manproc_id)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim procedureType = DBCommon.GetProcedureType(procedureId, Nothing)

                Dim court As String = String.Empty
                Dim actDate = String.Empty
                Dim linkedType = String.Empty

                If procFinishInfo IsNot Nothing AndAlso
                    procFinishInfo.ProcedureFinishStatus = Domain.ManagerProcedure.ProcedureFinishStatus.Completed Then
                    court = procFinishInfo.CourtName
                    actDate = If(procFinishInfo.CourtDate <> Date.MinValue, procFinishInfo.CourtDate.ToString("dd.MM.yyyy"), String.Empty)

                    ' The release type is sent as LinkedType only for completed procedures that
                    ' are not debt restructuring.
                    If procedureType <> DBCommon.ManagerProcedureType.DebtRestructuring Then
                        linkedType = procFinishInfo.ReleaseType.ToString
                    End If

                Else
                    Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                    If dsContact.Contact.Count > 0 Then
                        court = dsContact.Contact(0).lastname
                    End If

                End If

                Dim decreeType As String = String.Empty

                Dim electronicNumber As Model.ArbitralDecreeType = Model.ArbitralDecreeType.None

                Select Case procedureType
                    Case DBCommon.ManagerProcedureType.DebtRestructuring
                        electronicNumber = Model.ArbitralDecreeType.ArbitralDecree21
                        decreeType = "о завершении реструктуризации долгов гражданина"
                    Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                        electronicNumber = Model.ArbitralDecreeType.ArbitralDecree25
                        decreeType = "о завершении реализации имущества гражданина"
                    Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.AbsentDebtorNew,
                         DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                        electronicNumber = Model.ArbitralDecreeType.ArbitralDecree28
                        decreeType = "о завершении конкурсного производства"
                End Select

                Dim title As String = "Редактирование сообщения о завершении процедуры"
                Dim messageText = String.Empty
                ' For unlisted procedure types electronicNumber stays None, and the adapter
                ' receives that None.
                Dim messageAdapter = New MessageAdapters.ProcedureFinishMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                                       manProcRow,
                                                                                       managerRow,
                                                                                       debtorRow,
                                                                                       procFinishInfo,
                                                                                       electronicNumber)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = Windows.Forms.DialogResult.OK Then

                    messageText = editForm.GetMessageText

                    ' This flow makes no SetArbitralDecree call, so it adds no
                    ' ArbitralDecreeModel.
                    AddManagerParamsValue(managerRow, manProcRow)

                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("LinkedType", linkedType)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", actDate)


                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о завершении процедуры"))

                    OpenForm("Сообщение о завершении процедуры")

                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    If Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение о завершении процедуры", actionLabel)
                    End If

                End If

            End If
        End Sub


        ''' <summary>
        ''' Opens the final-report action with INN, case number and a readable procedure kind. It
        ''' always uses the non-physical config through NewController(False), and besides the auth
        ''' data it adds only these three values.
        ''' </summary>
        Public Sub DoElrolorFinalReport(ByVal manProcId As Guid)

            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            ' This method repeats the single-dataset check inline instead of calling
            ' IsElrolorMessageAvailable. The user sees the same message box.
            If dsManProc.ManagerProcedure.Count = 0 Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return

            Else

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
                Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

                If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                    Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)

                    Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)


                    NewController(False)

                    SetAuthData(managerRow)
                    Dim inn As String = IIf(debtorRow.IsinnNull, "", debtorRow.inn)

                    Dim procedureType As String = String.Empty
                    ' Observation, competitive proceedings, debt restructuring, and property
                    ' realisation (including deceased debtor) get a readable name. External
                    ' management, absent debtor and other types leave procedureType empty.
                    Select Case DBCommon.GetProcedureType(manProcRow.procedure_id, Nothing)
                        Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                            procedureType = "Наблюдение"
                        Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings
                            procedureType = "Конкурсное производство"
                        Case DBCommon.ManagerProcedureType.DebtRestructuring
                            procedureType = "Реструктуризация долгов гражданина"
                        Case DBCommon.ManagerProcedureType.DeceasedDebtor, DBCommon.ManagerProcedureType.PropertyRealization
                            procedureType = "Реализация имущества гражданина"
                    End Select

                    actionController.ParamsVault.AddData("inn", inn)
                    ' The case number is trimmed before it is added.
                    actionController.ParamsVault.AddData("сaseNumber", manProcRow.verdict_id.Trim)
                    actionController.ParamsVault.AddData("procedureType", procedureType)

                    OpenForm("Финальный отчет")
                End If
            End If
        End Sub


        ''' <summary>
        ''' Generic path for message types that have no dedicated flow. An empty procedure set stops
        ''' it with the registration prompt. A None message type or an unavailable judicial act only
        ''' shows an information alert, and the flow continues to the editor.
        ''' </summary>
        Public Sub DoElrolorUnimplementedMessage(ownerWindow As IWin32Window, manProcId As Guid, messageType As Model.MessageType, decisionType As String)

            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If Not dsManProc.ManagerProcedure.Any() Then
                MessageBox.Show("Для работы с ЕФРСБ необходимы зарегистрированные процедуры", "Зарегистрируйте процедуру")
                Return
            End If

            ' Execution continues after this alert; the adapter and editor still run with
            ' MessageType.None.
            If messageType = Model.MessageType.None Then
                Alert.Info(ownerWindow, "Сообщение данного типа не предусмотрено для подачи в личном кабинете ЕФРСБ.")
            End If

            Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
            Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                ' The judicial act is resolved from the message type, the decision text and the
                ' debtor kind. Its display name is later sent as JudicialAct.
                Dim judicialAct As Model.ArbitralDecreeType = ControllerEFRSB.GetJudicialActEFRSB(messageType, decisionType, isPhysical)

                If messageType = Model.MessageType.ArbitralDecree Then
                    ' This too is only an alert; the editor still opens with the unavailable act.
                    If judicialAct = Model.ArbitralDecreeType.None OrElse judicialAct = Model.ArbitralDecreeType.ArbitralDecreeEmpty Then
                        Alert.Info(ownerWindow, "Данный тип судебного акта не предусмотрен в текущей процедуре.")
                    End If
                End If

                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(messageType, manProcRow, managerRow,
                                                                            debtorRow, judicialAct, Nothing)

                'В случае если не решение, не обязательно выбирать вид судебного акта
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, True)

                If editForm.ShowDialog(ownerWindow) = DialogResult.OK Then

                    ' Controller creation waits until the editor returns OK, as in the demand
                    ' flows.
                    NewController(isPhysical)

                    SetAuthData(managerRow)
                    SetCaseAndInnData(debtorRow, manProcRow)
                    AddManagerParamsValue(managerRow, manProcRow)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType(messageType))
                    ' The text is read straight from the editor when it is added.
                    actionController.ParamsVault.AddData("MessageText", editForm.GetMessageText)
                    actionController.ParamsVault.AddData("JudicialAct", Model.ArbitralDecreeTypeExtension.GetArbitralDecreeName(judicialAct))

                    OpenForm("Нереализованное сообщение")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds the foundation paragraph of a procedure message. Shape: "Определением|Решением
        ''' &lt;court, genitive&gt; от &lt;start&gt; г. (резолютивная часть объявлена &lt;date&gt;
        ''' г.) по делу № &lt;case&gt; &lt;debtor&gt; &lt;procedure sentence&gt;", then a blank line
        ''' and the appointment sentence with the manager's name, ИНН, СНИЛС, address, SRO
        ''' membership and SRO details. The court contact must exist, because Contact(0) is read
        ''' unchecked.
        ''' </summary>
        <Obsolete("Use OBVEVO.Data.ManagerProcedure.Controllers.ManagerProcedureController.GetFoundation(...)")>
        Public Function CreateFoundation(ByVal managerRow As ManagerDS.ManagerRow, ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, ByVal debtorRow As DeptorDS.DeptorRow, ByVal isPhysical As Boolean, ByVal procType As DBCommon.ManagerProcedureType) As String
            Dim foundationStr As New Text.StringBuilder()
            ' A non-zero beginFoundation starts the paragraph with "Определением"; zero starts it
            ' with "Решением".
            If manProcRow.beginFoundation <> 0 Then
                foundationStr.Append("Определением ")
            Else
                foundationStr.Append("Решением ")
            End If

            ' The court name is declined to the genitive once and reused in the appointment
            ' sentence.
            Dim deducedCourt As String = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(ContactBO.GetById(manProcRow.contact_id).Contact(0).lastname, Domain.Declension.Padezh.Genitive)

            foundationStr.Append(deducedCourt)

            ' Dates use ToShortDateString, so their format follows the current culture.
            foundationStr.Append(" от ").Append(manProcRow.procedure_start.ToShortDateString() & " г.")
            If Not manProcRow.Isproc_start_resoluteNull Then
                foundationStr.Append(" (резолютивная часть объявлена ")
                foundationStr.Append(manProcRow.proc_start_resolute.ToShortDateString()).Append(" г.)")
            End If
            ' The foundation text uses verdict_def_id as the case number, while SetCaseAndInnData
            ' sends verdict_id.
            foundationStr.Append(" по делу № ").Append(manProcRow.verdict_def_id).Append(" ")

            ' Physical debtors get the full GetDebtorDS description, with a death date only for
            ' the DeceasedDebtor type. Legal debtors get name, ОГРН, ИНН and address, with
            ' placeholders for a null ОГРН or ИНН.
            If isPhysical Then
                foundationStr.Append(GetDebtorDS(debtorRow, isPhysical, procType = DBCommon.ManagerProcedureType.DeceasedDebtor))
            Else
                foundationStr.Append(debtorRow.name)
                foundationStr.Append(" (ОГРН ").Append(ManagerProcedureBO.CheckDBNull(debtorRow, "ogrn", "________________"))
                foundationStr.Append(", ИНН ").Append(ManagerProcedureBO.CheckDBNull(debtorRow, "inn", "_____________"))
                foundationStr.Append(", адрес: ")
                foundationStr.Append(StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address)).Append(") ")
            End If

            Dim manProcLiteral As String = String.Empty
            Dim manProcLiteralTo As String = String.Empty
            Dim procStartStr As String = String.Empty

            ' Each procedure type sets the manager title in the instrumental and dative cases and
            ' the sentence saying what the court introduced. Unlisted types fall to the
            ' competitive-proceedings wording.
            Select Case procType
                Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                    manProcLiteral = "внешним управляющим"
                    manProcLiteralTo = "внешнему управляющему"
                    procStartStr = "введена процедура внешнего управления. "
                Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                    manProcLiteral = "временным управляющим"
                    manProcLiteralTo = "временному управляющему"
                    procStartStr = "введена процедура наблюдения. "
                Case DBCommon.ManagerProcedureType.DebtRestructuring
                    manProcLiteral = "финансовым управляющим"
                    manProcLiteralTo = "финансовому управляющему"
                    procStartStr = "введена процедура реструктуризации долгов. "
                Case DBCommon.ManagerProcedureType.PropertyRealization
                    manProcLiteral = "финансовым управляющим"
                    manProcLiteralTo = "финансовому управляющему"
                    ' sex True gives "признан"; False adds "а" for the feminine form.
                    procStartStr = String.Format("признан{0} несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ", If(debtorRow.sex, String.Empty, "а"))
                Case DBCommon.ManagerProcedureType.DeceasedDebtor
                    manProcLiteral = "финансовым управляющим"
                    manProcLiteralTo = "финансовому управляющему"
                    ' For a deceased debtor the sentence comes from GetDeceasedFoundation, with a
                    ' full stop added if it has none.
                    procStartStr = String.Format("{0}", PointAddingIfNeedToEndOfString(ManagerProcedureBO.GetDeceasedFoundation(manProcRow, debtorRow)))
                Case DBCommon.ManagerProcedureType.AbsentDebtor, DBCommon.ManagerProcedureType.AbsentDebtorNew
                    manProcLiteral = "конкурсным управляющим"
                    manProcLiteralTo = "конкурсному управляющему"
                    procStartStr = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. "
                Case Else
                    manProcLiteral = "конкурсным управляющим"
                    manProcLiteralTo = "конкурсному управляющему"
                    procStartStr = "признано несостоятельным (банкротом), открыто конкурсное производство. "
            End Select

            ' The procedure sentence is followed by a blank line before the appointment sentence.
            foundationStr.Append(procStartStr).Append(ControlChars.CrLf).Append(ControlChars.CrLf)

            ' One branch cites a separate appointment ruling with its date, optional resolute-part
            ' date and case number, followed by the lowercase title. The other branch starts the
            ' sentence with the capitalised title, for example "конкурсным управляющим" becomes
            ' "Конкурсным управляющим".
            If (Not manProcRow.appointFoundation) <> 0 Then
                foundationStr.Append("Определением ").Append(deducedCourt)
                foundationStr.Append(" от ").Append(manProcRow.assigned_manager_date.ToShortDateString() + " г.")
                Dim assignedManagerDate As String = manProcRow.assigned_manager_date.ToShortDateString
                If Not manProcRow.Isassigned_manager_resoluteNull Then
                    foundationStr.Append(" (резолютивная часть объявлена ").Append(manProcRow.assigned_manager_resolute.ToShortDateString() + " г.").Append(")")
                    assignedManagerDate = manProcRow.assigned_manager_resolute.ToShortDateString()
                End If
                foundationStr.Append(" по делу № ").Append(manProcRow.verdict_def_id)
                foundationStr.Append(" ").Append(manProcLiteral)
            Else
                foundationStr.Append(manProcLiteral(0).ToString.ToUpper).Append(manProcLiteral.Substring(1))
            End If

            ' Masculine when managerRow.sex is True; otherwise "утверждена".
            foundationStr.AppendFormat(" утвержден{0} ", If(managerRow.sex, "", "а"))

            ' Address fallback: the correspondence address, then one composed from the manager's
            ' registration fields, then a placeholder.
            Dim manager_AddressElrolor As String = ManagerProcedureBO.CheckDBNull(managerRow, "c_address", String.Empty)
            If String.IsNullOrEmpty(manager_AddressElrolor) Then
                manager_AddressElrolor = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
            End If
            If String.IsNullOrEmpty(manager_AddressElrolor) Then
                manager_AddressElrolor = "____________"
            End If

            ' The manager name comes from ManagerBO by id, with False as the second argument.
            Dim manager_nameElrolor As String = ManagerBO.GetManagerName(managerRow.manager_id, False)

            ' СНИЛС is masked by GetSnilsWithMask when present and replaced by "____" when DBNull.
            ' The address label uses the dative title, for example "конкурсному управляющему".
            Dim manager_infoElrolor As String = String.Format(" (ИНН {0}, СНИЛС {1}, адрес для направления корреспонденции {2}: {3})", managerRow.inn,
                                                           IIf(IsDBNull(managerRow("snils")), "____", ManagerProcedureBO.GetSnilsWithMask(managerRow("snils").ToString())),
                                                           manProcLiteralTo, manager_AddressElrolor)

            ' SRO ИНН and ОГРН fall back to "____" when the column is DBNull.
            Dim sroInfoElrolor As String = String.Format("ИНН {0}, ОГРН {1}, ", IIf(IsDBNull(managerRow("sro_inn")), "____", managerRow("sro_inn")),
                                                           IIf(IsDBNull(managerRow("sro_ogrn")), "____", managerRow("sro_ogrn")))


            foundationStr.Append(manager_nameElrolor)
            foundationStr.Append(manager_infoElrolor)

            foundationStr.Append(", член ")

            ' The SRO name is declined to the genitive after "член"; a null or empty memberof
            ' prints a placeholder.
            If managerRow.IsmemberofNull OrElse String.IsNullOrEmpty(managerRow.memberof) Then
                foundationStr.Append("____________")
            Else
                foundationStr.Append(ManagerBO.GetSroNameToPadezh(managerRow.memberof, Domain.Declension.Padezh.Genitive))
            End If

            foundationStr.Append(" (")
            foundationStr.Append(sroInfoElrolor)
            foundationStr.Append("адрес: ").Append(managerRow.sro_address).Append(").")

            Return foundationStr.ToString
        End Function

        ''' <summary>
        ''' Adds the EFRSB login and the decrypted password from the manager row, each only when
        ''' present. A manager without stored credentials leaves these names out of the vault, and
        ''' the user has to type them in the opened form.
        ''' </summary>
        Public Sub SetAuthData(ByVal Manager As ManagerDS.ManagerRow)
            'заполняем автоматом данные авторизации
            If Not Manager.Isefir_loginNull AndAlso Not String.IsNullOrEmpty(Manager.elrolor_login) Then
                actionController.ParamsVault.AddData("login", Manager.elrolor_login)
            End If
            If Not Manager.Isefir_pswdNull AndAlso Not String.IsNullOrEmpty(Manager.elrolor_pswd) Then
                actionController.ParamsVault.AddData("password", Common.Util.DecriptString(Manager.elrolor_pswd))
            End If
        End Sub

        ''' <summary>
        ''' Maps the procedure type to the manager kind in the decree model; isManagerIO selects the
        ''' acting variant of the same kind. For example, Observation with True gives
        ''' ActingTemporary, DebtRestructuring with False gives Financial, and unlisted types give
        ''' None regardless of the flag.
        ''' </summary>
        Public Function GetArbitrManager(procedureType As DBCommon.ManagerProcedureType, isManagerIO As Boolean) As ArbitrManagerType
            Dim result As ArbitrManagerType
            Select Case procedureType
                Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                    result = If(isManagerIO, ArbitrManagerType.ActingTemporary, ArbitrManagerType.Temporary)
                Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                    result = If(isManagerIO, ArbitrManagerType.ActingExternal, ArbitrManagerType.External)
                Case DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                    result = If(isManagerIO, ArbitrManagerType.ActingCompetitive, ArbitrManagerType.Competitive)
                Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.ManagerProcedureType.DeceasedDebtor
                    result = If(isManagerIO, ArbitrManagerType.ActingFinancial, ArbitrManagerType.Financial)
                Case Else
                    result = ArbitrManagerType.None
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Maps a decree text to CourtDecisionType by exact comparison, so the decree strings in
        ''' the flows above must match these cases character for character. Any other text,
        ''' including an empty one, gives None.
        ''' </summary>
        Public Function GetCourtDecision(decreeType As String) As CourtDecisionType
            Dim courtDecisionType As CourtDecisionType

            Select Case decreeType
                Case "о введении внешнего управления"
                    courtDecisionType = CourtDecisionType.ExternalManagementIntroduction
                Case "о введении наблюдения"
                    courtDecisionType = CourtDecisionType.ObservationIntroduction
                Case "о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов"
                    courtDecisionType = CourtDecisionType.IndividualRestructuringIntroduction
                Case "о признании гражданина банкротом и введении реализации имущества гражданина"
                    courtDecisionType = CourtDecisionType.IndividualBankruptcyAndSaleOfProperty
                Case "о признании должника банкротом и открытии конкурсного производства"
                    courtDecisionType = CourtDecisionType.BankruptcyAndCompetitiveProceedings
                Case "об утверждении арбитражного управляющего"
                    courtDecisionType = CourtDecisionType.ArbitrationManagerApproval
                Case "о продлении срока процедуры"
                    courtDecisionType = CourtDecisionType.ProcedureTermExtension
                Case "о прекращении производства по делу"
                    courtDecisionType = CourtDecisionType.ProceedingsTermination
                Case "о признании действий (бездействий) арбитражного управляющего незаконными"
                    courtDecisionType = CourtDecisionType.ArbitrationManagerActionsIllegal
                Case "о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей"
                    courtDecisionType = CourtDecisionType.ArbitrationManagerDamages
                Case "о неприменении в отношении гражданина правила об освобождении от исполнения обязательств"
                    courtDecisionType = CourtDecisionType.IndividualNonDischargeFromObligations
                Case "об освобождении или отстранении арбитражного управляющего"
                    courtDecisionType = CourtDecisionType.ArbitrationManagerRelease
                Case Else
                    courtDecisionType = CourtDecisionType.None
            End Select

            Return courtDecisionType
        End Function

        ''' <summary>
        ''' Serialises the decree details to JSON under ArbitralDecreeModel. DecisionDate is always
        ''' procedure_start. A null next-session date becomes Date.MinValue, and
        ''' ProcedureProlongationDate is set only when procedure_continue is present; otherwise it
        ''' keeps the model's default.
        ''' </summary>
        Public Sub SetArbitralDecree(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, courtDecision As CourtDecisionType)

            ' The procedure type is read again from procedure_id, so the manager kind follows the
            ' procedure of the row passed in.
            Dim manProcType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcRow.procedure_id)
            Dim arbitrManager As ArbitrManagerType = GetArbitrManager(manProcType, manProcRow.is_iomanager)

            Dim decreeSession As New ArbitralDecreeMessageModel With {
                .CourtDecisionType = courtDecision,
                .ArbitrManagerType = arbitrManager,
                .DecisionDate = manProcRow.procedure_start,
                .NextCourtSessionDate = If(manProcRow.Isnext_session_dateNull, Date.MinValue, manProcRow.next_session_date)
            }
            If Not manProcRow.Isprocedure_continueNull Then
                decreeSession.ProcedureProlongationDate = manProcRow.procedure_continue
            End If

            ' Stored as a JSON string rather than as an object.
            actionController.ParamsVault.AddData("ArbitralDecreeModel", JsonConvert.SerializeObject(decreeSession))

        End Sub

        '---------------- Отправка сообщения на ЕФРСБ по введению процедуры------------------

        <Obsolete("Use PostElrolorMessage2(...)")>
        Public Sub PostElrolorMessage(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid,
                                   Optional mainForm As IWin32Window = Nothing, Optional _messageText As String = Nothing)
            ' Procedure-introduction message, marked obsolete. A caller-supplied _messageText
            ' skips the editor entirely. When it is Nothing, the text is generated from the
            ' procedure row, the older editor constructor returns it in NewElrolorMessageText, and
            ' cancelling ends the method.
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                Dim messageText As String = _messageText
                ' IsNothing treats only Nothing as missing, so an empty string is sent as given
                ' without opening the editor.
                If IsNothing(_messageText) Then
                    messageText = ManagerProcedureBO.GetProcedureMessageForElrolor(manProcRow)

                    Dim messageForm As New FormElrolorMessageEdit(messageText, "Редактирование сообщения о введении процедуры", "Сообщение о введении процедуры", manProcRow.manproc_id)
                    If messageForm.ShowDialog(mainForm) <> Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    Else
                        messageText = messageForm.NewElrolorMessageText
                    End If
                End If

                Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcRow.procedure_id)
                Dim manProcType As String = String.Empty


                ' The procedure type selects the decree text. Unlisted types leave it empty, so
                ' GetCourtDecision returns None.
                Select Case procedureType
                    Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                        manProcType = "о введении внешнего управления"
                    Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                        manProcType = "о введении наблюдения"
                    Case DBCommon.ManagerProcedureType.DebtRestructuring
                        manProcType = "о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов"
                    Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                        manProcType = "о признании гражданина банкротом и введении реализации имущества гражданина"
                    Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.AbsentDebtorNew,
                         DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                        manProcType = "о признании должника банкротом и открытии конкурсного производства"
                End Select

                Dim currentProcedureName As String = DBCommon.GetShortCurrentProcedureName(procedureType)

                ' This analytics event is sent before the vault is filled and before OpenForm
                ' sends its own event.
                OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Подача сообщения о введении процедуры на ЕФРСБ", "Меню ЕФРСБ (Сообщение о введении процедуры)", currentProcedureName)

                AddManagerParamsValue(managerRow, manProcRow)
                SetArbitralDecree(manProcRow, GetCourtDecision(manProcType))

                actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                actionController.ParamsVault.AddData("DecreeType", manProcType)
                actionController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date)
                actionController.ParamsVault.AddData("MessageText", messageText)

                ' NextSessionDate is sent only for physical debtors that have a next session date.
                If isPhysical AndAlso Not manProcRow.Isnext_session_dateNull Then
                    actionController.ParamsVault.AddData("NextSessionDate", manProcRow.next_session_date.ToShortDateString())
                End If

                actionController.ParamsVault.AddData("ManagerType", ManagerTitleController.GetTitle(manProcRow))

                actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о введении процедуры"))

                OpenForm("Заполнение сообщения на ЕФРСБ о судебном акте")
            End If
        End Sub

        ''' <summary>
        ''' Current procedure-introduction message. The procedure type picks both the decree text
        ''' and the adapter's decree type: external management gives ArbitralDecree1, observation
        ''' 11, debt restructuring 18, property realisation or deceased debtor 19, competitive or
        ''' absent-debtor proceedings 7. The edited text then goes to the vault with the same fields
        ''' as the obsolete version.
        ''' </summary>
        Public Sub PostElrolorMessage2(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid,
                                   Optional mainForm As IWin32Window = Nothing)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then

                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcRow.procedure_id)
                Dim currentProcedureName As String = DBCommon.GetShortCurrentProcedureName(procedureType)
                Dim manProcType As String = String.Empty


                Dim decreeType As Model.ArbitralDecreeType = Model.ArbitralDecreeType.None
                Select Case procedureType
                    Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                        manProcType = "о введении внешнего управления"
                        decreeType = Model.ArbitralDecreeType.ArbitralDecree1
                    Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                        manProcType = "о введении наблюдения"
                        decreeType = Model.ArbitralDecreeType.ArbitralDecree11
                    Case DBCommon.ManagerProcedureType.DebtRestructuring
                        manProcType = "о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов"
                        decreeType = Model.ArbitralDecreeType.ArbitralDecree18
                    Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                        manProcType = "о признании гражданина банкротом и введении реализации имущества гражданина"
                        decreeType = Model.ArbitralDecreeType.ArbitralDecree19
                    Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.AbsentDebtorNew,
                         DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                        manProcType = "о признании должника банкротом и открытии конкурсного производства"
                        decreeType = Model.ArbitralDecreeType.ArbitralDecree7
                End Select


                Dim messageText As String = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.ArbitralDecree, manProcRow, managerRow, debtorRow, decreeType, Nothing)
                Dim messageForm As New FormElrolorMessageEdit(messageAdapter, False, "Редактирование сообщения о введении процедуры")
                ' Cancelling ends the method after the controller has already been created and
                ' filled with debtor, auth and case data; no form is opened.
                If messageForm.ShowDialog(mainForm) <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                Else
                    messageText = messageForm.GetMessageText
                End If

                OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Подача сообщения о введении процедуры на ЕФРСБ", "Меню ЕФРСБ (Сообщение о введении процедуры)", currentProcedureName)

                AddManagerParamsValue(managerRow, manProcRow)
                SetArbitralDecree(manProcRow, GetCourtDecision(manProcType))

                actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                actionController.ParamsVault.AddData("DecreeType", manProcType)
                actionController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date)
                actionController.ParamsVault.AddData("MessageText", messageText)

                If isPhysical AndAlso Not manProcRow.Isnext_session_dateNull Then
                    actionController.ParamsVault.AddData("NextSessionDate", manProcRow.next_session_date.ToShortDateString())
                End If

                actionController.ParamsVault.AddData("ManagerType", ManagerTitleController.GetTitle(manProcRow))

                actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о введении процедуры"))

                OpenForm("Заполнение сообщения на ЕФРСБ о судебном акте")
            End If
        End Sub

        ''' <summary>
        ''' Sends an already written introduction message without the editor. Unlike the other entry
        ''' points, a missing procedure throws ArgumentNullException instead of showing the
        ''' registration prompt. The form is opened with owner, so a reused form is shown modally
        ''' and then disposed.
        ''' </summary>
        Public Sub PostFedresursMessage(ByVal manProcId As Guid, messageText As String, Optional owner As IWin32Window = Nothing)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            If dsManProc.ManagerProcedure.Count = 0 Then Throw New ArgumentNullException("Не найдена процедура по её идентификатору")

            Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(manProcRow.deptor_id)

            Dim dsManager As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)

                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                ' The ids are taken from the loaded rows, since the caller supplies only the
                ' procedure-row id.
                AddDeptorDataToElrolorLib(debtorRow.deptor_id, isPhysical, managerRow.manager_id, manProcRow.procedure_id)

                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcRow.procedure_id)

                Dim manProcType As String = String.Empty
                ' This mapping must stay in line with the ones in PostElrolorMessage2 and with
                ' GetCourtDecision. Unlisted types give an empty text and CourtDecisionType.None.
                Select Case procedureType
                    Case DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.ExternalManagement
                        manProcType = "о введении внешнего управления"
                    Case DBCommon.ManagerProcedureType.ObservationNew, DBCommon.ManagerProcedureType.Observation
                        manProcType = "о введении наблюдения"
                    Case DBCommon.ManagerProcedureType.DebtRestructuring
                        manProcType = "о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов"
                    Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                        manProcType = "о признании гражданина банкротом и введении реализации имущества гражданина"
                    Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.AbsentDebtorNew,
                         DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.AbsentDebtor
                        manProcType = "о признании должника банкротом и открытии конкурсного производства"
                End Select

                AddManagerParamsValue(managerRow, manProcRow)
                SetArbitralDecree(manProcRow, GetCourtDecision(manProcType))

                actionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname)
                actionController.ParamsVault.AddData("DecreeType", manProcType)
                actionController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date)
                actionController.ParamsVault.AddData("MessageText", messageText)

                If isPhysical AndAlso Not manProcRow.Isnext_session_dateNull Then
                    actionController.ParamsVault.AddData("NextSessionDate", manProcRow.next_session_date.ToShortDateString())
                End If

                actionController.ParamsVault.AddData("ManagerType", ManagerTitleController.GetTitle(manProcRow))

                actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о введении процедуры"))

                OpenForm("Заполнение сообщения на ЕФРСБ о судебном акте", owner)
            End If
        End Sub

        ''' <summary>
        ''' Shows an information alert that new debtor records are created on the EFRSB site, and
        ''' does nothing else.
        ''' </summary>
        Public Sub CreateNewDeptor(ByVal managerId As Guid, debtorId As Guid, procedureId As Guid)
            Common.Alert.Info(Nothing, "Создать запись о новом должнике можно в личном кабинете на сайте ЕФРСБ")
        End Sub

        ''' <summary>
        ''' Adds the debtor's identity, address and contact fields to the vault. It reloads the
        ''' debtor and the procedure by id instead of using the caller's rows, and reads row 0 of
        ''' each without a count check, so both must exist. Physical debtors get name parts, birth
        ''' data and СНИЛС; legal debtors get a capitalised category.
        ''' </summary>
        Public Sub AddDeptorDataToElrolorLib(ByVal debtorId As Guid, ByVal isPhysical As Boolean, ByVal managerId As Guid, ByVal procedureId As Guid)

            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)
            Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)

            Dim addressUr As String
            Dim addressPost As String

            Dim phone As String = String.Empty

            ' Joins city and street with ", " only when both are non-empty. For example, city X
            ' with street Y gives "X, Y", and city X with an empty street gives "X".
            If String.IsNullOrEmpty(debtorRow.city) Or String.IsNullOrEmpty(debtorRow.a_address) Then
                addressUr = debtorRow.city + debtorRow.a_address
            Else
                addressUr = debtorRow.city + ", " + debtorRow.a_address
            End If

            ' The same joining rule builds the postal address from city2 and a_address2.
            If String.IsNullOrEmpty(debtorRow.city2) Or String.IsNullOrEmpty(debtorRow.a_address2) Then
                addressPost = debtorRow.city2 + debtorRow.a_address2
            Else
                addressPost = debtorRow.city2 + ", " + debtorRow.a_address2
            End If

            ' A phone code is put in parentheses before the number, so code C and number N give
            ' "(C) N"; without a code the number is used alone.
            If Not String.IsNullOrEmpty(debtorRow.phone_code) Then
                phone = "(" + debtorRow.phone_code + ") " + debtorRow.phone
            Else
                phone = debtorRow.phone
            End If

            ' The procedure row is needed here only for the region model at the end.
            Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetById(managerId, procedureId, debtorId).ManagerProcedure(0)

            ' The vault's Address is the full address composed from index, region, city and
            ' street, with each DBNull replaced by an empty string. urAddress below is the shorter
            ' city-and-street form.
            Dim addressPostNew As String = StringUtils.GetFullAddress(
                IIf(IsDBNull(debtorRow("post_index")), "", debtorRow("post_index")),
                IIf(IsDBNull(debtorRow("region1")), "", debtorRow("region1")),
                IIf(IsDBNull(debtorRow("city")), "", debtorRow("city")),
                IIf(IsDBNull(debtorRow("a_address")), "", debtorRow("a_address"))
            )


            If isPhysical Then
                Dim debtorCategory As String()
                Dim fio As String = debtorRow.name
                ' GetFioAndType splits the debtor name. A category is sent only when it yields
                ' exactly four parts, and the first part is the category.
                debtorCategory = StringUtils.GetFioAndType(fio)

                If debtorCategory.Length = 4 Then
                    actionController.ParamsVault.AddData("DebtorCategory", debtorCategory(0))
                End If

                ' Each name and birth field falls back to an empty string when null; the birth
                ' date uses the culture's short date format.
                actionController.ParamsVault.AddData("LastName", If(debtorRow.Islast_nameNull, String.Empty, debtorRow.last_name))
                actionController.ParamsVault.AddData("FirstName", If(debtorRow.Isfirst_nameNull, String.Empty, debtorRow.first_name))
                actionController.ParamsVault.AddData("MiddleName", If(debtorRow.Ismiddle_nameNull, String.Empty, debtorRow.middle_name))
                actionController.ParamsVault.AddData("BirthPlace", If(debtorRow.Isplace_birthNull, String.Empty, debtorRow.place_birth))
                actionController.ParamsVault.AddData("BirthDate", If(debtorRow.Isdate_birthNull, String.Empty, debtorRow.date_birth.ToShortDateString()))
                actionController.ParamsVault.AddData("SNILS", If(debtorRow.IssnilsNull, String.Empty, debtorRow.snils))
            Else
                ' The legal debtor's category gets a capital first letter, so "общество" becomes
                ' "Общество"; null or empty gives an empty string.
                Dim debtorCategory As String = If(debtorRow.IscategoryNull OrElse String.IsNullOrEmpty(debtorRow.category),
                                                  String.Empty, debtorRow.category(0).ToString.ToUpper() + debtorRow.category.Substring(1))
                actionController.ParamsVault.AddData("DebtorCategory", debtorCategory)
            End If

            actionController.ParamsVault.AddData("Address", addressPostNew)
            actionController.ParamsVault.AddData("EMail", If(debtorRow.IsemailNull, String.Empty, debtorRow.email))

            actionController.ParamsVault.AddData("inn", debtorRow.inn)
            actionController.ParamsVault.AddData("fullName", debtorRow.fullname)
            actionController.ParamsVault.AddData("ShortName", debtorRow.name)

            actionController.ParamsVault.AddData("Phone", phone)
            actionController.ParamsVault.AddData("urAddress", addressUr)
            ' ОГРН is added under both "ogrn" and "Ogrn", so either name finds it.
            actionController.ParamsVault.AddData("ogrn", debtorRow.ogrn)
            actionController.ParamsVault.AddData("Ogrn", debtorRow.ogrn)
            actionController.ParamsVault.AddData("PostAddress", addressPost)
            actionController.ParamsVault.AddData("okpo", debtorRow.okpo)

            ' The region model is built from the procedure row, not from the debtor address.
            actionController.ParamsVault.AddData("Region", ControllerEFRSB.GetRegionModel(manProcRow))

        End Sub

        '----------------------------------------------------------------------------------

        ''' <summary>
        ''' Возвращает текст сообщения о проведении торгов по лотам
        ''' </summary>
        ''' <returns>строка с информацией</returns>
        Public Function GetLotInfo(ByVal biddingObject As Object, ByVal managerAddress As String, manProcRow As ManagerProcedureDS.ManagerProcedureRow, debtorRow As DeptorDS.DeptorRow, isPhysical As Boolean, markingDebtorAccount As DeptorAccountDS.DeptorAccountRow, debtorAccountForRest As DeptorAccountDS.DeptorAccountRow) As String
            ' Builds the auction notice text: lots with start prices, the platform, bidding and
            ' application dates, application requirements, deposits per lot with the deposit
            ' account, auction steps, winner and payment terms with the remainder account, and
            ' where each lot can be viewed. Separators are placed only between lots, so the last
            ' lot has none. With no bidding object a fixed placeholder template is returned, still
            ' with both accounts filled in.
            Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcRow.procedure_id)

            Dim result As New Text.StringBuilder()
            ' The manager title in the nominative case is the subject of the contract-offer
            ' sentence.
            Dim managerProcedureType As String = ManagerTitleController.GetTitle(manProcRow, Domain.Declension.Padezh.Nominative, False, True)

            result.Append("Предметом торгов является следующее имущество: ")

            If biddingObject IsNot Nothing Then

                ' Section lookups work as in PostTradeMessage: a missing key gives Nothing.
                Dim beginFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_приёма_заявок"), biddingObject("Начало_приёма_заявок"), Nothing)
                Dim endFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Окончание_приёма_заявок"), biddingObject("Окончание_приёма_заявок"), Nothing)
                Dim beginAuction As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_торгов"), biddingObject("Начало_торгов"), Nothing)
                Dim etp As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("ЭТП"), biddingObject("ЭТП"), Nothing)

                ' Lots is used as an array whose elements are dictionaries. Their keys are read
                ' without ContainsKey checks, so a lot missing any of them throws
                ' KeyNotFoundException.
                Dim lots = biddingObject("Лоты")

                For j As Integer = 0 To lots.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lots(j)
                    result.AppendFormat("лот № {0}: {1}", j + 1, lot("Наименование"))
                    result.Append(", начальная цена продажи: ")
                    ' An empty start price prints a placeholder, and "; " separates lots. Two lots
                    ' give "лот № 1: A, начальная цена продажи: 100 руб.; лот № 2: B, …".
                    result.AppendFormat("{0} руб.{1}", If(lot("Начальная_цена") = String.Empty, "________", lot("Начальная_цена")), If(j < lots.Length - 1, "; ", ""))

                Next

                ' An empty lot array still prints the two-lot placeholder, and the deposit, step
                ' and viewing loops below then print nothing for lots.
                If lots.Length = 0 Then
                    result.Append("лот № 1: _________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб.")
                End If

                ' Platform sentence: when operator and url are both empty, two placeholders are
                ' printed; when one is empty, that one gets a placeholder; when both are set, both
                ' are printed. Without an ЭТП section holding both keys, a different placeholder
                ' sentence is used.
                If etp IsNot Nothing AndAlso etp.ContainsKey("operator") AndAlso etp.ContainsKey("url") Then
                    If etp("operator").Equals(String.Empty) AndAlso etp("url").Equals(String.Empty) Then
                        result.Append(" Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу: ___________. ")
                    ElseIf etp("operator").Equals(String.Empty) Then
                        result.AppendFormat(" Аукцион проводится на электронной площадке ___________, размещенной в сети Интернет по адресу: {0}. ", etp("url"))
                    ElseIf etp("url").Equals(String.Empty) Then
                        result.AppendFormat(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: _________. ", etp("operator"))
                    Else
                        result.AppendFormat(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: {1}. ", etp("operator"), etp("url"))
                    End If
                Else
                    result.AppendFormat(" Аукцион проводится на электронной площадке _________, размещенной на сайте ___________ в сети Интернет, ")
                End If

                ' Dates are formatted by Common.Util.GetDate with the document format, while times
                ' are copied as stored. Missing or empty values keep "__.__._____" and "__:__".
                Dim auctionStartDate As String = "__.__._____"
                If beginAuction IsNot Nothing AndAlso beginAuction.ContainsKey("дата") AndAlso Not beginAuction("дата").Equals(String.Empty) Then
                    auctionStartDate = Common.Util.GetDate(beginAuction("дата"), Common.Util.DateFormat.forDocumentDDMMMytextYYYYg)
                End If
                Dim auctionStartTime As String = "__:__"
                If beginAuction IsNot Nothing AndAlso beginAuction.ContainsKey("время") AndAlso Not beginAuction("время").Equals(String.Empty) Then
                    auctionStartTime = beginAuction("время")
                End If
                result.AppendFormat("Дата и время начала представления предложений о цене: {0} в {1} (здесь и далее по тексту – время московское). ", auctionStartDate, auctionStartTime)

                result.Append("Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. ")

                Dim dateStart As String = "__.__._____"
                If beginFilling IsNot Nothing AndAlso beginFilling.ContainsKey("дата") AndAlso Not beginFilling("дата").Equals(String.Empty) Then
                    dateStart = Common.Util.GetDate(beginFilling("дата"), Common.Util.DateFormat.forDocumentDDMMMytextYYYYg)
                End If
                Dim timeStart As String = "__:__"
                If beginFilling IsNot Nothing AndAlso beginFilling.ContainsKey("время") AndAlso Not beginFilling("время").Equals(String.Empty) Then
                    timeStart = beginFilling("время")
                End If

                Dim dateEnd As String = "__.__._____"
                If endFilling IsNot Nothing AndAlso endFilling.ContainsKey("дата") AndAlso Not endFilling("дата").Equals(String.Empty) Then
                    dateEnd = Common.Util.GetDate(endFilling("дата"), Common.Util.DateFormat.forDocumentDDMMMytextYYYYg)
                End If

                Dim timeEnd As String = "__:__"
                If endFilling IsNot Nothing AndAlso endFilling.ContainsKey("время") AndAlso Not endFilling("время").Equals(String.Empty) Then
                    timeEnd = endFilling("время")
                End If

                result.AppendFormat("Дата и время приема заявок на участие в торгах: начало {0} в {1}, окончание {2} в {3}.", dateStart, timeStart, dateEnd, timeEnd)

                result.Append(" Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. ")

                'лоты, задатки
                result.Append("В целях участия в торгах заявитель должен перечислить задаток: ")


                ' Deposit per lot: an empty size gives a percent placeholder. Size 10 with unit
                ' "%" gives "в размере 10 % начальной цены продажи лота", and any other unit gives
                ' "в размере 10 руб.".
                For j As Integer = 0 To lots.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lots(j)
                    If lot("Размер_задатка").Equals(String.Empty) Then
                        result.AppendFormat("лот № {0}: в размере _____ % начальной цены продажи лота", j + 1)
                    ElseIf lot("Размер_задатка_ед").Equals("%") Then
                        result.AppendFormat("лот № {0}: в размере {1} % начальной цены продажи лота", j + 1, lot("Размер_задатка"))
                    Else
                        result.AppendFormat("лот № {0}: в размере {1} руб.", j + 1, lot("Размер_задатка"))
                    End If
                    If j < lots.Length - 1 Then result.Append(", ")
                Next

                ' The deposit details use the account chosen for deposits; the payment sentence
                ' below uses the account for the remainder.
                result.AppendFormat(" по следующим реквизитам: {0}. ", GetDetailsOfDeptorAccount(debtorRow, isPhysical, markingDebtorAccount))
                result.Append("Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет: ")

                'ОПРЕДЕЛЯЕМ ШАГ АУКЦИОНА
                For j As Integer = 0 To lots.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lots(j)
                    ' The auction step per lot follows the deposit rule: empty gives a percent
                    ' placeholder, unit "%" gives a percentage of the start price, and any other
                    ' unit gives roubles.
                    If lot("Шаг_аукциона").Equals(String.Empty) Then
                        result.AppendFormat("лот № {0}: _____ % от начальной цены продажи лота", j + 1)
                    ElseIf lot("Шаг_аукциона_ед").Equals("%") Then
                        result.AppendFormat("лот № {0}: {1} % от начальной цены продажи лота", j + 1, lot("Шаг_аукциона"))
                    Else
                        result.AppendFormat("лот № {0}: {1} руб.", j + 1, lot("Шаг_аукциона"))
                    End If
                    If j < lots.Length - 1 Then result.Append(", ")
                Next
                result.Append(".")

                ' The contract-offer sentence inserts the manager title and the remainder account
                ' into fixed legal wording.
                result.AppendFormat(" Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение пяти дней с даты утверждения протокола {0} направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. " &
                                    "Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение тридцати дней со дня подписания договора купли-продажи имущества по следующим реквизитам: {1}.", managerProcedureType, GetDetailsOfDeptorAccount(debtorRow, isPhysical, debtorAccountForRest))

                result.Append(" С имуществом ")
                For j As Integer = 0 To lots.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lots(j)
                    ' Viewing place per lot: an explicit viewing procedure wins; otherwise a
                    ' stored exact address is printed. Without either, the first estate object's
                    ' group decides: land, buildings, structures or isolated premises get an
                    ' address placeholder, while other groups, or no objects at all, get the
                    ' manager's address.
                    If Not lot("Порядок_ознакомления").Equals(String.Empty) Then
                        result.AppendFormat("по лоту № {0} можно познакомиться {1}", j + 1, lot("Порядок_ознакомления"))
                    ElseIf lot("Точный_адрес").Equals(String.Empty) Then
                        Dim estateObjects = lot("Объект_конкурсной_массы")
                        ' Only the first estate object is checked, and its group is compared
                        ' verbatim with the listed strings.
                        If estateObjects IsNot Nothing AndAlso estateObjects.Length > 0 Then
                            Dim firstEstateObject As Dictionary(Of String, Object) = estateObjects(0)
                            If firstEstateObject("Группа").Equals("Земельный участок") OrElse
                                firstEstateObject("Группа").Equals("Здания") OrElse
                                firstEstateObject("Группа").Equals("Сооружния") OrElse
                                firstEstateObject("Группа").Equals("Изолированное помещение") Then
                                result.AppendFormat("по лоту № {0} можно познакомиться по адресу: _____________________", j + 1)
                            Else
                                result.AppendFormat("по лоту № {0} можно познакомиться по адресу: {1}", j + 1, managerAddress)
                            End If
                        Else
                            result.AppendFormat("по лоту № {0} можно познакомиться по адресу: {1}", j + 1, managerAddress)
                        End If
                    Else
                        result.AppendFormat("по лоту № {0} можно познакомиться по адресу: {1}", j + 1, lot("Точный_адрес"))
                    End If
                    If j < lots.Length - 1 Then result.Append(", ")
                Next

                result.Append(" по предварительной записи у организатора торгов.")

            Else
                ' Placeholder template for a missing bidding object; deposit and step are fixed
                ' percent placeholders.
                result.Append("лот № 1: ___________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб.")

                result.Append(" Аукцион проводится на электронной площадке _____________, размещенной в сети Интернет по адресу: _____________. ")
                result.Append("Дата и время начала представления предложений о цене: __.__._____ г. в __:__ (здесь и далее по тексту – время московское). ")
                result.Append("Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. ")
                result.Append("Дата и время приема заявок на участие в торгах: начало __.__._____ г. в __:__, окончание __.__._____ г. в __:__. ")
                result.Append("Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. ")
                ' Even the placeholder deposit sentence prints real account details when a deposit
                ' account was chosen.
                result.AppendFormat("В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: {0}. ", GetDetailsOfDeptorAccount(debtorRow, isPhysical, markingDebtorAccount))
                result.Append("Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет ______ % от начальной цены продажи лота. ")
                result.AppendFormat("Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение пяти дней с даты утверждения протокола " & managerProcedureType & " направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. " &
                        "Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение тридцати дней со дня подписания договора купли-продажи имущества по следующим реквизитам: {0}. С имуществом, являющимся предметом торгов, можно ознакомиться по адресу __________ по предварительной записи у организатора торгов.", GetDetailsOfDeptorAccount(debtorRow, isPhysical, debtorAccountForRest))
            End If


            Return result.ToString()
        End Function

        ''' <summary>
        ''' Формирует реквизиты счета должника
        ''' </summary>
        ''' <param name="debtorRow"></param>
        ''' <param name="isPhysical"></param>
        ''' <param name="debtorAccountRow"></param>
        ''' <returns></returns>
        Private Function GetDetailsOfDeptorAccount(debtorRow As DeptorDS.DeptorRow, isPhysical As Boolean,
                                                   debtorAccountRow As DeptorAccountDS.DeptorAccountRow) As String
            ' Account details default to placeholders; with no account row, only the recipient
            ' (the debtor's name) is real.
            Dim debtorAccount As String = "___________"
            Dim deptorAccountBank As String = "___________"
            Dim deptorAccountFirstname As String = "___________"
            Dim deptorAccountMiddlename As String = "___________"

            If debtorAccountRow IsNot Nothing Then
                debtorAccount = debtorAccountRow.account
                deptorAccountBank = debtorAccountRow.bank_fullname

                ' The bank contact's shortname replaces bank_fullname when set, and its firstname
                ' and middlename columns fill the БИК and к/с slots of the format below.
                Dim debtorAccountDS As ContactDS = ContactBO.GetById(debtorAccountRow.account_contact_id)
                If debtorAccountDS.Contact.Any Then
                    Dim debtorAccountContactRow As ContactDS.ContactRow = debtorAccountDS.Contact(0)

                    If Not debtorAccountContactRow.IsshortnameNull AndAlso Not String.IsNullOrEmpty(debtorAccountContactRow.shortname) Then
                        deptorAccountBank = debtorAccountContactRow.shortname
                    End If

                    If Not debtorAccountContactRow.IsfirstnameNull AndAlso Not String.IsNullOrEmpty(debtorAccountContactRow.firstname) Then
                        deptorAccountFirstname = debtorAccountContactRow.firstname
                    End If

                    If Not debtorAccountContactRow.IsmiddlenameNull AndAlso Not String.IsNullOrEmpty(debtorAccountContactRow.middlename) Then
                        deptorAccountMiddlename = debtorAccountContactRow.middlename
                    End If
                End If
            End If


            ' Shape: "получатель NAME, р/с ACC, BANK, БИК F, к/с M".
            Return String.Format("получатель {0}, р/с {1}, {2}, БИК {3}, к/с {4}",
                                 debtorRow.name,
                                 debtorAccount,
                                 deptorAccountBank,
                                 deptorAccountFirstname,
                                 deptorAccountMiddlename)
        End Function

        ''' <summary>
        ''' Message on granting third parties' applications to pay off the debtor's obligations. An
        ''' information alert listing the required details is always shown before the editor.
        ''' DecreeDate is Date.MinValue, and GetCourtDecision has no case for this decree text, so
        ''' the model gets CourtDecisionType.None.
        ''' </summary>
        Public Sub SatisfactionApplications(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim message As New Text.StringBuilder()
                message.AppendLine("У лица, осуществляющего погашение требований к должнику, должны быть указаны наименование (для юридического лица), фамилия, имя, отчество (для физического лица).")
                message.AppendLine("Кроме того, должны быть указаны реквизиты судебного акта, вынесенного по результатам рассмотрения заявления о намерении погасить требования кредиторов, срок и способ погашения требований, дата и адрес проведения судебного заседания по итогам погашения требований к должнику.")
                message.AppendLine("При отсутствии перечисленных данных в тексте сообщения обязательно укажите их.")
                ' Shown before the editor, whatever the generated text contains.
                Alert.Info(mainForm, message.ToString())

                Dim court As String = String.Empty
                ' The court comes from the court contact only; a missing contact leaves it empty.
                Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                If dsContact.Contact.Count > 0 Then
                    court = dsContact.Contact(0).lastname
                End If

                Dim title As String = "Редактирование сообщения об удовлетворении заявлений третьих лиц о намерении погасить обязательства должника"
                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                            manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.ArbitralDecree17, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText
                    Dim decreeType As String = "об удовлетворении заявлений третьих лиц о намерении погасить обязательства должника"

                    AddManagerParamsValue(managerRow, manProcRow)
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))
                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    ' DecreeDate is Date.MinValue here, as in the two manager-related decree flows
                    ' that follow.
                    actionController.ParamsVault.AddData("DecreeDate", Date.MinValue)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о судебном акте"))

                    OpenForm("Сообщение о судебном акте")

                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    If Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение об удовлетворении заявления о намерении погасить", actionLabel)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Message on recovering damages from the manager. The decree text maps to
        ''' ArbitrationManagerDamages in GetCourtDecision, the court comes from the court contact,
        ''' and DecreeDate is sent as Date.MinValue.
        ''' </summary>
        Public Sub NoticeOfCollectionFromArbitrationManager(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim court As String = String.Empty
                Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                If dsContact.Contact.Count > 0 Then
                    court = dsContact.Contact(0).lastname
                End If

                Dim title As String = "Редактирование сообщения о взыскании с арбитражного управляющего убытков"
                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                            manProcRow, managerRow, debtorRow, Model.ArbitralDecreeType.ArbitralDecree23, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText
                    Dim decreeType As String = "о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей"

                    AddManagerParamsValue(managerRow, manProcRow)
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))
                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", Date.MinValue)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о судебном акте"))

                    OpenForm("Сообщение о судебном акте")

                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    If Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей", actionLabel)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Message on the manager's acts being found unlawful. The decree text maps to
        ''' ArbitrationManagerActionsIllegal, DecreeDate is Date.MinValue, and the court comes from
        ''' the court contact.
        ''' </summary>
        Public Sub ServiceIllegalArbitrationManagerActions(ByVal managerId As Guid, procedureId As Guid, debtorId As Guid, mainForm As IWin32Window)
            Dim dsManager As ManagerDS = ManagerBO.GetById(managerId)
            Dim dsManProc As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureId, debtorId)
            Dim dsDebtor As DeptorDS = DeptorBO.GetById(debtorId)

            If IsElrolorMessageAvailable(dsManager, dsManProc, dsDebtor) Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = dsManProc.ManagerProcedure(0)
                Dim managerRow As ManagerDS.ManagerRow = dsManager.Manager(0)
                Dim debtorRow As DeptorDS.DeptorRow = dsDebtor.Deptor(0)
                Dim isPhysical As Boolean = DeptorBO.IsPhysical(debtorRow)

                NewController(isPhysical)
                SetAuthData(managerRow)
                SetCaseAndInnData(debtorRow, manProcRow)

                AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId)

                Dim court As String = String.Empty
                Dim dsContact As ContactDS = ContactBO.GetById(manProcRow.contact_id)
                If dsContact.Contact.Count > 0 Then
                    court = dsContact.Contact(0).lastname
                End If

                Dim title As String = "Редактирование сообщения о признании действий (бездействий) арбитражного управляющего незаконными"
                Dim messageText = String.Empty
                Dim messageAdapter = New MessageAdapters.BaseMessageAdapter(Model.MessageType.ArbitralDecree,
                                                                            manProcRow,
                                                                            managerRow,
                                                                            debtorRow,
                                                                            Model.ArbitralDecreeType.ArbitralDecree22, Nothing)
                Dim editForm As New FormElrolorMessageEdit(messageAdapter, False, title)

                If editForm.ShowDialog(mainForm) = DialogResult.OK Then
                    messageText = editForm.GetMessageText
                    Dim decreeType As String = "о признании действий (бездействий) арбитражного управляющего незаконными"

                    AddManagerParamsValue(managerRow, manProcRow)
                    SetArbitralDecree(manProcRow, GetCourtDecision(decreeType))
                    actionController.ParamsVault.AddData("Court", court)
                    actionController.ParamsVault.AddData("DecreeType", decreeType)
                    actionController.ParamsVault.AddData("MessageText", messageText)
                    actionController.ParamsVault.AddData("DecreeDate", Date.MinValue)
                    actionController.ParamsVault.AddData("MessageType", Controller.ControllerEFRSB.GetMessageType("Сообщение о судебном акте"))

                    OpenForm("Сообщение о судебном акте")

                    Dim actionLabel As String = DBCommon.GetShortCurrentProcedureName(ManagerTitleController.GetProcedureType(procedureId))
                    If Not String.IsNullOrEmpty(actionLabel) Then
                        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Отправка сообщения на ЕФРСБ", "Сообщение о признании действий (бездействий) арбитражного управляющего незаконными", actionLabel)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Добавляет в конец строки точку, если её нет
        ''' </summary>
        ''' <param name="sourceString">Исходная строка</param>
        ''' <returns>Строка с точкой в конце</returns>
        Private Function PointAddingIfNeedToEndOfString(sourceString As String) As String
            ' Null and empty input are returned unchanged; "abc" becomes "abc.", and "abc." stays
            ' as it is.
            If String.IsNullOrEmpty(sourceString) Then Return sourceString

            If sourceString.EndsWith(".") Then Return sourceString

            Return sourceString & "."
        End Function

    End Module
End Namespace
