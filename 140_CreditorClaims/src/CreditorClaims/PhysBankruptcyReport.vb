' Builds a financial-analysis report for a personal bankruptcy procedure. It gathers debtor,
' manager, procedure, account, assembly, creditor-claim, property and request data from the
' database and turns them into one JSON string. That string is handed to an HTML page hosted in a
' WebBrowser. StartGeneration runs RunGeneration on a new thread, which fills ReportContent and
' the storage-folder, date and debtor-name fields before navigating, so the page can pull the
' content through GetContentForReport. The page then calls back through the COM-visible IFinan
' members: PushDiagrammArray stores chart images, and GenerateReport exports the HTML, converts it
' to a .doc through Word, copies it into the procedure's storage folder, opens it and reconciles
' the page's results with the stored debtor-form conclusions. Progress is reported through the
' inherited ProcArgs.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.FA.Controllers.InfoAboutFADebtorPhysicalController
Imports GARTARO.Data.CS.FA.Forms.FormInfoAboutFADebtorPhysical
Imports GARTARO.PersonalProperty.Core
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.FA.PhysBanruptcyDoc
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Reports.BO
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA

Namespace CreditorClaims
    ''' <summary>
    ''' COM visibility with no generated class interface lets scripts in the page loaded by _browser
    ''' call the IFinan members once this object becomes ObjectForScripting. The instance also
    ''' carries the inherited ProcArgs progress state that StartGeneration, CheckProgressStep and
    ''' GenerateReport update.
    ''' </summary>
    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(IFinan))>
    Public Class PhysBankruptcyReport
        Inherits ThreadProc
        Implements IFinan
        Implements IDisposable

        ''' <summary>
        ''' Filled by SerializeContent inside RunGeneration before the page is loaded.
        ''' GetContentForReport returns it to the page unchanged.
        ''' </summary>
        Public ReportContent As String

        ''' <summary>
        ''' Set in RunGeneration from the procedure id. GenerateReport uses it as the parent of the
        ''' "Финансовый aнализ" subfolder that receives the finished document.
        ''' </summary>
        Private _storageFolder As String
        ''' <summary>
        ''' Set at the end of CollectReportData from the debtor model. It becomes part of the output
        ''' file name, so it is empty when the debtor row has no full name.
        ''' </summary>
        Private _debtorFullName As String
        ''' <summary>
        ''' UTC date as eight digits (year, month, day), set in RunGeneration and appended to the
        ''' output file name.
        ''' </summary>
        Private _generationDate As String
        ''' <summary>
        ''' Created with the object and hosts the report page. GenerateReport disposes it before
        ''' exporting, so an instance drives the page only once.
        ''' </summary>
        Private _browser As WebBrowser = New WebBrowser()
        Private _log As ILog = LogManager.GetLogger(GetType(PhysBankruptcyReport))
        Private _manProcId As Guid
        Private _debtorId As Guid
        Private _managerId As Guid
        ''' <summary>
        ''' Holds the userId given to the constructor. It is written with each document-generation
        ''' log entry in GenerateReport.
        ''' </summary>
        Private _dificationId As Guid
        ''' <summary>
        ''' When true, CheckProgressStep pushes position and message into ProcArgs. When false, the
        ''' steps are silent.
        ''' </summary>
        Private _forComparison As Boolean

        ''' <summary>
        ''' Replaced by PushDiagrammArray. It starts empty, so GenerateReport exports without images
        ''' if the page never pushes any.
        ''' </summary>
        Private _diagramImages As List(Of DiagramImage) = New List(Of DiagramImage)()
        ''' <summary>
        ''' One serializer is shared by GetAssemblyData, SerializeContent and PushDiagrammArray, so
        ''' all of them produce and read the same generic dictionary and array shapes.
        ''' </summary>
        Private _serializer As JavaScriptSerializer = New JavaScriptSerializer()

        ''' <summary>
        ''' Set by StartGeneration and read by GetCreditorClaims on the generation thread.
        ''' </summary>
        Private _generateCreditorCreditSchedule As Boolean = False

        ''' <summary>
        ''' Owner window for the form that OpenFinancialForm may open. Nothing is allowed.
        ''' </summary>
        Private _owner As IWin32Window = Nothing

        ''' <summary>
        ''' Optional JSON deserialized into DebtorModel.PersonParamsFAData. When it is empty or
        ''' Nothing, that property stays unset.
        ''' </summary>
        Private _paramsJson As String

        ''' <summary>
        ''' Only stores the arguments; nothing is read from the database here. All loading happens
        ''' in RunGeneration on the thread that StartGeneration starts.
        ''' </summary>
        Public Sub New(manProcId As Guid, managerId As Guid, debtorId As Guid, userId As Guid, forComparison As Boolean, paramsJson As String, Optional owner As IWin32Window = Nothing)
            _manProcId = manProcId
            _managerId = managerId
            _debtorId = debtorId
            _dificationId = userId
            _forComparison = forComparison
            _paramsJson = paramsJson
            _owner = owner
        End Sub

        ''' <summary>
        ''' The flag is stored before the thread starts, so CollectReportData on the new thread sees
        ''' it. ProcArgs gets a total of 100, which matches the step numbers 10 to 100 used by
        ''' CheckProgressStep. The thread is not joined; the method returns immediately.
        ''' </summary>
        Public Sub StartGeneration(Optional bGenerateCreditorCreditSchedule As Boolean = False)
            _generateCreditorCreditSchedule = bGenerateCreditorCreditSchedule

            Dim ev As Thread = New Thread(AddressOf RunGeneration)

            ProcArgs.State = Sys.State.StartProcess
            ProcArgs.Count = 100

            Call ev.Start()
        End Sub

        ''' <summary>
        ''' stepNumber is a position out of ProcArgs.Count, which StartGeneration sets to 100.
        ''' </summary>
        Private Sub CheckProgressStep(message As String, stepNumber As Integer)

            If (_forComparison) Then
                ProcArgs.Position = stepNumber
                ProcArgs.Message = message
            End If

        End Sub

        ''' <summary>
        ''' The order matters. Data is collected and serialized first, so ReportContent is ready
        ''' before Navigate. ObjectForScripting is assigned before Navigate, so page scripts can
        ''' reach the IFinan members as soon as they run. _storageFolder and _generationDate must be
        ''' set here because GenerateReport reads them later.
        ''' </summary>
        Public Sub RunGeneration()
            Dim reportData As Dictionary(Of String, Object) = CollectReportData()
            ReportContent = SerializeContent(reportData)
            _storageFolder = FileStorageBO.GetFolderByManProcId(_manProcId, Nothing)
            _generationDate = DateTime.UtcNow.ToString("yyyyMMdd")
            Me.CheckProgressStep("Открываю документ", 100)
            _browser.ObjectForScripting = Me
            _browser.Navigate(PathHelper.FaPhysBancrDocIndexPath)
        End Sub

        ''' <summary>
        ''' Loads all datasets up front, then converts each one with its own Get method while
        ''' progress advances from 10 to 95. The dictionary keys must match the ones
        ''' SerializeContent reads: renaming a key makes the lookup there throw. As a side effect,
        ''' the method sets _debtorFullName.
        ''' </summary>
        Public Function CollectReportData() As Dictionary(Of String, Object)
            _log.DebugFormat("Начинаю собирать данные из базы для отчета")
            Dim managerProcedureDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)
            Dim debtorDs As DeptorDS = DeptorBO.GetById(_debtorId)
            ' The controller is built on the shared DB.g_Connection. Its item list is filtered
            ' later by GetPersonalItems, but the groups are passed on unchanged.
            Dim personalPropertyCtrl As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
            Dim personalPropertyItems As IList(Of PersonalPropertyItem) = personalPropertyCtrl.GetPersonalPropertyList(_manProcId)
            Dim personalPropertyGroups As IList(Of PersonalPropertyGroup) = personalPropertyCtrl.GetPersonalPropertyGroups()
            Dim accountDs As AccountDS = AccountBO.GetAll(_manProcId, Nothing)
            Dim managerDs As ManagerDS = ManagerBO.GetById(_managerId)
            Dim assemblyDs As AssemblyDS = AssemblyBO.GetByManProcIDByOrder(_manProcId)
            Me.CheckProgressStep("Получаю данные по должнику", 10)
            Dim debtorModel As DebtorModel = GetDebtorModel(debtorDs)
            Me.CheckProgressStep("Получаю данные по личному имуществу должника", 20)
            Dim listPersonalitems As List(Of Object) = GetPersonalItems(personalPropertyItems)
            Me.CheckProgressStep("Получаю данные по счетам", 30)
            Dim accountsModel As List(Of AccountsModel) = GetAccountsModels(accountDs)
            Me.CheckProgressStep("Получаю данные по управляющему", 40)
            Dim managerModel As ManagerModel = GetManagerModel(managerDs)
            Me.CheckProgressStep("Получаю данные по процедурe", 50)
            Dim manProcModel As ManProcModel = GetManProcModel(managerProcedureDs)
            Me.CheckProgressStep("Получаю данные по контактам", 60)
            Dim contactModel As ContactModel = GetContactModel(managerProcedureDs)
            Me.CheckProgressStep("Получаю данные по собраниям", 70)
            Dim assemblyData As Object = GetAssemblyData(assemblyDs)
            Me.CheckProgressStep("Получаю данные по кредиторам", 80)
            Dim listCreditors As List(Of CreditorClaimFaFLModel) = GetCreditorClaims(_manProcId)
            Me.CheckProgressStep("Получаю данные по имуществу", 90)
            Dim listItemsListModel As List(Of ItemsListModel) = GetItemsList(_manProcId)
            Me.CheckProgressStep("Получаю данные о запросах в контролирующие органы и банки", 95)
            Dim requestItemsList As List(Of RequestItemModel) = GetRequestItems(_manProcId)
            Dim itoc As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
            itoc.Add("debtorObj", debtorModel)
            itoc.Add("persItemObj", listPersonalitems)
            itoc.Add("persItemGroupObj", personalPropertyGroups)
            itoc.Add("accountsObj", accountsModel)
            itoc.Add("managerObj", managerModel)
            itoc.Add("manprocObj", manProcModel)
            itoc.Add("contactObj", contactModel)
            itoc.Add("assemblyObj", assemblyData)
            itoc.Add("creditorsObj", listCreditors)
            itoc.Add("listItemsObj", listItemsListModel)
            itoc.Add("requestItemsObj", requestItemsList)
            ' A fresh Результаты instance goes in under "results". SerializeContent later
            ' round-trips it through ToJSON into the generic object shape.
            itoc.Add("results", New Результаты())

            _debtorFullName = debtorModel.Fullname
            Return itoc
        End Function

        ''' <summary>
        ''' Picks one assembly row and returns its stored JSON parsed by JavaScriptSerializer into
        ''' dictionaries and arrays. With no rows, or no row that has a date, it returns a bare
        ''' Object, so the page receives an empty JSON object.
        ''' </summary>
        Private Function GetAssemblyData(assemblyDs As AssemblyDS) As Object
            Dim lastAssembly As AssemblyDS.AssemblyRow
            Dim assemblyData As Object = New Object()
            If assemblyDs.Assembly.Count > 0 Then

                ' Upcoming rows (dated today or later) are sorted newest first, so LastOrDefault
                ' takes the earliest, which is the nearest upcoming assembly. Example: rows dated
                ' in 3 and in 10 days give the 3-day one.
                Dim lastAssemblyDefault = assemblyDs.Assembly _
                     .Where(Function(x) (x.Isassembly_dateNull = False AndAlso x.assembly_date.Date >= Date.Now.Date)) _
                     .OrderByDescending(Function(x) x.assembly_date).LastOrDefault()

                ' Used only when there is no upcoming row. Rows dated today or earlier are sorted
                ' ascending, so the last one is the most recent past assembly. Rows with a null
                ' date are never chosen by either query.
                lastAssembly = If(lastAssemblyDefault, assemblyDs.Assembly _
                  .Where(Function(x) (x.Isassembly_dateNull = False AndAlso x.assembly_date.Date <= Date.Now.Date)) _
                  .OrderBy(Function(x) x.assembly_date).LastOrDefault())

                If lastAssembly Is Nothing Then
                    Return assemblyData

                End If
                Dim json As String
                ' A row without JSON yields "[{}]", an array holding one empty object, instead of
                ' failing the deserialization.
                json = If(lastAssembly.IsjsonNull(), "[{}]", lastAssembly.json)
                assemblyData = _serializer.DeserializeObject(json)
            End If
            Return assemblyData
        End Function

        ''' <summary>
        ''' Keeps claims that are included, have no exclude date and have no next_id, meaning the
        ''' row has not been superseded by a later version. The outcome map is loaded once and
        ''' shared by both BuildCreditorClaims calls. Registered claims come first in the result;
        ''' when the schedule flag is set, non-included claims follow.
        ''' </summary>
        Public Function GetCreditorClaims(manProcId As Guid) As List(Of CreditorClaimFaFLModel)
            Dim claimDs As CreditorRegistryDS = CreditorClaimBO.GetAllByManProcId(manProcId, False)
            Dim creditorsListConfirmed As New List(Of CreditorClaimFaFLModel)
            Dim claimRows As List(Of CreditorRegistryDS.CreditorClaimRow) = claimDs.CreditorClaim.Where(Function(x) x.include = True AndAlso x.Isexclude_dateNull = True AndAlso x.Isnext_idNull = True).ToList()
            ' Maps an outcome id to whether that outcome is confirmed. BuildCreditorClaims uses it
            ' to decide which payment histories count.
            Dim dictionaryOutcomesByHistories As Dictionary(Of Guid, Boolean) = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(manProcId)
            creditorsListConfirmed.AddRange(BuildCreditorClaims(claimRows, dictionaryOutcomesByHistories, False))

            If _generateCreditorCreditSchedule Then
                ' Same filters but with include False. notInRegister True forces Part and Queue to
                ' zero for these entries.
                claimRows = claimDs.CreditorClaim.Where(Function(x) x.include = False AndAlso x.Isexclude_dateNull = True AndAlso x.Isnext_idNull = True).ToList()
                creditorsListConfirmed.AddRange(BuildCreditorClaims(claimRows, dictionaryOutcomesByHistories, True))

            End If

            Return creditorsListConfirmed
        End Function

        ''' <summary>
        ''' Produces one model per claim, or one per claim group. The first row of a group creates
        ''' the entry and joins the names of all group rows in list order; later rows of that group
        ''' are skipped. Example: group names "A", null, "B" give "A, B". Rows with status 1 and no
        ''' confirmed payments are removed from creditorsListRow, which is the caller's list. That
        ''' removal also hides them from the history lookups made for later rows.
        ''' </summary>
        Public Function BuildCreditorClaims(creditorsListRow As List(Of CreditorRegistryDS.CreditorClaimRow), dictionaryOutcomesByHistories As Dictionary(Of Guid, Boolean), Optional ByVal notInRegister As Boolean = False) As List(Of CreditorClaimFaFLModel)
            Dim creditorsListConfirmed As New List(Of CreditorClaimFaFLModel)
            Dim newClaimDss As New CreditorRegistryDS()
            Dim claimGroupsId As List(Of Guid) = New List(Of Guid)
            ' Iterates a snapshot array because rows may be removed from creditorsListRow inside
            ' the loop. Iterating the list itself would throw after a removal.
            For Each row In creditorsListRow.ToArray()
                Dim creditor As New CreditorClaimFaFLModel
                Dim claimHistoryList As New List(Of ClaimHistoryFAFLModel)
                Dim claimGroupName As String = String.Empty
                If Not row.Isclaim_group_idNull = True Then
                    If claimGroupsId.Contains(row.claim_group_id) Then
                        Continue For
                    End If
                    claimGroupsId.Add(row.claim_group_id)

                    ' Scans the whole list, including the current row, for rows with the same
                    ' group id, so the joined name covers every member still present.
                    For Each claim In creditorsListRow.Where(Function(x) Not x.Isclaim_group_idNull AndAlso x.claim_group_id.Equals(row.claim_group_id))
                        If claim.Is_nameNull = False Then
                            If Not String.IsNullOrEmpty(claimGroupName) Then
                                claimGroupName = String.Concat(claimGroupName, ", ")
                            End If
                            claimGroupName = String.Concat(claimGroupName, claim._name)
                        End If
                    Next

                End If

                ' The creditor id and every non-name field come from the first row of the group.
                ' Amounts of the other members are not added here.
                creditor.CreditorId = row._contact_id
                If String.IsNullOrEmpty(claimGroupName) Then
                    creditor.ClaimName = If(row.Is_nameNull = True, "", row._name)
                Else
                    creditor.ClaimName = claimGroupName
                End If
                creditor.ClaimSum = If(row.Isclaim_sumNull = True, Decimal.Zero, row.claim_sum)
                ' SumPaid is taken from the _sum_rest column. A null value gives zero.
                creditor.SumPaid = If(row.Is_sum_restNull = True, Decimal.Zero, row._sum_rest)
                If notInRegister = True Then
                    creditor.Part = 0
                    creditor.Queue = 0
                Else
                    creditor.Part = If(row.Is_partNull = False, row._part, 0)
                    creditor.Queue = If(row.Is_queueNull = False, row._queue, 0)

                End If
                creditor.Reason = If(row.IsreasonNull = True, "", row.reason)
                creditor.Claim = If(row.IsclaimNull = True, "", row.claim)
                creditor.Commitment = If(row.IscommitmentNull = True, "", row.commitment)
                ' The histories of this claim are loaded into newClaimDss, the same dataset for
                ' every row in this call. The claim-id and group checks below therefore decide
                ' which history rows are attributed to this creditor.
                CreditorClaimHistoryBO.GetListByQueue(row.claim_id, newClaimDss, Nothing)
                For Each claimHistory In newClaimDss.CreditorClaimHistory
                    ' Only history rows without a next id, the latest versions, are considered.
                    If claimHistory.Isnext_idNull Then
                        ' A history defaults to confirmed. The map overrides this only when the
                        ' row has an outcome id that the map contains, so histories with no
                        ' outcome or an unknown outcome count as confirmed.
                        claimHistory._outcome_is_confirmed = True
                        If Not claimHistory.Isoutcome_idNull AndAlso dictionaryOutcomesByHistories.ContainsKey(claimHistory.outcome_id) Then
                            claimHistory._outcome_is_confirmed = dictionaryOutcomesByHistories(claimHistory.outcome_id)

                        End If
                        If claimHistory._outcome_is_confirmed Then
                            Dim history As New ClaimHistoryFAFLModel
                            ' A history of this very claim is taken directly. Its date is
                            ' formatted with ToString in the current culture.
                            If row.claim_id = claimHistory.claim_id Then
                                history.SumPaid = If(claimHistory.Issum_paidNull, Decimal.Zero, claimHistory.sum_paid)
                                history.DateIn = If(claimHistory.Isdate_inNull, "", claimHistory.date_paid.ToString())
                                claimHistoryList.Add(history)
                            Else
                                ' A history of another claim counts only when that claim is still
                                ' in the list and shares the current row's group. This lets a
                                ' group entry collect the payments of all its members.
                                Dim rowFirst As CreditorRegistryDS.CreditorClaimRow = creditorsListRow.FirstOrDefault(Function(y) y.claim_id = claimHistory.claim_id)
                                If rowFirst IsNot Nothing AndAlso rowFirst.Isclaim_group_idNull = False AndAlso row.Isclaim_group_idNull = False AndAlso rowFirst.claim_group_id = row.claim_group_id Then
                                    history.SumPaid = If(claimHistory.Issum_paidNull, Decimal.Zero, claimHistory.sum_paid)
                                    history.DateIn = If(claimHistory.Isdate_inNull, "", claimHistory.date_paid.ToString())
                                    claimHistoryList.Add(history)
                                End If
                            End If
                        End If
                    End If
                Next


                ' For status 1, the total of confirmed payments replaces both ClaimSum and
                ' SumPaid, and a zero total drops the claim. Example: confirmed payments of 300
                ' and 200 give 500 for both fields; with no confirmed payments, the row is removed
                ' and no entry is added.
                If Not row.IsstatusNull AndAlso row.status = 1 Then
                    Dim summPaid = claimHistoryList.Sum(Function(x) x.SumPaid)
                    If (summPaid = 0) Then
                        creditorsListRow.Remove(row)
                        Continue For
                    End If
                    creditor.ClaimSum = summPaid
                    creditor.SumPaid = summPaid
                End If

                creditor.ClaimHistory = claimHistoryList
                creditorsListConfirmed.Add(creditor)
            Next
            Return creditorsListConfirmed
        End Function


        ''' <summary>
        ''' Expects at least one manager procedure row and reads row 0. The procedure type name is
        ''' filled only when the procedure lookup returns a row; otherwise ProcedureType keeps its
        ''' default.
        ''' </summary>
        Private Function GetManProcModel(ByVal managerProcedureDs As ManagerProcedureDS) As ManProcModel
            Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = managerProcedureDs.ManagerProcedure(0)
            Dim manProc As ManProcModel = New ManProcModel()
            Dim procedure As ProcedureDS = ProcedureBO.GetById(managerProcedureDs.ManagerProcedure(0).procedure_id, Nothing)
            If (procedure.Procedure.Count > 0) Then
                Dim procedureRow As ProcedureDS.ProcedureRow = procedure.Procedure(0)
                manProc.ProcedureType = If(procedureRow.IsnameNull, "", procedureRow.name)
            End If
            ' The resolution date is preferred over the start date. When both are null, the text
            ' is empty. AssignedManagerDate below follows the same rule.
            If (managerProcedureRow.Isproc_start_resoluteNull) Then
                manProc.VerdictDate = If(managerProcedureRow.Isprocedure_startNull, "", managerProcedureRow.procedure_start.ToString())
            Else
                manProc.VerdictDate = managerProcedureRow.proc_start_resolute.ToString()
            End If


            manProc.DeclarationDate = If(managerProcedureRow.Isdeclaration_dateNull, "", managerProcedureRow.declaration_date.ToString())
            manProc.VerdictDefId = If(managerProcedureRow.Isverdict_def_idNull, "", managerProcedureRow.verdict_def_id)

            If (managerProcedureRow.Isassigned_manager_resoluteNull) Then
                manProc.AssignedManagerDate = If(managerProcedureRow.Isassigned_manager_dateNull, "", managerProcedureRow.assigned_manager_date.ToString())
            Else
                manProc.AssignedManagerDate = managerProcedureRow.assigned_manager_resolute.ToString()
            End If

            manProc.Managerfee = If(managerProcedureRow.IsmanagerfeeNull, 0, managerProcedureRow.managerfee)
            ' Both flags are true for any nonzero stored value, false for zero or null.
            manProc.BeginFoundation = Not managerProcedureRow.IsbeginFoundationNull AndAlso managerProcedureRow.beginFoundation <> 0
            manProc.AppointFoundation = Not managerProcedureRow.IsappointFoundationNull AndAlso managerProcedureRow.appointFoundation <> 0
            ' Branches are tried in order. Begin 0 with appoint -1 gives "решением". Begin 2 with
            ' appoint -1 gives "постановлением" plus the begin court in the genitive. Appoint 2
            ' gives "постановлением" plus the appoint court in the genitive. Anything else gives
            ' "определением ". Example: begin 2 with appoint 2 fails the first two checks and
            ' takes the appoint court.
            If (managerProcedureRow.beginFoundation = 0 AndAlso managerProcedureRow.appointFoundation = -1) Then
                manProc.AppointFoundationText = "решением"
            ElseIf managerProcedureRow.beginFoundation = 2 AndAlso managerProcedureRow.appointFoundation = -1 Then

                manProc.AppointFoundationText = "постановлением " + GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(managerProcedureRow.begin_foundation_court, Padezh.Genitive)
            ElseIf managerProcedureRow.appointFoundation = 2 Then
                manProc.AppointFoundationText = "постановлением " + GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(managerProcedureRow.appoint_foundation_court, Padezh.Genitive)
            Else
                manProc.AppointFoundationText = "определением "
            End If
            Return manProc
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty model, when there is no manager procedure row. Otherwise
        ''' it reads the first row of the contact lookup.
        ''' </summary>
        Private Function GetContactModel(ByVal managerProcedureDs As ManagerProcedureDS) As ContactModel
            Dim contactModel As New ContactModel
            If (managerProcedureDs.ManagerProcedure.Count > 0) Then
                Dim contactDs As ContactDS = ContactBO.GetById(managerProcedureDs.ManagerProcedure(0).contact_id, Nothing)
                Dim contactRow As ContactDS.ContactRow = contactDs.Contact(0)
                ' Lastname receives the contact's full name, but only when the last-name column is
                ' not null.
                contactModel.Lastname = If(contactRow.IslastnameNull, "", contactRow.ContactFullName)
                contactModel.AAddress = If(contactRow.Isa_addressNull, "", contactRow.a_address)
                contactModel.AAddress2 = If(contactRow.Isa_address2Null, "", contactRow.a_address2)
                Return contactModel
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the dictionary entries into FaFlModel and serializes it to one JSON string. The
        ''' results object and the personal items are first round-tripped through JSON, so they
        ''' reach the final serialization as generic dictionaries and arrays rather than typed
        ''' objects.
        ''' </summary>
        Private Function SerializeContent(ByVal reportData As Dictionary(Of String, Object)) As String
            Dim contentModel As FaFlModel = New FaFlModel()
            contentModel.highlightReplacement = True
            contentModel.Manager = CType(reportData("managerObj"), ManagerModel)
            contentModel.Contacts = CType(reportData("contactObj"), ContactModel)
            contentModel.ManProc = CType(reportData("manprocObj"), ManProcModel)
            contentModel.Debtor = CType(reportData("debtorObj"), DebtorModel)
            contentModel.Accounts = CType(reportData("accountsObj"), List(Of AccountsModel))
            contentModel.Assembly = reportData("assemblyObj")
            contentModel.Creditors = CType(reportData("creditorsObj"), List(Of CreditorClaimFaFLModel))
            contentModel.ItemsListModel = CType(reportData("listItemsObj"), List(Of ItemsListModel))
            contentModel.RequestItemList = CType(reportData("requestItemsObj"), List(Of RequestItemModel))
            Dim personalItem As List(Of Object) = CType(reportData("persItemObj"), List(Of Object))
            contentModel.results = _serializer.DeserializeObject(CType(reportData("results"), Результаты).ToJSON())
            contentModel.PersonalItemsGroup = CType(reportData("persItemGroupObj"), List(Of PersonalPropertyGroup))
            Dim json As String = _serializer.Serialize(personalItem)
            ' The four money fields of personal items come out as quoted strings with a decimal
            ' comma. The replacement changes the comma to a dot only inside matching values, for
            ' example "cost_FU":"1500,50" becomes "cost_FU":"1500.50". Values without a fractional
            ' part do not match and stay as they are, and all values remain strings.
            Dim regexPattern As String = """cost_appraiser"":""[0-9]+,[0-9]+""|""cost_FU"":""[0-9]+,[0-9]+""|""balance"":""[0-9]+,[0-9]+""|""total_cost"":""[0-9]+,[0-9]+"""
            json = Regex.Replace(json, regexPattern, Function(match) match.Value.Replace(",", "."))
            contentModel.PersonalItems = _serializer.DeserializeObject(json)
            Return _serializer.Serialize(contentModel).ToString()
        End Function

        ''' <summary>
        ''' Any exception is logged and yields an empty DebtorModel, so generation continues with
        ''' blank debtor data.
        ''' </summary>
        Private Function GetDebtorModel(debtorDs As DeptorDS) As DebtorModel
            _log.DebugFormat("Получаю данные из таблицы Deb(p)tor")
            Try
                Dim debtor = debtorDs.Deptor(0)
                Dim model As New DebtorModel
                ' The declension is computed once. Its genitive parts are used only for name
                ' columns that are not null.
                Dim fio As DeclensionFIOInfo = DebtorDeclension.GetNameDeclension(debtor)
                model.FirstName = If(debtor.Isfirst_nameNull, "", debtor.first_name)
                model.MiddleName = If(debtor.Ismiddle_nameNull, "", debtor.middle_name)
                model.LastName = If(debtor.Islast_nameNull, "", debtor.last_name)

                model.PadezhFirstName = If(debtor.Isfirst_nameNull, "", fio.Genitive.Firstname)
                model.PadezhMiddleName = If(debtor.Ismiddle_nameNull, "", fio.Genitive.Middlename)
                model.PadezhLastName = If(debtor.Islast_nameNull, "", fio.Genitive.Lastname)
                ' Trims the genitive last name, then rewrites a leading "ИПА " as "ИП ". Example:
                ' "ИПА Петрова" becomes "ИП Петрова". Length above 3 guarantees Substring(0, 4) is
                ' valid, and the split check requires at least one space.
                model.PadezhLastName = model.PadezhLastName.Trim()
                If model.PadezhLastName.Length > 3 Then
                    If model.PadezhLastName.Split(" "c).Count() > 1 Then
                        If model.PadezhLastName.Substring(0, 4) = "ИПА " Then
                            model.PadezhLastName = $"ИП {model.PadezhLastName.Remove(0, 4)}"
                        End If
                    End If
                End If

                model.DateBirth = If(debtor.Isdate_birthNull, "", debtor.date_birth.ToString())
                model.PlaceBirth = If(debtor.Isplace_birthNull, "", debtor.place_birth)
                model.Snils = If(debtor.IssnilsNull, "", debtor.snils)
                model.Inn = If(debtor.IsinnNull, "", debtor.inn)
                model.PassportNumber = If(debtor.Ispassport_numberNull, "", debtor.passport_number)
                model.PassportGiven = If(debtor.Ispassport_givenNull, "", debtor.passport_given)
                model.PassportSeries = If(debtor.Ispassport_seriesNull, "", debtor.passport_series)
                ' Sex is 1 for true and 0 for false or null.
                model.Sex = If(debtor.IssexNull, 0, If(debtor.sex, 1, 0))
                model.AAddress = If(debtor.Isa_addressNull, "", debtor.a_address)
                model.Fullname = If(debtor.IsfullnameNull, "", debtor.fullname)


                model.City = If(debtor.IscityNull(), "", debtor.city)
                model.Region1 = If(debtor.Isregion1Null, "", debtor.region1)
                model.PostIndex = If(debtor.Ispost_indexNull, "", debtor.post_index)
                model.PreviousFioList = If(debtor.Isprevious_fio_listNull, "", Deptor.PreviousFIOFormulation.GetFormulationEnd(debtor, True))
                model.PreviousFioListGenitive = If(debtor.Isprevious_fio_listNull, "", Deptor.PreviousFIOFormulation.GetFormulationEndToPadezh(debtor, Padezh.Genitive))
                ' Non-empty debtor JSON is read with Newtonsoft. Otherwise a default
                ' DebtorPhysicalModel is used, so on this path PersonData is never Nothing.
                If (Not debtor.IsjsonNull() AndAlso Not String.IsNullOrEmpty(debtor.json)) Then
                    Dim personData As DebtorPhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(debtor.json)

                    model.PersonData = personData

                Else
                    Dim personData As New DebtorPhysicalModel()
                    model.PersonData = personData
                End If

                If Not String.IsNullOrEmpty(_paramsJson) Then
                    Dim tester As DebtorPersonParamsFAModel = JsonConvert.DeserializeObject(Of DebtorPersonParamsFAModel)(_paramsJson)

                    model.PersonParamsFAData = tester
                End If

                Return model
            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы Debtor {0}", ex.Message)
            End Try
            Return New DebtorModel()
        End Function

        ''' <summary>
        ''' Any failure, including an empty manager dataset, is logged and yields an empty
        ''' ManagerModel. AAdress is composed by StringUtils.Address in full form from the index,
        ''' region, city and address columns.
        ''' </summary>
        Private Function GetManagerModel(ByVal managerDs As ManagerDS) As ManagerModel
            _log.DebugFormat("Получаю данные из таблицы Manager")
            Try
                Dim managerRow As ManagerDS.ManagerRow = managerDs.Manager(0)
                Return New ManagerModel() With {
                    .FirstName = If(managerRow.IsfirstnameNull, "", managerRow.firstname),
                    .MiddleName = If(managerRow.IsmiddlenameNull, "", managerRow.middlename),
                    .AAdress = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StringUtils.AddressForm.Full),
                    .AIndex = If(managerRow.Isa_indexNull, "", managerRow.a_index),
                    .Phone = If(managerRow.IsphoneNull, "", managerRow.phone),
                    .Email = If(managerRow.IsemailNull, "", managerRow.email),
                    .LastName = If(managerRow.IslastnameNull, "", managerRow.lastname),
                    .MemeberOf = If(managerRow.IsmemberofNull, "", managerRow.memberof),
                    .MemberNumber = If(managerRow.Ismember_noNull, "", managerRow.member_no),
                    .SroAddress = If(managerRow.Issro_addressNull, "", managerRow.sro_address),
                    .ShortSro = If(managerRow.IsshortsroNull, "", managerRow.shortsro)
                }

            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы Manager {0}", ex.Message)
            End Try

            Return New ManagerModel()
        End Function

        ''' <summary>
        ''' Copies the items but skips receivables whose ItemInfo JSON marks them NotIncluded. Any
        ''' exception, such as malformed ItemInfo, discards the partial list and returns an empty
        ''' one.
        ''' </summary>
        Public Function GetPersonalItems(personalPropertyItems As IList(Of PersonalPropertyItem)) As List(Of Object)
            _log.DebugFormat("Получаю данные из таблицы ItemList")
            Try
                Dim listPersonalItem As List(Of Object) = New List(Of Object)()
                For Each Item In personalPropertyItems
                    If Item.GroupId.Equals(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables)) Then
                        If JsonConvert.DeserializeObject(Of PropertyItemsSerialization.DebtorsDebtItem)(Item.ItemInfo).NotIncluded Then
                            Continue For
                        End If
                    End If
                    listPersonalItem.Add(Item)
                Next
                Return listPersonalItem

            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы ItemList {0}", ex.Message)
            End Try
            Return New List(Of Object)()
        End Function

        ''' <summary>
        ''' Drops requests of type 0, 13 and 21, and appends the sender to the title of type 3. On
        ''' failure, it returns whatever listModels held at that moment: the initial empty list if
        ''' the load itself threw.
        ''' </summary>
        Private Function GetRequestItems(ByVal managerProcId As Guid) As List(Of RequestItemModel)
            _log.DebugFormat("Получаю данные из таблиц MailIn и MailOut")
            Dim listModels As List(Of RequestItemModel) = New List(Of RequestItemModel)

            Try
                listModels = Mail.MailInBO.GetWithReplyWithRequestType(managerProcId)
                listModels = listModels.Where(Function(x) (((x.RequestType <> 13) And (x.RequestType <> 21)) And (x.RequestType <> 0))).ToList()

                For Each requestItem In listModels
                    If (requestItem.RequestType = 3) Then
                        requestItem.Title = $"{requestItem.Title} {requestItem.Sender}"
                    End If
                Next
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении списка запросов в контролирующие органы и банки: {0}", ex)
            End Try

            Return listModels
        End Function

        ''' <summary>
        ''' Merges three sources into one list. Each source has its own Try, so a failure in one
        ''' keeps the entries of the others, plus the entries added before the failure.
        ''' </summary>
        Public Function GetItemsList(managerProcId As Guid) As List(Of ItemsListModel)
            Dim listItemModels As ItemsListModel = New ItemsListModel
            Dim listModels As List(Of ItemsListModel) = New List(Of ItemsListModel)
            _log.DebugFormat("Получаю данные из таблицы DeptorsProperty")
            Try
                Dim deptorsPropertyDs As DeptorsPropertyDS = DeptorsPropertyBO.GetByFilter(managerProcId, "", New ArrayList())
                For i As Integer = 0 To deptorsPropertyDs.DeptorsProperty.Count - 1
                    Dim deptorsPropertyRow As DeptorsPropertyDS.DeptorsPropertyRow = deptorsPropertyDs.DeptorsProperty(i)
                    ' Rows from this source are always marked as pledged and get an empty group
                    ' name. Exclude and Quantity keep their defaults.
                    listItemModels.Mortagee = True
                    listItemModels.Name = If(deptorsPropertyRow.IsPropNameNull, "", deptorsPropertyRow.PropName)
                    listItemModels.PricePermanent = If(deptorsPropertyRow.IsPropPricePermanentNull, 0, deptorsPropertyRow.PropPricePermanent)
                    listItemModels.PriceEstimation = If(deptorsPropertyRow.IsPropPriceEstimationNull, 0, deptorsPropertyRow.PropPriceEstimation)
                    listItemModels.PriceBalance = If(deptorsPropertyRow.IsPropPriceBalanceNull, 0, deptorsPropertyRow.PropPriceBalance)
                    listItemModels.Gname = ""
                    listModels.Add(listItemModels)
                    ' A new model is created after each Add, so list entries never share one
                    ' object.
                    listItemModels = New ItemsListModel
                Next
            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы DeptorsProperty {0}", ex.Message)
            End Try
            _log.DebugFormat("Получаю данные из таблицы DeptorsDebtsProperty")
            Try
                Dim deptorsDebtDs As DeptorsDebtDS = DeptorDebtsBO.GetByManProcId(managerProcId, Nothing)
                For i As Integer = 0 To deptorsDebtDs.DeptorsDebt.Count - 1
                    Dim deptorsDebtRow As DeptorsDebtDS.DeptorsDebtRow = deptorsDebtDs.DeptorsDebt(i)
                    ' Receivables flagged not_included are left out entirely.
                    If Not deptorsDebtRow.not_included Then
                        listItemModels.Mortagee = False
                        listItemModels.Name = deptorsDebtRow.DebitorName
                        ' Exclude is true when the column is null or true.
                        listItemModels.Exclude = deptorsDebtRow.Isitem_excludeNull OrElse deptorsDebtRow.item_exclude
                        Dim deptorDept As Double
                        ' The remaining debt is Summ minus ExactSumm, repaid and debited amounts;
                        ' null ones are skipped. Example: 1000 - 200 - 100 - 50 gives
                        ' PricePermanent 650, while PriceBalance keeps the full 1000.
                        deptorDept = deptorsDebtRow.Summ
                        If Not deptorsDebtRow.IsExactSummNull Then
                            deptorDept -= deptorsDebtRow.ExactSumm
                        End If
                        If Not deptorsDebtRow.Issum_repaid_debtorNull Then
                            deptorDept -= deptorsDebtRow.sum_repaid_debtor
                        End If
                        If Not deptorsDebtRow.Issum_debitedNull Then
                            deptorDept -= deptorsDebtRow.sum_debited
                        End If
                        listItemModels.PricePermanent = deptorDept
                        listItemModels.PriceEstimation = If(deptorsDebtRow.IsDebtValueNull, 0, deptorsDebtRow.DebtValue)
                        listItemModels.PriceBalance = If(deptorsDebtRow.IsSummNull, 0, deptorsDebtRow.Summ)
                        listItemModels.Gname = "Дебиторская задолженности"
                        listItemModels.Quantity = 1
                        listModels.Add(listItemModels)
                        listItemModels = New ItemsListModel
                    End If
                Next
            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы DeptorsDebtsProperty {0}", ex.Message)
            End Try
            _log.DebugFormat("Получаю данные из таблицы ItemList")
            Try
                Dim itemListDs As ItemListDS = ItemListBO.GetList(managerProcId)
                For i As Integer = 0 To itemListDs.ItemList.Count - 1
                    Dim itemListRow As ItemListDS.ItemListRow = itemListDs.ItemList(i)
                    ' For ItemList rows, the pledge flag comes straight from item_deposit.
                    listItemModels.Mortagee = itemListRow.item_deposit
                    listItemModels.Name = If(itemListRow.IsnameNull, "", itemListRow.name)
                    listItemModels.Exclude = itemListRow.Isitem_excludeNull OrElse itemListRow.item_exclude
                    listItemModels.PricePermanent = If(itemListRow.Isprice_permanentNull, 0, itemListRow.price_permanent)
                    ' For the two system groups compared here, the estimation comes from item_sum.
                    ' All other groups use price_estimation.
                    If itemListRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.ИнойОбъектБалансовойСтоимостьюНаБалансе) OrElse itemListRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings) Then
                        listItemModels.PriceEstimation = If(itemListRow.Isitem_sumNull, 0, itemListRow.item_sum)
                    Else
                        listItemModels.PriceEstimation = If(itemListRow.Isprice_estimationNull, 0, itemListRow.price_estimation)
                    End If
                    listItemModels.PriceBalance = If(itemListRow.Isprice_balanceNull, 0, itemListRow.price_balance)
                    listItemModels.Gname = If(itemListRow.Isg_nameNull, "", itemListRow.g_name)
                    listItemModels.Quantity = If(itemListRow.IsquantityNull, 0, itemListRow.quantity)
                    listItemModels.Valuta = If(itemListRow.IsvalutaNull, "", itemListRow.valuta)

                    listModels.Add(listItemModels)
                    listItemModels = New ItemsListModel
                Next
            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы ItemList{0}", ex.Message)
            End Try

            Return listModels
        End Function

        ''' <summary>
        ''' Creates one model per account row. The message is set directly, whatever the comparison
        ''' mode.
        ''' </summary>
        Private Function GetAccountsModels(ByVal accountDs As AccountDS) As List(Of AccountsModel)
            ProcArgs.Message = "Получаю данные по cчетам"
            Dim accountsModels As List(Of AccountsModel) = New List(Of AccountsModel)()
            For i As Integer = 0 To accountDs.Account.Count - 1
                Dim accountRow As AccountDS.AccountRow = accountDs.Account(i)
                accountsModels.Add(GetAccountModelItem(accountRow))
            Next
            Return accountsModels
        End Function

        ''' <summary>
        ''' Runs three transaction queries per account. Balance comes from the first AccountingAll
        ''' row, or 0 when there is none. On failure, an empty AccountsModel is returned and still
        ''' added by the caller, so the list length always equals the number of accounts.
        ''' </summary>
        Private Function GetAccountModelItem(ByVal account As AccountDS.AccountRow) As AccountsModel
            _log.DebugFormat("Получаю данные из таблицы AccountTransactions")
            Try
                Dim incomeInternalDs As InternalDS = AccountTransactionBO.GetIncome(account.manproc_id, account.account_id, Nothing, Nothing)
                Dim outComeInternalDs As InternalDS = AccountTransactionBO.GetOutcome(account.manproc_id, account.account_id, Nothing, Nothing)
                Dim accountsBlanceInternalDs As InternalDS = AccountTransactionBO.GetAll(account.manproc_id, account.account_id, True)
                Return New AccountsModel() With {
                    .Balance = If(accountsBlanceInternalDs.AccountingAll.Count > 0, accountsBlanceInternalDs.AccountingAll(0).balance, 0),
                    .AccountName = If(account.Isaccount_nameNull, "", account.account_name),
                    .Income = Me.Income(incomeInternalDs),
                    .Outcome = Me.Outcome(outComeInternalDs)
                }

            Catch ex As Exception
                _log.DebugFormat("Ошибка при получении данных из таблицы AccountTransactions {0}", ex.Message)
            End Try
            Return New AccountsModel()
        End Function

        ''' <summary>
        ''' Maps each income row to a Transaction. A null amount becomes 0 and a null category
        ''' becomes an empty string; otherwise the category is converted with ToString.
        ''' </summary>
        Private Function Income(ByVal incomeInternalModel As InternalDS) As List(Of Transaction)
            Dim incomeInternal As InternalDS.AccountingIncomeDataTable = incomeInternalModel.AccountingIncome
            Dim listIncomeTransaction As List(Of Transaction) = New List(Of Transaction)()
            For i As Integer = 0 To incomeInternal.Count - 1
                Dim incomeTransaction As New Transaction
                incomeTransaction.Amount = If(incomeInternal(i).IsamountNull, 0, incomeInternal(i).amount)
                incomeTransaction.Category = If(incomeInternal(i).IscategoryNull, "", incomeInternal(i).category.ToString())

                listIncomeTransaction.Add(incomeTransaction)
            Next
            Return listIncomeTransaction
        End Function

        ''' <summary>
        ''' Same mapping as Income, applied to the outcome table.
        ''' </summary>
        Private Function Outcome(ByVal outcomeInternalModel As InternalDS) As List(Of Transaction)
            Dim outcomeInternal As InternalDS.AccountingOutcomeDataTable = outcomeInternalModel.AccountingOutcome
            Dim listOutcomeTransaction As List(Of Transaction) = New List(Of Transaction)()
            For i As Integer = 0 To outcomeInternal.Count - 1
                Dim outcomeTransaction As New Transaction
                outcomeTransaction.Amount = If(outcomeInternal(i).IsamountNull, 0, outcomeInternal(i).amount)
                outcomeTransaction.Category = If(outcomeInternal(i).IscategoryNull, "", outcomeInternal(i).category.ToString())
                listOutcomeTransaction.Add(outcomeTransaction)
            Next
            Return listOutcomeTransaction
        End Function

        ''' <summary>
        ''' Counts files in the folder whose full path contains the given text and returns the count
        ''' as a string. Because earlier numbered copies also contain the base name, existing base
        ''' and "(1)" files give 2, so the next copy is named "(2)".
        ''' </summary>
        Private Function GetCountFileFromFolder(folderPath As String, ByRef customizationTxt As String) As String
            Dim result As List(Of String) = New List(Of String)()
            Dim s As String() = Directory.GetFiles(folderPath)
            For i As Integer = 0 To s.Length - 1
                If s(i).Contains(customizationTxt) Then
                    result.Add(s(i))
                End If
            Next
            Return result.Count.ToString()
        End Function


        ''' <summary>
        ''' Called by the page script after navigation to fetch the JSON prepared in RunGeneration.
        ''' </summary>
        Public Function GetContentForReport() As String Implements IFinan.GetContentForReport
            Return ReportContent
        End Function

        ''' <summary>
        ''' The page passes a JSON array of images. It replaces the stored list; on a parse failure,
        ''' the previous list, initially empty, is kept.
        ''' </summary>
        Public Sub PushDiagrammArray(javascriptImages As String) Implements IFinan.PushDiagrammArray
            Try
                'Преобразовать строку в объект
                _diagramImages = _serializer.Deserialize(Of List(Of DiagramImage))(javascriptImages)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при сохранении изображений {0}", ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Loads the stored debtor-form model and compares it with the results sent by the page.
        ''' When the stored conclusions disagree, it overwrites their texts with the defaults for
        ''' the new results and opens the form so it can be saved. When they agree, nothing is
        ''' opened. A manager procedure row is required.
        ''' </summary>
        Public Sub OpenFinancialForm(results As String)

            Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

            Dim newRes As Результаты = Результаты.FromJSON(results)
            Dim res As InfoAboutFADebtorPhysicalModel = GetInfoByManProcOrDefault(_manProcId)
            If Not CheckRes(newRes, res) Then
                SetResToModel(newRes, res)

                ManagerProcedureBO.DefineParentId(managerProcedureRow.procedure_id)

                Dim setting As FormInfoAboutFADebtorPhysicalSetting = GetSettingsForForm(managerProcedureRow.procedure_id)
                OpenFormWithSavingInDB(_manProcId, res, setting, _owner)
            End If
        End Sub

        ''' <summary>
        ''' Each default-text lookup is indexed by the corresponding enum value from the page's
        ''' results.
        ''' </summary>
        Private Sub SetResToModel(newRes As Результаты, res As InfoAboutFADebtorPhysicalModel)
            res.InfoAboutRestoringDebtor.TypeText =
            GetDefaultTypeTextForInfoAboutRestoringDebtor()(newRes.восстановить)
            res.InfoSufficiencyCoverPayingRemunerationAU.TypeText =
                GetDefaultTypeTextForInfoSufficiencyCoverPayingRemunerationAU()(newRes.средств)
        End Sub

        ''' <summary>
        ''' Returns true when the stored texts already agree with the new results. An undetermined
        ''' value needs an empty text; the other values need the text, lowercased, to contain the
        ''' matching word. The check returns as soon as the restoration part fails, without
        ''' examining the sufficiency part.
        ''' </summary>
        Private Function CheckRes(newRes As Результаты, res As InfoAboutFADebtorPhysicalModel) As Boolean

            Dim flag As Boolean = True

            If newRes.восстановить = Восстановить.Неопределено Then
                If Not String.IsNullOrEmpty(res.InfoAboutRestoringDebtor.TypeText) Then
                    flag = False
                End If
            ElseIf newRes.восстановить = Восстановить.Невозможно Then
                If Not res.InfoAboutRestoringDebtor.TypeText.ToLower().Contains("невозможно") Then
                    flag = False
                End If
            ElseIf newRes.восстановить = Восстановить.Возможно Then
                If Not res.InfoAboutRestoringDebtor.TypeText.ToLower().Contains("возможно") Then
                    flag = False
                End If
            End If

            If Not flag Then
                Return flag
            End If

            If newRes.средств = Средств.Неопределено Then
                If Not String.IsNullOrEmpty(res.InfoSufficiencyCoverPayingRemunerationAU.TypeText) Then
                    flag = False
                End If
            ElseIf newRes.средств = Средств.Недостаточно Then
                If Not res.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower().Contains("недостаточно") Then
                    flag = False
                End If
            ElseIf newRes.средств = Средств.Достаточно Then
                If Not res.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower().Contains("достаточно") Then
                    flag = False
                End If
            End If

            Return flag
        End Function

        ''' <summary>
        ''' Called by the page with the customization and the results JSON. The steps run in order:
        ''' dispose the browser, export, write the HTML, convert it to .doc, copy it into storage,
        ''' open it, then run OpenFinancialForm and Dispose. OpenFinancialForm sits outside the
        ''' document Try, so it runs even when document creation fails.
        ''' </summary>
        Public Sub GenerateReport(customization As String, results As String) Implements IFinan.GenerateReport
            _browser.Dispose()
            Dim reportModel As HtmlReportExporter = New HtmlReportExporter()
            ' After Export, reportModel provides the Content, WorkingDirectory and ReportName used
            ' to build both temporary paths.
            reportModel.Export("", _diagramImages, customization)

            Dim pathHtml As String = System.IO.Path.Combine(reportModel.WorkingDirectory, $"{reportModel.ReportName}.html")
            Dim pathDoc As String = System.IO.Path.Combine(reportModel.WorkingDirectory, $"{reportModel.ReportName}.doc")

            ' Если существует html файл, то удаляем его
            If System.IO.File.Exists(pathHtml) Then
                System.IO.File.Delete(pathHtml)
            End If

            ' Opened with append False and UTF-8, so any existing file is overwritten.
            Dim writer As StreamWriter = New StreamWriter(pathHtml, False, Encoding.UTF8)
            Try
                'Пишем в html файл в кодировке UTF8
                _log.DebugFormat("Начинаю запись данных отчета в файл {0}", pathHtml & ".html")
                writer.WriteLine(reportModel.Content)
                writer.Close()
            Catch exception As Exception
                _log.DebugFormat("Не удалось записать данныe отчета в файл {0} {1}", pathHtml & ".html", exception.Message)
            End Try

            ' Мы работает с вордом только в html-документах. В таблички для финанализа врываемся и конвертируем из html в doc
            Dim msdoc As Word.Document = Nothing
            Try
                ' A hidden Word instance with conversion prompts and alerts turned off, so Open
                ' does not block on dialogs. Marking NormalTemplate as saved keeps Quit from
                ' asking to save the template.
                Dim winDocApplication As New Word.ApplicationClass
                winDocApplication.Visible = False
                winDocApplication.Options.ConfirmConversions = False
                winDocApplication.NormalTemplate.Saved = True
                winDocApplication.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone
                msdoc = winDocApplication.Documents.Open(pathHtml)
                msdoc.Activate()
                msdoc.SaveAs(pathDoc, FileFormat:=0)
                ' The cast to _Document selects the Close method, because on the interop Document
                ' type Close is ambiguous with the Close event.
                CType(msdoc, Word._Document).Close()
                winDocApplication.Quit()

                ' COM references are released only after Quit. The html copy is then removed so
                ' only the .doc remains.
                Marshal.ReleaseComObject(msdoc)
                Marshal.ReleaseComObject(winDocApplication)
                If System.IO.File.Exists(pathHtml) Then
                    ' Удаляем html файл после создания doc, чтобы потом работать только с doc'ом
                    System.IO.File.Delete(pathHtml)
                End If

                ' The target subfolder is created when missing. A failure here is only logged; the
                ' later File.Copy then throws into the outer Catch.
                Dim testPath As String = System.IO.Path.Combine(_storageFolder, "Финансовый aнализ")
                Try
                    If Not System.IO.Directory.Exists(testPath) Then
                        _log.DebugFormat("Директория отсутствует. Создаю директорию {0}", testPath)
                        System.IO.Directory.CreateDirectory(testPath)
                    End If
                Catch ex As Exception
                    _log.DebugFormat("Не удается создать директорию {0}. {1}", testPath, ex.Message)
                End Try

                Dim destinationName As String = testPath
                Dim destinationFileName As String = $"Финанализ_{_debtorFullName}-{_generationDate}"
                Dim destinationPath As String = System.IO.Path.Combine(destinationName, destinationFileName) & ".doc"

                ' When the file name is already taken, a count suffix is added. Example: if only
                ' the base file exists, the count is 1 and the new file gets "(1)" before ".doc".
                If System.IO.File.Exists(destinationPath) Then
                    Dim stringFile As String = $"({GetCountFileFromFolder(destinationName, destinationFileName)})"
                    destinationFileName = destinationFileName + stringFile
                    destinationPath = System.IO.Path.Combine(destinationName, destinationFileName) & ".doc"
                End If

                ' The temporary .doc is deleted only after it has been copied into storage.
                System.IO.File.Copy(pathDoc, destinationPath)
                If System.IO.File.Exists(pathDoc) Then
                    System.IO.File.Delete(pathDoc)
                End If

                ' True only when the manager's name equals one fixed name. Combined with a trial
                ' host, this sends the document to PDF viewing instead of Word.
                Dim isTestUser As Boolean = CBool(IIf(ManagerBO.GetManagerName(_managerId, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))

                If (Launcher.Host.IsTrial = True AndAlso isTestUser <> False) Then
                    ComBO.OpenDocumentInPDF(destinationPath)
                    ProcArgs.State = Sys.State.EndProcess
                    LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _dificationId, destinationFileName, destinationPath, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")
                Else
                    ' A second Word instance is made visible after the log entry and the end state
                    ' are recorded, and opens the stored document for the user. Its reference is
                    ' not released here.
                    Dim wordApplication As New Word.ApplicationClass
                    wordApplication.Visible = False
                    wordApplication.Options.ConfirmConversions = False
                    LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _dificationId, destinationFileName, destinationPath, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")

                    ProcArgs.State = Sys.State.EndProcess
                    wordApplication.Visible = True
                    wordApplication.Documents.Open(destinationPath)
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при создании документа {0}", ex.Message)
            End Try
            ' Runs after the document steps whether they succeeded or not, using the results
            ' string the page passed.
            OpenFinancialForm(results)
            Dispose()

        End Sub

        ''' <summary>
        ''' Only writes a log line. The browser is disposed in GenerateReport, not here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _log.DebugFormat("Высвобождение объекта")
        End Sub
    End Class
End Namespace
