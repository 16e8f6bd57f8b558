' Writes one bankruptcy procedure into an XmlWriter as a fixed sequence of sections. SetDataInFile
' loads the procedure, the debtor and its contacts, reference tables and the optional parts, and
' calls one exporter per section, reporting progress through an optional callback. Most exporters
' read rows through BO and DAO classes and pass whole tables or single rows to
' ExportImportProcedureController, which writes the XML; most wrap the result in a named element
' and flush the writer. ExportProcedureSetting turns sections on and off and, through its notes
' flag, nulls description and notes columns in memory before writing. One creditor claim dataset
' is loaded once and shared by the main and current registry exporters, which together write claim
' history and pledges at most once.
Imports System.Xml
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CommitmentControllers
Imports OBVEVO.Domain.CommonReference
Imports GARTARO.Common
Imports GARTARO.EFRSB.DB.DAO
Imports GARTARO.NameDeclension.Data
Imports Newtonsoft.Json

Namespace OBVEVO.Interop.Controllers
    ''' <summary>
    ''' Has only shared methods and one constant, so it keeps no instance state. Every method writes
    ''' to the writer it is given, and the order of the calls decides the order of elements in the
    ''' file.
    ''' </summary>
    Public Class ExportProcedureController

        ''' <summary>
        ''' Default body text for WriteNonExport. The OrNonExport wrappers pass an identical literal
        ''' explicitly, so changing this constant alone does not change their output.
        ''' </summary>
        Private Const cn As String = "Раздел не экспортировался"
        ''' <summary>
        ''' Drives the whole export, and the element order in the file follows the call order here
        ''' exactly. logAction gets a message and an integer that are passed through untouched:
        ''' start messages mostly carry 7 and completion messages 0, and a few calls send Nothing as
        ''' the text with 7. An optional section logs only when its setting is on, but its
        ''' OrNonExport call still runs, so a placeholder element is written in its place.
        ''' </summary>
        Public Shared Sub SetDataInFile(ByVal writer As XmlWriter, ByVal exportProcedureSetting As ExportProcedureSetting,
                                         ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal procedureId As System.Guid, ByVal isBuilderDeptor As Boolean, amaVersionStr As String, Optional ByVal logAction As Action(Of String, Integer) = Nothing)
            ' Every callback call is guarded, so passing no logAction just silences progress and
            ' leaves the output unchanged.
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о процедуре..", 0)
            End If
            ' The version element comes first, before any procedure data.
            ExportAmaVersion(writer, amaVersionStr)
            'экспорт данных о проведении процедуры
            Dim manProcDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
            ' The loaded row is changed only in memory before it is written, so the file always
            ' carries project_group_id 1 whatever is stored. Nothing in this method saves the row
            ' back.
            manProcDS.ManagerProcedure(0).project_group_id = 1
            ' With notes off, the procedure description is nulled in the same in-memory row, so it
            ' is written as absent.
            If Not exportProcedureSetting.ExportNotes Then
                manProcDS.ManagerProcedure(0).SetdescriptionNull()
            End If
            ' manProcDS is kept after this call because its deptor_id is read again for the family
            ' section near the end.
            ExportManagerProcedure(writer, manProcDS)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о процедуре - успешно", 0)
            End If
            'экспорт данных о должнике
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о должнике..", 7)
            End If
            ' procedureId, not manProcId, decides whether the physical or the legal debtor layout
            ' is used.
            ExportDebtor(writer, debtorId, procedureId)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о должнике - успешно", 0)
            End If

            'экспорт данных о процедуре: участники
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о процедуре..", 7)
            End If
            ' Team rows are read by manProcId, while the workers and accounts below are read by
            ' debtorId.
            ExportManagerProcedureTeams(writer, manProcId)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о процедуре - успешно", 0)
            End If
            'экспорт данных о работниках
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о работниках..", 7)
            End If
            ExportWorkers(writer, debtorId)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о работниках - успешно", 0)
            End If
            'экспорт данных о счетах должника
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о счетах..", 7)
            End If
            ' The settings object is passed so that account notes can be nulled row by row.
            ExportDebtorAccounts(writer, exportProcedureSetting, debtorId)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о счетах - успешно", 0)
            End If
            'экспорт данных о контрагентах
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о контрагентах..", 7)
            End If
            ' Contacts are gathered into one dataset before writing, so every contact referenced
            ' by the debtor, its accounts, the procedure row and the workers is present in a
            ' single Contacts element.
            Dim contact_ds = GetProcedureContactDS(exportProcedureSetting, procedureId, debtorId, manProcId)
            ExportContacts(writer, contact_ds)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о контрагентах - успешно", 0)
            End If

            'экспорт данных об обязательствах
            If Not logAction Is Nothing Then
                ' The text is Nothing here and again before the registry and after the money
                ' section, so the callback receives a null message with 7 at these points.
                logAction.Invoke(Nothing, 7)
            End If
            ' Account categories, commitments and suggestions are read without any procedure or
            ' debtor id and are written as whole tables.
            ExportAccountCategories(writer)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных об обязательствах..", 7)
            End If
            ExportCommitments(writer)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных об обязательствах - успешно", 0)
            End If


            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных об предложениях ВУ..", 7)
            End If
            ExportSuggestions(writer)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных об предложениях ВУ - успешно", 0)
            End If


            'экспорт реестра кредиторов
            If Not logAction Is Nothing Then
                logAction.Invoke(Nothing, 7)
            End If
            ' Claims and registry rows end up in one CreditorRegistryDS: CreditorClaimBO returns
            ' it and CreditorRegistryBO fills its registry table. It is loaded unconditionally,
            ' even when neither registry section is enabled, because both registry exporters below
            ' read this same dataset.
            Dim creditorRegistry As CreditorRegistryDS = BO.CreditorClaimBO.GetAllByManProcId(manProcId, False, Nothing)
            BO.CreditorRegistryBO.GetAllByManProcId(manProcId, creditorRegistry, Nothing)
            If exportProcedureSetting.ExportCreditorRegistry AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт реестра кредиторов..", 0)
            End If
            ' The main registry comes before the current one. When both are on, claim history and
            ' pledges are written by the main registry step and skipped by the current one.
            ExportCreditorRegistryOrNonExport(writer, exportProcedureSetting, creditorRegistry, manProcId, isBuilderDeptor)
            If exportProcedureSetting.ExportCreditorRegistry AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт реестра кредиторов - успешно", 0)
            End If
            'экспорт текущих требований
            If exportProcedureSetting.ExportCurrentCreditorRegistry AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт текущих требований..", 0)
            End If
            ' The current registry exporter receives the same dataset and applies its own queue
            ' filter to it.
            ExportCreditorCurRegistryOrNonExport(writer, exportProcedureSetting, creditorRegistry, manProcId)
            If exportProcedureSetting.ExportCurrentCreditorRegistry AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт текущих требований - успешно", 0)
            End If
            'Финанализ
            If exportProcedureSetting.ExportFinanaliz AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт финанализа..", 7)
            End If
            ExportFinanalizOrNonExport(writer, exportProcedureSetting, manProcId)
            If exportProcedureSetting.ExportFinanaliz AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт финанализа - успешно", 0)
            End If
            'экспорт конкурсной массы
            If exportProcedureSetting.ExportMassa AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт конкурсной массы..", 7)
            End If
            ' procedureId is passed along because the estate exporter adds groups for two
            ' procedure types.
            ExportKMOrNonExport(writer, exportProcedureSetting, manProcId, procedureId)
            If exportProcedureSetting.ExportMassa AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт конкурсной массы - успешно", 0)
            End If

            'экспорт доходов/расходов
            If exportProcedureSetting.ExportAccountTransaction AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт доходов/расходов..", 7)
            End If
            ' The money section runs after the estate, whatever the settings, so its element or
            ' placeholder always follows BankruptcyEstate.
            ExportAccountTransactionsOrNonExport(writer, exportProcedureSetting, manProcId)
            If exportProcedureSetting.ExportAccountTransaction AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт доходов/расходов - успешно", 0)
            End If

            If Not logAction Is Nothing Then
                logAction.Invoke(Nothing, 7)
            End If
            ' The link between estate items and claims is written only when both the estate and
            ' current claims are exported and ItemListCreditorClaimController allows it for this
            ' procedure. In every other case no element at all is written for it, not even a
            ' placeholder.
            If exportProcedureSetting.ExportMassa AndAlso exportProcedureSetting.ExportCurrentCreditorRegistry AndAlso GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(procedureId) Then
                'связь объектов КМ и требований
                If Not logAction Is Nothing Then
                    logAction.Invoke("Экспорт связи залогового имущества и текущего требования..", 0)
                End If
                ExportItemListCreditorClaim(writer, manProcId)
                If Not logAction Is Nothing Then
                    logAction.Invoke("Экспорт связи залогового имущества и текущего требования - успешно", 0)
                End If
            End If
            'экспорт делопроизводства
            If exportProcedureSetting.ExporMail AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт делопроизводства..", 7)
            End If
            ' Placeholder or mail data; the setting name ExporMail is used as it stands.
            ExportMailsOrNonExport(writer, exportProcedureSetting, manProcId)
            If exportProcedureSetting.ExporMail AndAlso Not logAction Is Nothing Then
                logAction.Invoke("Экспорт делопроизводства - успешно", 0)
            End If
            'экспорт тсупругов и иждевенцах
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о супругах и иждивенцах..", 7)
            End If
            ' The debtor id comes from the procedure row loaded at the start, not from the
            ' debtorId argument.
            ExportDebtorFamily(writer, manProcDS.ManagerProcedure(0).deptor_id)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт данных о супругах и иждивенцах - успешно", 0)
            End If
            'ЗКСП
            If exportProcedureSetting.ExportCreditorRegistry Then
                If Not logAction Is Nothing Then
                    logAction.Invoke("Экспорт заявлений кредиторов..", 0)
                End If
                ExportACAPStatements(writer, manProcId)
                If Not logAction Is Nothing Then
                    logAction.Invoke("Экспорт заявлений кредиторов - успешно", 0)
                End If
            End If
            'объявления ЕФРСБ
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт объявлений ЕФРСБ..", 0)
            End If
            ' Always runs; the registry flag only widens the set of message types selected.
            ExportEfrsbDemands(writer, exportProcedureSetting, manProcId)
            If Not logAction Is Nothing Then
                logAction.Invoke("Экспорт объявлений ЕФРСБ - успешно", 0)
            End If

        End Sub

        ''' <summary>
        ''' Writes an empty placeholder element. XmlWriter.WriteStartElement(localName, ns) treats
        ''' its second argument as a namespace URI, so the text becomes the namespace of the empty
        ''' element rather than its content.
        ''' </summary>
        Public Shared Sub WriteNonExport(ByVal writer As XmlWriter, ByVal name As String, Optional ByVal text As String = cn)
            writer.WriteStartElement(name, text)
            writer.WriteEndElement()
            writer.Flush()
        End Sub
        ''' <summary>
        ''' Uses the same two-argument overload: amaVersion becomes the namespace of an empty
        ''' AMAVersion element, not its text content.
        ''' </summary>
        Public Shared Sub ExportAmaVersion(ByVal writer As XmlWriter, ByVal amaVersion As String)
            writer.WriteStartElement("AMAVersion", amaVersion)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Writes the procedure table with no wrapping element and no flush, unlike most exporters
        ''' here.
        ''' </summary>
        Public Shared Sub ExportManagerProcedure(ByVal writer As XmlWriter, ByVal manProcDS As ManagerProcedureDS)
            ExportImportProcedureController.WriteTableDataInXML(writer, manProcDS.ManagerProcedure)
        End Sub


        ''' <summary>
        ''' Opens DebtorFamilyRows first, so both branches land inside it: the family rows when
        ''' there are any, otherwise a placeholder named after the table and carrying the default
        ''' text.
        ''' </summary>
        Public Shared Sub ExportDebtorFamily(ByVal writer As XmlWriter, ByVal debtorId As Guid)
            writer.WriteStartElement("DebtorFamilyRows")
            ' The DAO is built on the shared DB.g_Connection and reads by debtor id.
            Dim debtorFamilyDS = (New Global.GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(DB.g_Connection)).GetDataSetByDebtorId(debtorId, Nothing)
            If debtorFamilyDS.DebtorFamily.Count > 0 Then
                ExportImportProcedureController.WriteTableDataInXML(writer, debtorFamilyDS.DebtorFamily)
            Else
                WriteNonExport(writer, debtorFamilyDS.DebtorFamily.TableName)
            End If
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Same pattern as ExportDebtorFamily, applied to the creditor statements of the procedure:
        ''' rows go inside ACAP_Statements, or a placeholder named after the table when there are
        ''' none.
        ''' </summary>
        Public Shared Sub ExportACAPStatements(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            writer.WriteStartElement("ACAP_Statements")
            Dim acapStatementDS = Global.GARTARO.CreditorRegistry.Controllers.StatementDataController.GetAcapStatementDSByManProcId(manProcId, DB.g_Connection, Nothing)
            If acapStatementDS.acap_statement.Count > 0 Then
                ExportImportProcedureController.WriteTableDataInXML(writer, acapStatementDS.acap_statement)
            Else
                WriteNonExport(writer, acapStatementDS.acap_statement.TableName)
            End If
            writer.WriteEndElement()
            writer.Flush()
        End Sub
        ''' <summary>
        ''' DBCommon.ProcedureForPhysical decides the layout from the procedure type, not from the
        ''' debtor row itself.
        ''' </summary>
        Public Shared Sub ExportDebtor(ByVal writer As XmlWriter, ByVal debtorId As Guid, ByVal procedureId As Guid)
            If DBCommon.ProcedureForPhysical(procedureId) Then
                ExportDebtorPhysical(writer, debtorId)
            Else
                ExportDebtorLegal(writer, debtorId)
            End If
        End Sub

        ''' <summary>
        ''' For physical debtors, the first row of the loaded DeptorDS is taken and its own name
        ''' parts are copied into the manager name columns in memory, so the written row carries the
        ''' debtor's name in both sets of fields.
        ''' </summary>
        Public Shared Sub ExportDebtorPhysical(ByVal writer As XmlWriter, ByVal debtorID As Guid)
            Dim ds As DeptorDS = BO.DeptorBO.GetById(debtorID)
            Dim debtor = ds.Deptor.FirstOrDefault()
            debtor.manager_firstname = debtor.first_name
            debtor.manager_lastname = debtor.last_name
            debtor.manager_middlename = debtor.middle_name

            ' When present, the declension element is written before the Deptor table, so it
            ' precedes the debtor row in the file.
            If Not debtor.Isdeclension_idNull() Then
                ExportNameDeclension(writer, debtor.declension_id)
            End If
            ExportImportProcedureController.WriteTableDataInXML(writer, ds.Deptor)
        End Sub
        ''' <summary>
        ''' Legal debtors are written exactly as loaded, with no name copying and no declension
        ''' element.
        ''' </summary>
        Public Shared Sub ExportDebtorLegal(ByVal writer As XmlWriter, ByVal debtorId As Guid)
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.DeptorBO.GetById(debtorId).Deptor)
        End Sub

        ''' <summary>
        ''' Team rows of the procedure go inside ManagerProcedureTeams. An empty table still
        ''' produces the wrapping element.
        ''' </summary>
        Public Shared Sub ExportManagerProcedureTeams(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            writer.WriteStartElement("ManagerProcedureTeams")
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.ManagerProcedureTeamBO.GetAll(manProcID, Nothing).ManagerProcedureTeam)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Worker rows go inside Workers. They are selected by debtor, not by procedure.
        ''' </summary>
        Public Shared Sub ExportWorkers(ByVal writer As XmlWriter, ByVal debtorId As Guid)
            writer.WriteStartElement("Workers")
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.WorkerBO.GetByDeptorId(debtorId, Nothing).Worker)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Account rows are written one at a time so the note can be nulled on each row just before
        ''' it is written. The change stays in memory only.
        ''' </summary>
        Public Shared Sub ExportDebtorAccounts(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal deptorID As Guid)
            writer.WriteStartElement("DebtorAccounts")
            Dim deptorAccounts As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorId(deptorID, Nothing)
            For Each deptorAccount As DeptorAccountDS.DeptorAccountRow In deptorAccounts.DeptorAccount
                If Not exportProcedureSetting.ExportNotes Then
                    deptorAccount.Setaccount_noteNull()
                End If
                ExportImportProcedureController.WriteRowDataInXML(writer, deptorAccounts.DeptorAccount.Columns, deptorAccount, deptorAccounts.DeptorAccount.TableName)
            Next
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Loads the person declension record and stores it as Newtonsoft.Json text next to its id.
        ''' When nothing is found, no element is written at all.
        ''' </summary>
        Public Shared Sub ExportNameDeclension(ByVal writer As XmlWriter, ByVal declensionId As Guid)
            Dim declensionInfo = DeclensionDAOFactory.CreateForPerson(DB.g_Connection).GetById(declensionId, Nothing)
            If Not declensionInfo Is Nothing Then
                writer.WriteStartElement("NameDeclension")
                Dim json As String = JsonConvert.SerializeObject(declensionInfo)
                writer.WriteElementString("declension_id", declensionId.ToString())
                writer.WriteElementString("json", json.ToString())
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' Builds the contact list for the file. It starts from all contacts found for the
        ''' procedure and debtor, then adds every contact referred to by the debtor, its accounts,
        ''' the procedure row and the workers, once per contact_id. Every row, loaded or added, has
        ''' its description nulled when notes are off.
        ''' </summary>
        Public Shared Function GetProcedureContactDS(exportProcedureSetting As ExportProcedureSetting, ByVal procedureId As Guid, ByVal debtorId As Guid, ByVal manProcId As Guid) As ContactDS
            ' Every later step checks contact_id against the rows loaded here, so a referenced
            ' contact that is already present is not added a second time.
            Dim ds As ContactDS = BO.ContactBO.GetByFilter(New ContactDS, procedureId, debtorId, String.Empty, New ArrayList, True)  'все контакты
            ' With notes off, description is cleared on each loaded row here; each added row gets
            ' the same treatment as it is added below.
            If Not exportProcedureSetting.ExportNotes Then
                For Each loadedContact As ContactDS.ContactRow In ds.Contact
                    loadedContact.SetdescriptionNull()
                Next
            End If

            '01    ИФНС
            Dim debtor = BO.DeptorBO.GetById(debtorId)
            ' Only the first Deptor row is used for all the debtor references below.
            Dim debtorRow = debtor.Deptor(0)
            Dim ifnsIsNotIn_ds = Not debtor.Deptor(0).Isifns_idNull()
            ' Tax office reference: the contact is fetched and copied into a new row first, and
            ' only then checked by contact_id. A duplicate copy is never added to the table.
            If ifnsIsNotIn_ds Then
                Dim contactToAdd As ContactDS.ContactRow = BO.ContactBO.GetById(debtor.Deptor(0).ifns_id, Nothing, Nothing).Contact(0)
                Dim newContact As ContactDS.ContactRow = ds.Contact.NewContactRow()
                ' ItemArray copies every column value into a row created by ds.Contact. This is
                ' needed because DataTable rejects adding a row that already belongs to another
                ' table.
                newContact.ItemArray = contactToAdd.ItemArray  'Контактное лицо
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = newContact.contact_id)
                If contactIsNotIn_ds Then
                    If Not exportProcedureSetting.ExportNotes Then
                        newContact.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(newContact)
                End If
            End If
            '02 Учреждение, в котором дожен быть зарегистрирован должник (living_wage_contact_id)
            If Not debtorRow.Isliving_wage_contact_idNull() AndAlso Not ds.Contact.Any(Function(c) c.contact_id = debtorRow.living_wage_contact_id) Then
                Dim mainCreditorDS As ContactDS = BO.ContactBO.GetById(debtorRow.living_wage_contact_id(), Nothing, Nothing)
                If mainCreditorDS.Contact.Any() Then
                    Dim mainCreditorRow As ContactDS.ContactRow = mainCreditorDS.Contact.First()
                    Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                    contactsRow.ItemArray = mainCreditorRow.ItemArray  'Контактное лицо
                    If Not exportProcedureSetting.ExportNotes Then
                        contactsRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(contactsRow)
                End If

            End If
            '03 Банк, в котором онткрыт основной счет(account_contact_id)
            If Not debtorRow.Isaccount_contact_idNull() Then
                Dim deptorAccountContact = BO.ContactBO.GetById(debtorRow.account_contact_id, Nothing, Nothing).Contact(0)
                Dim deptorAccountContactTempRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                deptorAccountContactTempRow.ItemArray = deptorAccountContact.ItemArray
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = deptorAccountContactTempRow.contact_id)
                If contactIsNotIn_ds Then
                    If Not exportProcedureSetting.ExportNotes Then
                        deptorAccountContactTempRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(deptorAccountContactTempRow)
                    ' The self-reference test stops a bank that is its own main bank from being
                    ' fetched again.
                    If Not deptorAccountContactTempRow.Ismain_bank_idNull AndAlso Not deptorAccountContactTempRow.main_bank_id = deptorAccountContactTempRow.contact_id Then
                        Dim bankNotIn_ds = Not ds.Contact.Any(Function(mb) mb.contact_id = deptorAccountContactTempRow.main_bank_id)
                        If bankNotIn_ds Then
                            Dim mainBank As ContactDS.ContactRow = BO.ContactBO.GetById(deptorAccountContactTempRow.main_bank_id(), Nothing, Nothing).Contact(0)
                            Dim mainBankTemp As ContactDS.ContactRow = ds.Contact.NewContactRow()
                            mainBankTemp.ItemArray = mainBank.ItemArray
                            If Not exportProcedureSetting.ExportNotes Then
                                mainBankTemp.SetdescriptionNull()
                            End If
                            ds.Contact.AddContactRow(mainBankTemp)

                        End If
                    End If
                End If
            End If

            'Считаем счет должника(включая основной)
            Dim deptorAccounts As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorId(debtorId, Nothing)
            ' Every debtor account repeats the bank and parent-bank step, so banks of secondary
            ' accounts are included too. Example: two accounts at bank B whose main bank is M; the
            ' first account adds B and M, the second finds B already present and skips.
            For Each deptorAccount As DeptorAccountDS.DeptorAccountRow In deptorAccounts.DeptorAccount
                'Банк, в котором онткрыт счет должника (account_contact_id)
                Dim deptorAccountContact As ContactDS.ContactRow = BO.ContactBO.GetById(deptorAccount.account_contact_id, Nothing, Nothing).Contact(0)
                Dim deptorAccountContactTempRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                deptorAccountContactTempRow.ItemArray = deptorAccountContact.ItemArray
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = deptorAccountContactTempRow.contact_id)
                If contactIsNotIn_ds Then
                    If Not exportProcedureSetting.ExportNotes Then
                        deptorAccountContactTempRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(deptorAccountContactTempRow)

                    If Not deptorAccountContactTempRow.Ismain_bank_idNull AndAlso Not deptorAccountContactTempRow.main_bank_id = deptorAccountContactTempRow.contact_id Then
                        Dim mainBankNotIn_ds = Not ds.Contact.Any(Function(mb) mb.contact_id = deptorAccountContactTempRow.main_bank_id)
                        If mainBankNotIn_ds Then
                            Dim mainBank As ContactDS.ContactRow = BO.ContactBO.GetById(deptorAccountContactTempRow.main_bank_id, Nothing, Nothing).Contact(0)
                            Dim mainBankTemp As ContactDS.ContactRow = ds.Contact.NewContactRow()
                            mainBankTemp.ItemArray = mainBank.ItemArray
                            If Not exportProcedureSetting.ExportNotes Then
                                mainBankTemp.SetdescriptionNull()
                            End If
                            ds.Contact.AddContactRow(mainBankTemp)
                        End If
                    End If
                End If
            Next


            Dim manprocdataRow As ManagerProcedureDS.ManagerProcedureRow
            ' Procedure-level references come from the first row of a fresh GetByManProcId call.
            Dim manproc = BO.ManagerProcedureBO.GetByManProcId(manProcId)
            manprocdataRow = manproc.ManagerProcedure(0)


            ' Procedure contact: it is fetched, then added as a copy only when its contact_id is
            ' not yet in ds.
            If Not manprocdataRow.Iscontact_idNull Then
                Dim contactRow As ContactDS.ContactRow = BO.ContactBO.GetById(manprocdataRow.contact_id, Nothing, Nothing).Contact(0)
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = contactRow.contact_id)
                If contactIsNotIn_ds Then
                    Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                    contactsRow.ItemArray = contactRow.ItemArray
                    If Not exportProcedureSetting.ExportNotes Then
                        contactsRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(contactsRow)
                End If
            End If


            ' Newspaper and Rosreestr references tolerate an empty fetch: the Any and Count checks
            ' skip adding when no contact row comes back.
            If Not manprocdataRow.Isnewspaper_contact_idNull Then
                Dim contactsDS = BO.ContactBO.GetById(manprocdataRow.newspaper_contact_id, Nothing, Nothing)
                If contactsDS.Contact.Any() Then
                    Dim contactRow As ContactDS.ContactRow = contactsDS.Contact(0)
                    Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = contactRow.contact_id)
                    If contactIsNotIn_ds Then
                        Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                        contactsRow.ItemArray = contactRow.ItemArray
                        If Not exportProcedureSetting.ExportNotes Then
                            contactsRow.SetdescriptionNull()
                        End If
                        ds.Contact.AddContactRow(contactsRow)

                    End If
                End If
            End If


            ' The declarant and the owner follow the same fetch, check and copy steps as the
            ' procedure contact.
            If Not manprocdataRow.Isdeclarant_idNull Then
                Dim contactRow As ContactDS.ContactRow = BO.ContactBO.GetById(manprocdataRow.declarant_id, Nothing, Nothing).Contact(0)
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = contactRow.contact_id)
                If contactIsNotIn_ds Then
                    Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                    contactsRow.ItemArray = contactRow.ItemArray
                    If Not exportProcedureSetting.ExportNotes Then
                        contactsRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(contactsRow)

                End If
            End If
            If Not manprocdataRow.Isowner_contact_idNull Then
                Dim contactRow As ContactDS.ContactRow = BO.ContactBO.GetById(manprocdataRow.owner_contact_id, Nothing, Nothing).Contact(0)
                Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = contactRow.contact_id)
                If contactIsNotIn_ds Then
                    Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                    contactsRow.ItemArray = contactRow.ItemArray
                    If Not exportProcedureSetting.ExportNotes Then
                        contactsRow.SetdescriptionNull()
                    End If
                    ds.Contact.AddContactRow(contactsRow)

                End If
            End If
            If Not manprocdataRow.Isrosreestr_idNull Then
                Dim contactsDS = BO.ContactBO.GetById(manprocdataRow.rosreestr_id, Nothing, Nothing)
                If contactsDS.Contact.Count > 0 Then
                    Dim contactRow As ContactDS.ContactRow = contactsDS.Contact(0)
                    Dim contactIsNotIn_ds = Not ds.Contact.Any(Function(c) c.contact_id = contactRow.contact_id)
                    If contactIsNotIn_ds Then
                        Dim contactsRow As ContactDS.ContactRow = ds.Contact.NewContactRow()
                        contactsRow.ItemArray = contactRow.ItemArray
                        If Not exportProcedureSetting.ExportNotes Then
                            contactsRow.SetdescriptionNull()
                        End If
                        ds.Contact.AddContactRow(contactsRow)

                    End If
                End If
            End If

            ' The Where clause is evaluated lazily, so each worker is tested against ds.Contact at
            ' the moment it is reached, including contacts added for earlier workers in this loop.
            ' Two workers with the same contact_id therefore add it only once. The loop enumerates
            ' workerDs.Worker, which does not change while rows are added to ds.Contact.
            Dim workerDs As WorkerDS = BO.WorkerBO.GetByDeptorId(debtorId, Nothing)
            For Each workers As WorkerDS.WorkerRow In workerDs.Worker.Where(Function(w) Not ds.Contact.Any(Function(c) c.contact_id = w.contact_id))
                Dim workersContact = BO.ContactBO.GetById(workers.contact_id, Nothing, Nothing).Contact(0)
                Dim newWorkerContact As ContactDS.ContactRow = ds.Contact.NewContactRow()
                newWorkerContact.ItemArray = workersContact.ItemArray
                If Not exportProcedureSetting.ExportNotes Then
                    newWorkerContact.SetdescriptionNull()
                End If
                ds.Contact.AddContactRow(newWorkerContact)

            Next
            ' The caller writes this dataset as the single Contacts element.
            Return ds
        End Function

        ''' <summary>
        ''' The whole contact table goes inside Contacts, in the order the rows were loaded and
        ''' added.
        ''' </summary>
        Public Shared Sub ExportContacts(ByVal writer As XmlWriter, ByVal contactDS As ContactDS)
            writer.WriteStartElement("Contacts")
            ExportImportProcedureController.WriteTableDataInXML(writer, contactDS.Contact)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Merges the categories of four type codes, I, E, D and P, into one AccountDS in that
        ''' order. Unlike the other sections, the AccountCategories element is left out entirely
        ''' when the merged table is empty.
        ''' </summary>
        Public Shared Sub ExportAccountCategories(ByVal writer As XmlWriter)
            Dim ds As AccountDS = New AccountDS()

            ds.Merge(BO.AccountCategoryBO.GetByType("I"))
            ds.Merge(BO.AccountCategoryBO.GetByType("E"))
            ds.Merge(BO.AccountCategoryBO.GetByType("D"))
            ds.Merge(BO.AccountCategoryBO.GetByType("P"))

            If ds.AccountCategory.Any() Then
                writer.WriteStartElement("AccountCategories")
                ExportImportProcedureController.WriteTableDataInXML(writer, ds.AccountCategory)
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' Commitments come from CommitmentBO.GetAll with no procedure filter. An empty table still
        ''' produces the wrapping element.
        ''' </summary>
        Public Shared Sub ExportCommitments(ByVal writer As XmlWriter)
            writer.WriteStartElement("Commitments")
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.CommitmentBO.GetAll().Commitment)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Suggestions are handled the same way as commitments, inside a Suggestions element.
        ''' </summary>
        Public Shared Sub ExportSuggestions(ByVal writer As XmlWriter)
            writer.WriteStartElement("Suggestions")
            ExportImportProcedureController.WriteTableDataInXML(writer, SuggestionBO.GetAll().Suggestion)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        'Финанализ
        Public Shared Sub ExportFinanalizOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcID As Guid)
            ' When enabled, Finanaliz rows are written with no wrapping element; when disabled, a
            ' Finanaliz placeholder element is written. The file therefore has a different shape
            ' in the two cases.
            If exportProcedureSetting.ExportFinanaliz Then
                ExportFinanaliz(writer, manProcID)
            Else
                WriteNonExport(writer, "Finanaliz", "Раздел не экспортировался")
            End If
        End Sub

        ''' <summary>
        ''' Each Finanaliz row is followed directly by its own data rows, so parents and children
        ''' interleave: analysis A, A's data, analysis B, B's data. The data is read before the
        ''' parent row is written, which changes only the order of the reads.
        ''' </summary>
        Public Shared Sub ExportFinanaliz(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            Dim finanalizDS As FinanalizDS = BO.FA.FinanalizBO.GetList(manProcID)
            For Each finanalizRow As FinanalizDS.FinanalizRow In finanalizDS.Finanaliz
                Dim finanalizDataDS As FInanalizDataNbDS = BO.FA.FinanalizDataBO.GetList(finanalizRow.finanaliz_id)
                ExportImportProcedureController.WriteRowDataInXML(writer, finanalizDS.Finanaliz.Columns, finanalizRow, finanalizDS.Finanaliz.TableName)

                For Each finanalizDataRow As FInanalizDataNbDS.FinanalizDataNbRow In finanalizDataDS.FinanalizDataNb
                    ExportImportProcedureController.WriteRowDataInXML(writer, finanalizDataDS.FinanalizDataNb.Columns, finanalizDataRow, finanalizDataDS.FinanalizDataNb.TableName)
                Next
            Next
        End Sub

        'конкурсная масса
        Public Shared Sub ExportKMOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcID As Guid, ByVal procedureId As System.Guid)
            ' Chooses between the full estate section and a BankruptcyEstate placeholder, so
            ' either way an element with that name appears at this point.
            If exportProcedureSetting.ExportMassa Then
                ExportKM(writer, exportProcedureSetting, manProcID, procedureId)
            Else
                WriteNonExport(writer, "BankruptcyEstate", "Раздел не экспортировался")
            End If
        End Sub


        ''' <summary>
        ''' Writes BankruptcyEstate with three children in this order: ItemGroups, Items and
        ''' DebtorDebts.
        ''' </summary>
        Public Shared Sub ExportKM(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcID As Guid, ByVal procedureId As System.Guid)
            writer.WriteStartElement("BankruptcyEstate")
            ' The 21 system group ids are given to ItemGroupBO.GetListExcludeId together with
            ' manProcID. For the two procedure types checked below, eight personal group ids are
            ' added to the list.
            Dim itemGroupsId As New List(Of Guid)
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Property))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Transport))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.RecordableProperty))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Pledge))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Deputy))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Others))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.NotOnFinancialState))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.IntangibleAssets))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.ProvableInventory))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.ImprovableRealty))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.NotImprovableRealty))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.BankLnvestAll))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.BankLnvestFin))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Statute))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.PrivatAirTransport))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Weapon))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.OtherMovableAndImmovableProperty))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.TheDebtor))
            itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.CreditRegistryOfRequestsCreditor))
            If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MovableProperty))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Shares))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ValuableProperty))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables))
                itemGroupsId.Add(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MeansOfIndividualization))

            End If
            Dim itemGroupDs As ItemGroupDS = BO.ItemGroupBO.GetListExcludeId(manProcID, itemGroupsId)
            Dim itemGroupRows As New List(Of ItemGroupDS.ItemGroupRow)
            itemGroupRows.AddRange(itemGroupDs.ItemGroup.ToList)

            ' For the same two procedure types, the rows from GetCustomGroupForPhysicList are
            ' appended after the rows of the first query.
            If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                Dim customGroupForPhysicPerson = BO.ItemGroupBO.GetCustomGroupForPhysicList()
                itemGroupRows.AddRange(customGroupForPhysicPerson.ItemGroup.ToList)
            End If


            'фильтровать на стороне базы плохо т.к.в базу прийдется передовать id всех категорий иначе никак
            Dim itemListDs As ItemListDS = BO.ItemListBO.GetListForKMAndIG(manProcID)
            ' Every group row, appended ones included, is written with the column set and table
            ' name of itemGroupDs.ItemGroup.
            writer.WriteStartElement("ItemGroups")
            For Each row As ItemGroupDS.ItemGroupRow In itemGroupRows
                ExportImportProcedureController.WriteRowDataInXML(writer, itemGroupDs.ItemGroup.Columns, row, itemGroupDs.ItemGroup.TableName)
            Next
            writer.WriteEndElement()
            writer.Flush()


            Dim items = New List(Of ItemListDS.ItemListRow)
            ' Item filter: with the main registry off, items tied to a claim (claim_id set) are
            ' dropped; then any item whose name is null or empty is dropped. Example: items P
            ' (claim, named), Q (no claim, empty name) and R (no claim, named) give only R with
            ' the registry off, and P and R with it on.
            If Not exportProcedureSetting.ExportCreditorRegistry Then
                items = itemListDs.ItemList.Where(Function(il) il.Isclaim_idNull).ToList
            Else
                items = itemListDs.ItemList.ToList
            End If
            items = items.Where(Function(il) Not il.IsnameNull AndAlso Not String.IsNullOrEmpty(il.name)).ToList

            writer.WriteStartElement("Items")
            For Each row As ItemListDS.ItemListRow In items
                ExportImportProcedureController.WriteRowDataInXML(writer, itemListDs.ItemList.Columns, row, itemListDs.ItemList.TableName)
            Next
            writer.WriteEndElement()
            writer.Flush()


            ' Debtor debts of the procedure go in the last child element. The WriteEndElement
            ' after it closes BankruptcyEstate itself.
            writer.WriteStartElement("DebtorDebts")
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.DeptorDebtsBO.GetDeptors(manProcID, False).DeptorsDebt)
            writer.WriteEndElement()
            writer.Flush()

            writer.WriteEndElement()
            writer.Flush()
        End Sub

        Public Shared Sub ExportAccountTransactionsOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcID As Guid)
            ' Chooses between the full money section and a MonetaryTransactions placeholder.
            If exportProcedureSetting.ExportAccountTransaction Then
                ExportAccountTransactions(writer, exportProcedureSetting, manProcID)
            Else
                WriteNonExport(writer, "MonetaryTransactions", "Раздел не экспортировался")
            End If
        End Sub

        ''' <summary>
        ''' Writes MonetaryTransactions with Accounts first, then AccountTransactions. Each
        ''' account's own transactions are merged into accounts.AccountTransaction while that
        ''' account is written, and the procedure's income, outcome and transfer transactions are
        ''' merged afterwards. All the collected rows are then written in one pass.
        ''' </summary>
        Public Shared Sub ExportAccountTransactions(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcID As Guid)
            writer.WriteStartElement("MonetaryTransactions") 'движение денежных средств
            Dim accounts = BO.AccountBO.GetAll(manProcID, Nothing, Nothing)
            writer.WriteStartElement("Accounts")
            For Each account As AccountDS.AccountRow In accounts.Account
                If Not exportProcedureSetting.ExportNotes Then
                    account.SetnotesNull()
                End If
                ' DataTable.Merge matches incoming rows to existing ones by primary key when the
                ' table defines one. In that case a transaction reached both through its account
                ' and through its type is kept as a single row.
                accounts.AccountTransaction.Merge(BO.AccountBO.GetById(account.account_id).AccountTransaction)
                ExportImportProcedureController.WriteRowDataInXML(writer, accounts.Account.Columns, account, accounts.Account.TableName)
            Next
            writer.WriteEndElement()
            writer.Flush()

            writer.WriteStartElement("AccountTransactions")
            accounts.AccountTransaction.Merge(BO.AccountTransactionBO.GetByManprocIdTransactionType2(manProcID, DBCommon.AccountingTypeEnum.Income).AccountTransaction)
            accounts.AccountTransaction.Merge(BO.AccountTransactionBO.GetByManprocIdTransactionType2(manProcID, DBCommon.AccountingTypeEnum.Outcome).AccountTransaction)
            accounts.AccountTransaction.Merge(BO.AccountTransactionBO.GetByManprocIdTransactionType2(manProcID, DBCommon.AccountingTypeEnum.Transfer).AccountTransaction)
            For Each accountTransaction As AccountDS.AccountTransactionRow In accounts.AccountTransaction
                ' fedresurs_message_num is cleared on every transaction whatever the settings;
                ' notes are cleared only when notes are off.
                accountTransaction.Setfedresurs_message_numNull()
                If Not exportProcedureSetting.ExportNotes Then
                    accountTransaction.SetnotesNull()
                End If
                ExportImportProcedureController.WriteRowDataInXML(writer, accounts.AccountTransaction.Columns, accountTransaction, accounts.AccountTransaction.TableName)
            Next
            writer.WriteEndElement()
            writer.Flush()
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        'Связь выгрузка требований, связанных с имуществом, в файл
        Public Shared Sub ExportItemListCreditorClaim(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            ' Item-to-claim links of the procedure go inside ItemClaimLink. SetDataInFile calls
            ' this only under the conditions it checks.
            writer.WriteStartElement("ItemClaimLink")
            ExportImportProcedureController.WriteTableDataInXML(writer, OBVEVO.Data.ItemListCreditorClaim.BO.ItemListCreditorClaimBO.GetAllByManProcId(manProcId, Nothing).ItemListCreditorClaimTable)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        'Делопроизводство
        Public Shared Sub ExportMailsOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcId As Guid)
            ' Chooses between the full mail section and a Mails placeholder.
            If exportProcedureSetting.ExporMail Then
                ExportMails(writer, manProcId)
            Else
                WriteNonExport(writer, "Mails", "Раздел не экспортировался")
            End If
        End Sub


        ''' <summary>
        ''' Writes Mails with four children in this order: MailRegistries, MailOuts, MailIns and
        ''' MailOthers.
        ''' </summary>
        Public Shared Sub ExportMails(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            writer.WriteStartElement("Mails")
            writer.WriteStartElement("MailRegistries")
            ' Registries are filtered with an empty text and an empty list, the same empty-filter
            ' form used for the base contact load.
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.Mail.MailRegistryBO.GetByFilter(manProcId, String.Empty, New ArrayList).MailRegistry)
            writer.WriteEndElement()
            writer.Flush()

            writer.WriteStartElement("MailOuts")
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.MailOutBO.GetByManProcId(manProcId, Nothing).MailOut)
            writer.WriteEndElement()
            writer.Flush()

            writer.WriteStartElement("MailIns")
            Dim mailInTable = BO.Mail.MailInBO.GetByManProcId(manProcId, Nothing).MailIn
            ' code_mark is cleared on each incoming mail row in memory before the table is
            ' written.
            For Each maiIn In mailInTable
                maiIn.Setcode_markNull()
            Next
            ExportImportProcedureController.WriteTableDataInXML(writer, mailInTable)
            writer.WriteEndElement()
            writer.Flush()

            writer.WriteStartElement("MailOthers")
            ' Agreement, order and other mail are written one after another, in that order, into
            ' the single MailOthers element.
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.MailOtherBO.GetAll(manProcId, DBCommon.MailTypeEnum.MailAgreement).MailOther)
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.MailOtherBO.GetAll(manProcId, DBCommon.MailTypeEnum.MailOrder).MailOther)
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.MailOtherBO.GetAll(manProcId, DBCommon.MailTypeEnum.MailOther).MailOther)
            writer.WriteEndElement()
            writer.Flush()
            writer.WriteEndElement()
            writer.Flush()
        End Sub


        'объявления ЕФРСБ
        Public Shared Sub ExportEfrsbDemands(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal manProcId As Guid)
            ' Message type 1 is always selected; 25 and 26 are added only when the main registry
            ' is exported. An empty result still produces an EfrsbDemands element.
            writer.WriteStartElement("EfrsbDemands")
            Dim types = New List(Of Int16) From {1S}
            If exportProcedureSetting.ExportCreditorRegistry Then
                types.Add(25S)
                types.Add(26S)
            End If
            Dim efrsbDemandDAO As New EfrsbDemandDAO(DB.g_Connection)
            Dim efrsbDemands = efrsbDemandDAO.DoSelectCommandByManProcIdAndMessageType(manProcId, types.ToArray(), Nothing, Nothing)
            ExportImportProcedureController.WriteTableDataInXML(writer, efrsbDemands.EfrsbDemand)
            writer.WriteEndElement()
            writer.Flush()
        End Sub
        Public Shared Sub ExportCreditorCurRegistryOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal creditorRegistry As CreditorRegistryDS, ByVal manProcId As Guid)
            ' When current claims are exported, history and pledges are written here only if the
            ' main registry is off, because ExportCreditorRegistry writes them otherwise. With
            ' both sections off they are not written at all.
            If exportProcedureSetting.ExportCurrentCreditorRegistry Then
                ExportCreditorCurRegistry(writer, creditorRegistry)
                If Not exportProcedureSetting.ExportCreditorRegistry Then
                    ExportClaimHistoryAndPawn(writer, manProcId)
                End If
            Else
                WriteNonExport(writer, "CreditorCurRegistry", "Раздел не экспортировался")
            End If
        End Sub

        ''' <summary>
        ''' Current claims are those with _queue from 11 to 15, taken in claim_id order and written
        ''' as they are met. For each one, its registry row is found by registry_id, and every
        ''' registry row that shares that row's root_id and has queue 11 to 15 is collected once by
        ''' registry_id. The collected rows are written only after all claims, under the name
        ''' CreditorCurRegistry instead of the table name.
        ''' </summary>
        Public Shared Sub ExportCreditorCurRegistry(ByVal writer As XmlWriter, ByVal creditorRegistry As CreditorRegistryDS)
            Dim registryRows As New List(Of CreditorRegistryDS.CreditorRegistryRow)
            ' Example: claims with _queue 3, 11 and 15 keep the last two, and a claim with queue
            ' 16 would also be left out.
            Dim claims = From c As CreditorRegistryDS.CreditorClaimRow In creditorRegistry.CreditorClaim.Rows
                         Where c._queue > 10 AndAlso c._queue < 16
                         Order By c.claim_id
                         Select c

            For Each row In claims
                ' rowVar gives the query its own copy of the loop variable for the lambda to
                ' capture.
                Dim rowVar = row
                Dim registry = DirectCast((From r In creditorRegistry.CreditorRegistry.Rows
                                           Where DirectCast(r, CreditorRegistryDS.CreditorRegistryRow).registry_id = rowVar.registry_id).FirstOrDefault, CreditorRegistryDS.CreditorRegistryRow)
                Dim registriesChildRows = From c As CreditorRegistryDS.CreditorRegistryRow In creditorRegistry.CreditorRegistry.Rows
                                          Where DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).root_id = registry.root_id And
                                              DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue > 10 AndAlso DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue < 16
                                          Order By DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).registry_id
                                          Select DirectCast(c, CreditorRegistryDS.CreditorRegistryRow)
                For Each cr In registriesChildRows
                    Dim crVar = cr
                    ' registryRows.Any keeps each registry row only once. Example: claims C1 and
                    ' C2 whose registry rows share root R add R's rows on C1, and C2 adds nothing
                    ' new.
                    If Not registryRows.Any(Function(z) z.registry_id = crVar.registry_id) Then
                        registryRows.Add(cr)
                    End If
                Next
                ExportImportProcedureController.WriteRowDataInXML(writer, creditorRegistry.CreditorClaim.Columns, row, creditorRegistry.CreditorClaim.TableName)

            Next
            For Each row As CreditorRegistryDS.CreditorRegistryRow In registryRows
                ExportImportProcedureController.WriteRowDataInXML(writer, creditorRegistry.CreditorRegistry.Columns, row, "CreditorCurRegistry")
            Next
        End Sub

        'Реестр кредиторов
        Public Shared Sub ExportCreditorRegistryOrNonExport(ByVal writer As XmlWriter, exportProcedureSetting As ExportProcedureSetting, ByVal creditorRegistry As CreditorRegistryDS, ByVal manProcId As Guid, ByVal isBuilderDeptor As Boolean)
            ' Chooses between the full registry and a CreditorRegistry placeholder. With the
            ' placeholder, no building, history or pledge rows come from this step.
            If exportProcedureSetting.ExportCreditorRegistry Then
                ExportCreditorRegistry(writer, creditorRegistry, manProcId, isBuilderDeptor)
            Else
                WriteNonExport(writer, "CreditorRegistry", "Раздел не экспортировался")
            End If
        End Sub

        ''' <summary>
        ''' For builder debtors, the Building table is written first, before any claim rows.
        ''' </summary>
        Public Shared Sub ExportCreditorRegistry(ByVal writer As XmlWriter, ByVal creditorRegistry As CreditorRegistryDS, manProcId As Guid, ByVal isBuilderDeptor As Boolean)
            If isBuilderDeptor Then
                ExportBuilding(writer, manProcId)
            End If
            Dim registryRows As New List(Of CreditorRegistryDS.CreditorRegistryRow)
            ' Main registry claims are those outside the current claims' queues 11 to 15, except
            ' 41 to 44, 50 and 100. For example, 1, 3, 10 and 45 pass, while 11, 42, 50 and 100 do not.
            Dim claims = From c As CreditorRegistryDS.CreditorClaimRow In creditorRegistry.CreditorClaim.Rows
                         Where (c._queue < 11 OrElse c._queue > 15) AndAlso c._queue <> 100 AndAlso Not (c._queue >= 41 AndAlso c._queue <= 44) AndAlso c._queue <> 50
                         Order By c.claim_id
                         Select c

            ' Same claim-then-registry walk as the current registry, with the main queue filter
            ' applied to both claims and registry rows. Registry rows keep their own table name,
            ' and claim history and pledges follow them.
            For Each row In claims
                Dim rowVar = row
                Dim registry = DirectCast((From r In creditorRegistry.CreditorRegistry.Rows
                                           Where DirectCast(r, CreditorRegistryDS.CreditorRegistryRow).registry_id = rowVar.registry_id).FirstOrDefault, CreditorRegistryDS.CreditorRegistryRow)
                Dim registriesChildRows = From c As CreditorRegistryDS.CreditorRegistryRow In creditorRegistry.CreditorRegistry.Rows
                                          Where DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).root_id = registry.root_id And
                                              (DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue < 11 OrElse DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue > 15) AndAlso
                                              DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue <> 100 AndAlso Not _
                                              (DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue >= 41 AndAlso
                                              DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue <= 44) AndAlso
                                              DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).queue <> 50
                                          Order By DirectCast(c, CreditorRegistryDS.CreditorRegistryRow).registry_id
                                          Select DirectCast(c, CreditorRegistryDS.CreditorRegistryRow)
                For Each cr In registriesChildRows
                    Dim crVar = cr
                    If Not registryRows.Any(Function(z) z.registry_id = crVar.registry_id) Then
                        registryRows.Add(cr)
                    End If
                Next
                ExportImportProcedureController.WriteRowDataInXML(writer, creditorRegistry.CreditorClaim.Columns, row, creditorRegistry.CreditorClaim.TableName)

            Next
            For Each row As CreditorRegistryDS.CreditorRegistryRow In registryRows
                ExportImportProcedureController.WriteRowDataInXML(writer, creditorRegistry.CreditorRegistry.Columns, row, creditorRegistry.CreditorRegistry.TableName)
            Next

            ' This is where history and pledges are written whenever the main registry is
            ' exported.
            ExportClaimHistoryAndPawn(writer, manProcId)
        End Sub


        ''' <summary>
        ''' Building rows of the procedure, with no wrapping element.
        ''' </summary>
        Public Shared Sub ExportBuilding(ByVal writer As XmlWriter, manProcId As Guid)
            ExportImportProcedureController.WriteTableDataInXML(writer, BO.BuildingBO.GetByManProc(manProcId).Building)
        End Sub

        ''' <summary>
        ''' History is loaded into a new CreditorRegistryDS and written first.
        ''' CreditorClaimPawnBO.GetList then fills the pawn table of that same dataset, which is
        ''' written next. Neither table gets a wrapping element.
        ''' </summary>
        Public Shared Sub ExportClaimHistoryAndPawn(ByVal writer As XmlWriter, manProcId As Guid)
            Dim result As CreditorRegistryDS = BO.CreditorClaimHistoryBO.GetAllByManProcId(manProcId, Nothing)
            ExportImportProcedureController.WriteTableDataInXML(writer, result.CreditorClaimHistory)
            BO.CreditorClaimPawnBO.GetList(manProcId, result)
            ExportImportProcedureController.WriteTableDataInXML(writer, result.CreditorClaimPawn)
        End Sub

    End Class
End Namespace
