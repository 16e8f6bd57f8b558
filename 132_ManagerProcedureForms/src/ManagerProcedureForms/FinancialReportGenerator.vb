' Builds a financial-analysis report for one manager procedure and turns it into a Word document
' in the procedure's file folder. The constructor only stores ids and options. Start runs
' LoadReportPage on a new thread, which gathers debtor, property, account, creditor, assembly and
' request data and serializes it to JSON. It then points a hosted WebBrowser at a local index
' page, with this object exposed as ObjectForScripting. Script in that page can then call
' GetContentForReport, PushDiagrammArray and GenerateReport. GenerateReport exports the document,
' converts it through Word, copies it under a unique name, opens it, and finally shows the results
' editor form.
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports GARTARO.PersonalProperty.Core
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Deptor
Imports OBVEVO.Data.DB
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.FA.PhysBanruptcyDoc
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Namespace ManagerProcedureForms
''' <summary>
''' These COM attributes let the instance serve as WebBrowser.ObjectForScripting, which requires a
''' COM-visible class. With ClassInterfaceType.None and IFinan as the default interface, page script
''' sees the IFinan members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComDefaultInterface(GetType(IFinan))>
Public Class FinancialReportGenerator
    Inherits ThreadProc
    Implements IFinan, IDisposable

#Region "Private & Public Properties"

    Private log As ILog = log4net.LogManager.GetLogger(GetType(FinancialReportGenerator))

    ''' <summary>
    ''' Procedure, debtor and manager ids come from the constructor, and every data query in this
    ''' class is keyed by them.
    ''' </summary>
    Private mdlManProc As Guid
    Private mdlDebtor As Guid
    Private mdlManager As Guid
    ''' <summary>
    ''' When False, SeekSendMessage leaves ProcArgs untouched, so no progress text or position is
    ''' published.
    ''' </summary>
    Private mdlShowProgress As Boolean

    ''' <summary>
    ''' Holds the JSON from GetReportBody. It is filled by LoadReportPage and handed out unchanged
    ''' by GetContentForReport.
    ''' </summary>
    Public ReportContent As String
    ''' <summary>
    ''' Resolved in LoadReportPage and used only later in GenerateReport as the base folder for the
    ''' saved document.
    ''' </summary>
    Private mdlPathToFolder As String

    ''' <summary>
    ''' Set at the end of CollectReportData from the debtor's full name, and used as part of the
    ''' output file name.
    ''' </summary>
    Private mdlDebtorName As String
    Private mdlManagerName As String
    ''' <summary>
    ''' UTC date formatted as eight digits, year then month then day. It is fixed when the page
    ''' loads, not when the document is saved.
    ''' </summary>
    Private mdlToday As String

    ''' <summary>
    ''' Created with the instance, it hosts the report page, and GenerateReport disposes it before
    ''' exporting.
    ''' </summary>
    Private mdlBrowser As New WebBrowser
    Private mdlDocId As Guid

    Private mdlPersonParamsJson As String
    ''' <summary>
    ''' Stays an empty list until PushDiagrammArray replaces it. Whatever it holds when
    ''' GenerateReport runs is passed to the exporter.
    ''' </summary>
    Private _diagramImages As New List(Of DiagramImage)
    ''' <summary>
    ''' One serializer instance is shared by every JSON round trip in this class: assembly data,
    ''' results, personal items, diagrams and the final report body.
    ''' </summary>
    Private _jsonHelper As New System.Web.Script.Serialization.JavaScriptSerializer

    ''' <summary>
    ''' Set by Start before the worker thread begins. GetCreditorClaims reads it to decide whether
    ''' non-included claims are appended.
    ''' </summary>
    Private mdlIncludeNotIncluded As Boolean = False

    ''' <summary>
    ''' Parent window for the editor form opened in OpenEditorForm. It may be Nothing.
    ''' </summary>
    Private mdlOwner As System.Windows.Forms.IWin32Window = Nothing

#End Region

    ''' <summary>
    ''' Only copies arguments into fields; nothing is queried until Start is called.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal docId As Guid, ByVal showProgress As Boolean, ByVal personParamsJson As String, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)

        Me.mdlManProc = manProcId
        Me.mdlManager = managerId
        Me.mdlDebtor = deptorId
        Me.mdlDocId = docId
        Me.mdlShowProgress = showProgress
        Me.mdlPersonParamsJson = personParamsJson
        mdlOwner = owner
    End Sub

#Region "Override Methods"

    ''' <summary>
    ''' Publishes StartProcess with a range of 100 before the thread starts, so the positions 10
    ''' through 100 sent later map onto that range. The work runs on a new thread, and Start returns
    ''' at once.
    ''' </summary>
    Public Overloads Sub Start(Optional ByVal includeNotIncluded As Boolean = False)
        mdlIncludeNotIncluded = includeNotIncluded
        Dim td As Threading.Thread = New Threading.Thread(AddressOf LoadReportPage)
        ProcArgs.State = State.StartProcess
        ProcArgs.Count = 100
        td.Start()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Progress goes through the shared ProcArgs object inherited from ThreadProc. Position is
    ''' measured against the Count of 100 set in Start.
    ''' </summary>
    Private Sub SeekSendMessage(message As String, position As Integer)
        If mdlShowProgress Then

            ProcArgs.Position = position
            ProcArgs.Message = message

        End If

    End Sub

    Private Sub InitProgressBarCar()
    End Sub

    ''' <summary>
    ''' Steps run in order: data, JSON body, folder and date are all ready before navigation.
    ''' ObjectForScripting is assigned before Navigate, so the page's script can reach this object
    ''' once it loads.
    ''' </summary>
    Public Sub LoadReportPage()
        Dim reportData = CollectReportData()
        ReportContent = GetReportBody(reportData)
        mdlPathToFolder = FileStorageBO.GetFolderByManProcId(mdlManProc, Nothing)
        mdlToday = DateTime.UtcNow.ToString("yyyyMMdd")
        SeekSendMessage("Открываю документ", 100)
        mdlBrowser.ObjectForScripting = Me
        mdlBrowser.Navigate(PathHelper.FaPhysBancrDocIndexPath)
    End Sub

    ''' <summary>
    ''' All datasets are loaded first, then each is converted to a report model with a progress step
    ''' between 10 and 95. A fresh Результаты object goes in under "results" as the default results.
    ''' </summary>
    Public Function CollectReportData() As Dictionary(Of String, Object)
        log.DebugFormat("Начинаю собирать данные из базы для отчета")

        Dim manProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(mdlManProc)
        Dim debtor As DeptorDS = DeptorBO.GetById(mdlDebtor)
        Dim pp = New PersonalPropertyController(g_Connection, Guid.Empty)
        ' The controller's list methods are reached through IPersonalPropertyController, hence the
        ' casts.
        Dim personItemList As IList(Of PersonalPropertyItem) = CType(pp, IPersonalPropertyController).GetPersonalPropertyList(mdlManProc)
        Dim personItemGroupsList As IList(Of PersonalPropertyGroup) = CType(pp, IPersonalPropertyController).GetPersonalPropertyGroups
        Dim accounts = AccountBO.GetAll(mdlManProc, Nothing, Nothing)
        Dim manager As ManagerDS = ManagerBO.GetById(mdlManager)
        Dim assemblyDs = AssemblyBO.GetByManProcIDByOrder(mdlManProc)

        SeekSendMessage("Получаю данные по должнику", 10)
        Dim debtorObj = GetPhysicalDebtor(debtor)

        SeekSendMessage("Получаю данные по личному имуществу должника", 20)
        Dim persItemObj = FilterPersonalItems(personItemList)

        SeekSendMessage("Получаю данные по счетам", 30)
        Dim accountsObj = GetAccountsAndTrans(accounts)

        SeekSendMessage("Получаю данные по управляющему", 40)
        Dim managerObj = GetManager(manager)

        SeekSendMessage("Получаю данные по процедурe", 50)
        Dim manprocObj = GetManagerProcedure(manProc)

        SeekSendMessage("Получаю данные по контактам", 60)
        Dim contactObj = GetContact(manProc)

        SeekSendMessage("Получаю данные по собраниям", 70)
        Dim assemblyObj = GetAssembly(assemblyDs)

        SeekSendMessage("Получаю данные по кредиторам", 80)
        Dim creditorsObj = GetCreditorClaims(mdlManProc)

        SeekSendMessage("Получаю данные по имуществу", 90)
        Dim listItemsObj = GetItemsList(mdlManProc)

        SeekSendMessage("Получаю данные о запросах в контролирующие органы и банки", 95)
        Dim requestItemsObj = GetRequestItems(mdlManProc)

        ' GetReportBody reads these entries by exact key, so a renamed key here would make that
        ' lookup throw.
        Dim newDictionary = New Dictionary(Of String, Object) From {
            {"debtorObj", debtorObj},
            {"persItemObj", persItemObj},
            {"persItemGroupObj", personItemGroupsList},
            {"accountsObj", accountsObj},
            {"managerObj", managerObj},
            {"manprocObj", manprocObj},
            {"contactObj", contactObj},
            {"assemblyObj", assemblyObj},
            {"creditorsObj", creditorsObj},
            {"listItemsObj", listItemsObj},
            {"requestItemsObj", requestItemsObj},
            {"results", New Результаты()}
        }

        ' If GetPhysicalDebtor failed, debtorObj is an empty DebtorModel, and the file name gets
        ' whatever its Fullname holds.
        mdlDebtorName = debtorObj.Fullname

        Return newDictionary
    End Function

    ''' <summary>
    ''' Picks one assembly. The first choice is the earliest one dated today or later; if there is
    ''' none, the latest one dated before or on today. With days 5, 12 and 20 and today the 10th,
    ''' the future set ordered descending is 20 then 12, so LastOrDefault gives 12. With only 5 and
    ''' 8, ascending order gives 8. The chosen row's JSON is deserialized into a generic object
    ''' graph.
    ''' </summary>
    Private Function GetAssembly(ByVal assemblyData As AssemblyDS) As Object
        Dim newAssembly As Object = New Object
        If assemblyData.Assembly.Count > 0 Then
            Dim assemblies = assemblyData.Assembly.Where(Function(x) x.Isassembly_dateNull = False AndAlso x.assembly_date.Date >= Date.Now.Date)
            Dim currentAssembly = assemblies.OrderByDescending(Function(x) x.assembly_date).LastOrDefault

            If (currentAssembly Is Nothing) Then
                Dim prevAssemblies = assemblyData.Assembly.Where(Function(x) x.Isassembly_dateNull = False AndAlso x.assembly_date.Date <= Date.Now.Date)
                currentAssembly = prevAssemblies.OrderBy(Function(x) x.assembly_date).LastOrDefault
            End If

            ' An empty table, or rows that all lack a date, yield a bare Object instead of parsed
            ' JSON.
            If currentAssembly Is Nothing Then Return newAssembly

            ' A null json column is treated as an array holding one empty object, so the page
            ' always receives a list shape.
            Dim jsonStr As String = If(currentAssembly.IsjsonNull, "[{}]", currentAssembly.json)
            Return _jsonHelper.DeserializeObject(jsonStr)
        End If
        Return newAssembly
    End Function

    ''' <summary>
    ''' Keeps only claims that are included, have no exclude date and have no next_id, which leaves
    ''' the latest version of each active claim. The confirmation map is loaded once and shared by
    ''' both BuildCreditorModels calls. Non-included claims, when requested, are appended after the
    ''' included ones.
    ''' </summary>
    Public Function GetCreditorClaims(manProcId As Guid) As List(Of CreditorClaimFafLmodel)
        Dim creditorsDS As CreditorRegistryDS = CreditorClaimBO.GetAllByManProcId(manProcId, False, Nothing)
        Dim creditors As List(Of CreditorClaimFafLmodel) = New List(Of CreditorClaimFafLmodel)
        Dim creditorClaimRows As List(Of CreditorRegistryDS.CreditorClaimRow) = creditorsDS.CreditorClaim.Where(Function(x) x.include AndAlso x.Isexclude_dateNull AndAlso x.Isnext_idNull).ToList()
        Dim transactionsData As Dictionary(Of Guid, Boolean) = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(manProcId)
        creditors.AddRange(BuildCreditorModels(creditorClaimRows, transactionsData, False))

        If mdlIncludeNotIncluded Then
            creditorClaimRows = creditorsDS.CreditorClaim.Where(Function(x) x.include = False AndAlso x.Isexclude_dateNull AndAlso x.Isnext_idNull).ToList()
            creditors.AddRange(BuildCreditorModels(creditorClaimRows, transactionsData, True))
        End If

        Return creditors
    End Function

    ''' <summary>
    ''' Produces one model per claim, and claims sharing a claim_group_id collapse into a single
    ''' model whose name joins all group names with ", ". For example, rows A("X") and B("Y") in
    ''' group g give one model named "X, Y", and B is then skipped. The loop walks a ToArray copy
    ''' because claimRows.Remove below changes the list during iteration.
    ''' </summary>
    Public Function BuildCreditorModels(claimRows As List(Of CreditorRegistryDS.CreditorClaimRow), outcomeConfirmed As Dictionary(Of Guid, Boolean), Optional notIncluded As Boolean = False) As List(Of CreditorClaimFafLmodel)
        Dim creditorsList As New List(Of CreditorClaimFafLmodel)
        ' A single dataset instance is reused to load every claim's history inside the loop.
        Dim ds As New CreditorRegistryDS
        Dim processedClaims As New List(Of Guid)
        For Each claim In claimRows.ToArray
            Dim creditor As New CreditorClaimFafLmodel
            Dim listNames As New List(Of ClaimHistoryFAFLModel)
            Dim Names As String = String.Empty

            ' processedClaims holds group ids already emitted, so only the first row of each group
            ' produces a model and takes its CreditorId and sums.
            If Not claim.Isclaim_group_idNull Then
                If processedClaims.Contains(claim.claim_group_id) Then
                    Continue For
                End If
                processedClaims.Add(claim.claim_group_id)
                For Each row In claimRows.Where(Function(x) Not x.Isclaim_group_idNull AndAlso x.claim_group_id.Equals(claim.claim_group_id))
                    If Not row.Is_nameNull Then
                        If Not String.IsNullOrEmpty(Names) Then
                            Names += ", "
                        End If
                        Names += row._name
                    End If
                Next
            End If

            creditor.CreditorId = claim._contact_id
            If String.IsNullOrEmpty(Names) Then
                creditor.ClaimName = If(claim.Is_nameNull, "", claim._name)
            Else
                creditor.ClaimName = Names
            End If
            creditor.ClaimSum = If(claim.Isclaim_sumNull, 0, claim.claim_sum)
            ' SumPaid is read from the _sum_rest column, and null becomes 0.
            creditor.SumPaid = If(claim.Is_sum_restNull, 0, claim._sum_rest)
            ' Non-included claims get part and queue 0 whatever the row holds.
            If notIncluded Then
                creditor.Part = 0
                creditor.Queue = 0
            Else
                creditor.Part = If(claim.Is_partNull = False, claim._part, 0)
                creditor.Queue = If(claim.Is_queueNull = False, claim._queue, 0)
            End If
            creditor.Reason = If(claim.IsreasonNull, "", claim.reason)
            creditor.Claim = If(claim.IsclaimNull, "", claim.claim)
            creditor.Commitment = If(claim.IscommitmentNull, "", claim.commitment)

            CreditorClaimHistoryBO.GetListByQueue(claim.claim_id, ds, Nothing)
            ' Only history rows without a next_id count. Each is treated as confirmed unless its
            ' outcome_id is in the map with False.
            For Each row As CreditorRegistryDS.CreditorClaimHistoryRow In ds.CreditorClaimHistory
                If row.Isnext_idNull Then
                    '' check outcome if claim is confirmed
                    row._outcome_is_confirmed = True
                    If Not row.Isoutcome_idNull AndAlso outcomeConfirmed.ContainsKey(row.outcome_id) Then
                        row._outcome_is_confirmed = outcomeConfirmed.Item(row.outcome_id)
                    End If

                    If row._outcome_is_confirmed Then
                        Dim claimHistory = New ClaimHistoryFAFLModel
                        ' A payment is kept when its history row belongs to this claim, or to
                        ' another claim in claimRows that shares this claim's group. History rows
                        ' of other claims are ignored.
                        If claim.claim_id = row.claim_id Then
                            claimHistory.SumPaid = If(row.Issum_paidNull, 0, row.sum_paid)
                            claimHistory.DateIn = If(row.Isdate_inNull, "", row.date_paid.ToString)
                            listNames.Add(claimHistory)
                        Else
                            Dim prevClaim = claimRows.FirstOrDefault(Function(x) x.claim_id = row.claim_id)
                            If prevClaim IsNot Nothing Then
                                If Not prevClaim.Isclaim_group_idNull AndAlso Not claim.Isclaim_group_idNull AndAlso prevClaim.claim_group_id = claim.claim_group_id Then
                                    claimHistory.SumPaid = If(row.Issum_paidNull, 0, row.sum_paid)
                                    claimHistory.DateIn = If(row.Isdate_inNull, "", row.date_paid.ToString)
                                    listNames.Add(claimHistory)
                                End If
                            End If
                        End If

                    End If
                End If
            Next
            ' For status 1, the claim and paid sums both become the total of the confirmed
            ' payments. For example, 300 and 200 give 500 for both. A total of 0 drops the claim
            ' from claimRows and emits no model.
            If Not claim.IsstatusNull AndAlso claim.status = 1 Then
                Dim paidTotal = listNames.Sum(Function(x) x.SumPaid)
                If paidTotal = 0 Then
                    claimRows.Remove(claim)
                    Continue For
                End If
                creditor.ClaimSum = paidTotal
                creditor.SumPaid = paidTotal
            End If

            creditor.ClaimHistory = listNames
            creditorsList.Add(creditor)
        Next
        Return creditorsList
    End Function

    ''' <summary>
    ''' Expects the procedure dataset to hold at least one row and reads only the first. Resolution
    ''' dates win over plain dates: proc_start_resolute over procedure_start, and
    ''' assigned_manager_resolute over assigned_manager_date. Missing values become empty strings.
    ''' </summary>
    Private Function GetManagerProcedure(manProc As ManagerProcedureDS) As ManProcModel
        Dim mpRow As ManagerProcedureDS.ManagerProcedureRow = manProc.ManagerProcedure(0)
        Dim manProcRow As New ManProcModel

        Dim procedures As ProcedureDS = ProcedureBO.GetById(manProc.ManagerProcedure(0).procedure_id, Nothing, Nothing)
        If procedures.Procedure.Count > 0 Then
            Dim pr As ProcedureDS.ProcedureRow = procedures.Procedure(0)
            manProcRow.ProcedureType = If(pr.IsnameNull(), "", pr.name)
        End If

        If mpRow.Isproc_start_resoluteNull Then
            manProcRow.VerdictDate = If(mpRow.Isprocedure_startNull, "", mpRow.procedure_start.ToString)
        Else
            manProcRow.VerdictDate = mpRow.proc_start_resolute.ToString
        End If

        manProcRow.DeclarationDate = If(mpRow.Isdeclaration_dateNull, "", mpRow.declaration_date.ToString)
        manProcRow.VerdictDefId = If(mpRow.Isverdict_def_idNull, "", mpRow.verdict_def_id)
        If mpRow.Isassigned_manager_resoluteNull Then
            manProcRow.AssignedManagerDate = If(mpRow.Isassigned_manager_dateNull, "", mpRow.assigned_manager_date.ToString)
        Else
            manProcRow.AssignedManagerDate = mpRow.assigned_manager_resolute.ToString
        End If

        manProcRow.Managerfee = If(mpRow.IsmanagerfeeNull, 0, mpRow.managerfee)
        ' A non-null, non-zero foundation code maps to True, and null maps to False.
        manProcRow.BeginFoundation = If(Not (mpRow.IsbeginFoundationNull()), (mpRow.beginFoundation <> 0), False)
        manProcRow.AppointFoundation = If(Not (mpRow.IsappointFoundationNull()), (mpRow.appointFoundation <> 0), False)

        'определения
        If (mpRow.beginFoundation = 0 AndAlso mpRow.appointFoundation = True) Then
            manProcRow.AppointFoundationText = "решением"
        Else
            If (mpRow.beginFoundation = 2 AndAlso mpRow.appointFoundation = True) Then
                manProcRow.AppointFoundationText = "постановлением " + GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mpRow.begin_foundation_court, Padezh.Genitive)
            Else
                If (mpRow.appointFoundation = 2) Then
                    manProcRow.AppointFoundationText = "постановлением " + GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mpRow.appoint_foundation_court, Padezh.Genitive)
                Else
                    manProcRow.AppointFoundationText = "определением "
                End If
            End If
        End If

        Return manProcRow
    End Function

    ''' <summary>
    ''' Looks up the procedure's contact and takes its first row. Lastname receives the contact's
    ''' full name, and only when the lastname column is not null. Returns Nothing when the procedure
    ''' dataset has no rows.
    ''' </summary>
    Private Function GetContact(manProc As ManagerProcedureDS) As ContactModel
        Dim ContactRow As New ContactModel
        If manProc.ManagerProcedure.Count > 0 Then
            Dim contact = ContactBO.GetById(manProc.ManagerProcedure(0).contact_id, Nothing, Nothing).Contact(0)
            ContactRow.Lastname = If(contact.IslastnameNull, "", contact.ContactFullName)
            ContactRow.AAddress = If(contact.Isa_addressNull, "", contact.a_address)
            ContactRow.AAddress2 = If(contact.Isa_address2Null, "", contact.a_address2)

            Return ContactRow
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the collected entries onto FaFlModel by key. The results object goes through its own
    ''' JSON into a generic object graph. Personal items are serialized, have decimal commas in four
    ''' money fields turned into dots, and are parsed back. The whole model is returned as one JSON
    ''' string for the page.
    ''' </summary>
    Private Function GetReportBody(data As Dictionary(Of String, Object)) As String
        Dim reportModel As New FaFlModel

        reportModel.highlightReplacement = True
        reportModel.Manager = data("managerObj")
        reportModel.Contacts = data("contactObj")
        reportModel.ManProc = data("manprocObj")
        reportModel.Debtor = data("debtorObj")
        reportModel.Accounts = data("accountsObj")
        reportModel.Assembly = data("assemblyObj")
        reportModel.Creditors = data("creditorsObj")
        reportModel.ItemsListModel = data("listItemsObj")
        reportModel.RequestItemList = data("requestItemsObj")
        Dim listPersonalProperty As List(Of Object) = data("persItemObj")
        reportModel.results = _jsonHelper.DeserializeObject(CType(data("results"), Результаты).ToJSON())
        reportModel.PersonalItemsGroup = CType(data("persItemGroupObj"), List(Of PersonalPropertyGroup))

        Dim personalItemsJson As String = _jsonHelper.Serialize(listPersonalProperty)
        ' String.Format with no arguments returns the pattern as is. Each alternative matches one
        ' quoted money field whose value is digits, a comma, then digits.
        Dim replaceElem As String = String.Format("""cost_appraiser"":""[0-9]+,[0-9]+""|""cost_FU"":""[0-9]+,[0-9]+""|""balance"":""[0-9]+,[0-9]+""|""total_cost"":""[0-9]+,[0-9]+""")
        ' Only the comma inside a matched field changes, so "cost_FU":"1500,50" becomes
        ' "cost_FU":"1500.50". Values like "1500", or commas in other fields, are left alone.
        personalItemsJson = Regex.Replace(personalItemsJson, replaceElem, Function(m) m.Value.Replace(",", "."))
        reportModel.PersonalItems = _jsonHelper.DeserializeObject(personalItemsJson)

        Return _jsonHelper.Serialize(reportModel).ToString()
    End Function

    ''' <summary>
    ''' Builds the debtor model from the first debtor row. Genitive name parts come from the
    ''' declension helper, but only where the nominative part is not null. Any exception is logged
    ''' and an empty DebtorModel is returned, so report building goes on.
    ''' </summary>
    Private Function GetPhysicalDebtor(deptor As DeptorDS) As DebtorModel
        log.DebugFormat("Получаю данные из таблицы Deb(p)tor")
        Try
            Dim debtor As DeptorDS.DeptorRow = deptor.Deptor(0)
            Dim debtorInfo = New DebtorModel
            Dim declension = DebtorDeclension.GetNameDeclension(debtor, Nothing, Nothing)
            debtorInfo.FirstName = If(debtor.Isfirst_nameNull(), "", debtor.first_name)
            debtorInfo.MiddleName = If(debtor.Ismiddle_nameNull(), "", debtor.middle_name)
            debtorInfo.LastName = If(debtor.Islast_nameNull(), "", debtor.last_name)
            debtorInfo.PadezhFirstName = If(debtor.Isfirst_nameNull(), "", declension.Genitive.Firstname)
            debtorInfo.PadezhMiddleName = If(debtor.Ismiddle_nameNull(), "", declension.Genitive.Middlename)
            debtorInfo.PadezhLastName = If(debtor.Islast_nameNull(), "", declension.Genitive.Lastname)
            debtorInfo.PadezhLastName = debtorInfo.PadezhLastName.Trim()
            ' A genitive last name that starts with "ИПА ", is longer than three characters and
            ' contains a space is rewritten to begin with "ИП ". For example, "ИПА X" becomes "ИП
            ' X".
            If debtorInfo.PadezhLastName.Length > 3 AndAlso debtorInfo.PadezhLastName.Split(" "c).Count > 1 AndAlso debtorInfo.PadezhLastName.Substring(0, 4) = "ИПА " Then
                debtorInfo.PadezhLastName = $"ИП {debtorInfo.PadezhLastName.Remove(0, 4)}"
            End If
            debtorInfo.DateBirth = If(debtor.Isdate_birthNull, "", debtor.date_birth.ToString)
            debtorInfo.PlaceBirth = If(debtor.Isplace_birthNull, "", debtor.place_birth)
            debtorInfo.Snils = If(debtor.IssnilsNull, "", debtor.snils)
            debtorInfo.Inn = If(debtor.IsinnNull, "", debtor.inn)
            debtorInfo.PassportNumber = If(debtor.Ispassport_numberNull, "", debtor.passport_number)
            debtorInfo.PassportGiven = If(debtor.Ispassport_givenNull, "", debtor.passport_given)
            debtorInfo.PassportSeries = If(debtor.Ispassport_seriesNull, "", debtor.passport_series)
            ' A null sex maps to 0, True to 1 and False to 0.
            debtorInfo.Sex = If(debtor.IssexNull = True, 0, If(debtor.sex = True, 1, 0))
            debtorInfo.AAddress = If(debtor.Isa_addressNull, "", debtor.a_address)
            debtorInfo.Fullname = If(debtor.IsfullnameNull, "", debtor.fullname)
            debtorInfo.City = If(debtor.IscityNull, "", debtor.city)
            debtorInfo.Region1 = If(debtor.Isregion1Null, "", debtor.region1)
            debtorInfo.PostIndex = If(debtor.Ispost_indexNull, "", debtor.post_index)
            debtorInfo.PreviousFioList = If(debtor.Isprevious_fio_listNull, "",
                        PreviousFIOFormulation.GetFormulationEnd(debtor, True))
            debtorInfo.PreviousFioListGenitive = If(debtor.Isprevious_fio_listNull, "", PreviousFIOFormulation.GetFormulationEndToPadezh(debtor, Padezh.Genitive))

            '##############################
            '#####bname Physicaly##########
            '##############################
            If Not debtor.IsjsonNull() AndAlso (Not String.IsNullOrEmpty(debtor.json)) Then
                Dim debtorPhysical = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(debtor.json)
                debtorInfo.PersonData = debtorPhysical
            Else
                Dim debtorPhysical = New DebtorPhysicalModel()
                debtorInfo.PersonData = debtorPhysical
            End If

            '##############################
            '#####Debtor Family############
            '##############################

            Dim dfdao = New GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(g_Connection)
            ' Family members are loaded once, split into spouses and dependents by the DAO, and
            ' then mapped to report types by the adapters, which are keyed by the debtor id.
            Dim debtorFamilyMembers As IList(Of DebtorFamilyModel) = dfdao.GetDebtorFamilyMembersByDebtorId(debtor.deptor_id, Nothing)
            Dim spousesFromList As IList(Of DebtorFamilyModel) = dfdao.GetSpousesFromList(debtorFamilyMembers)
            Dim dependentsFromList As IList(Of DebtorFamilyModel) = dfdao.GetDependentsFromList(debtorFamilyMembers)
            '### map from Domain to Model for report
            Dim spouses As IList(Of OBVEVO.Domain.DebtorFamily.Spouse.Spouse) = New GARTARO.Debtor.Main.DebtorFamily.Helpers.SpouseAdapter(debtor.deptor_id).MapToSpouseList(spousesFromList)
            Dim dependents As IList(Of OBVEVO.Domain.DebtorFamily.Dependent.Dependent) = New GARTARO.Debtor.Main.DebtorFamily.Helpers.DependentAdapter(debtor.deptor_id).MapToDependentList(dependentsFromList)
            debtorInfo.Spouses = spouses
            debtorInfo.Dependents = dependents

            ' Person parameters passed to the constructor are attached only when that JSON is
            ' non-empty; otherwise PersonParamsFAData stays at its default.
            If Not String.IsNullOrEmpty(mdlPersonParamsJson) Then
                Dim fa = JsonConvert.DeserializeObject(Of DebtorPersonParamsFAModel)(Me.mdlPersonParamsJson)
                debtorInfo.PersonParamsFAData = fa
            End If
            Return debtorInfo

        Catch exception As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы Debtor {0}", exception.Message)
        End Try

        Return New DebtorModel

    End Function

    ''' <summary>
    ''' Reads the first manager row into a ManagerModel, with null columns mapped to empty strings.
    ''' The address is composed from index, region, city and street by StringUtils.Address in its
    ''' full form. On any exception an empty ManagerModel is returned.
    ''' </summary>
    Private Function GetManager(manager As ManagerDS) As ManagerModel
        log.DebugFormat("Получаю данные из таблицы Manager")
        Try
            Dim mn As ManagerDS.ManagerRow = manager.Manager(0)
            Dim managerRow As New ManagerModel With {
                .FirstName = If(mn.IsfirstnameNull = True, "", mn.firstname),
                .MiddleName = If(mn.IsmiddlenameNull = True, "", mn.middlename),
                .AAdress = StringUtils.Address(mn.a_index, mn.a_region, mn.a_city, mn.a_address, StringUtils.AddressForm.Full),
                .AIndex = If(mn.Isa_indexNull = True, "", mn.a_index),
                .Phone = If(mn.IsphoneNull = True, "", mn.phone),
                .Email = If(mn.IsemailNull = True, "", mn.email),
                .LastName = If(mn.IslastnameNull = True, "", mn.lastname),
                .MemeberOf = If(mn.IsmemberofNull = True, "", mn.memberof),
                .MemberNumber = If(mn.Ismember_noNull = True, "", mn.member_no),
                .SroAddress = If(mn.Issro_addressNull = True, "", mn.sro_address),
                .ShortSro = If(mn.IsshortsroNull = True, "", mn.shortsro)
                }
            Return managerRow

        Catch exception As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы Manager {0}", exception.Message)
        End Try
        Return New ManagerModel

    End Function

    ''' <summary>
    ''' Items in the receivables system group are kept only when their ItemInfo JSON has NotIncluded
    ''' False; items in every other group are kept. An exception anywhere discards the partial list
    ''' and returns an empty one.
    ''' </summary>
    Public Function FilterPersonalItems(personalItemList As IList(Of PersonalPropertyItem)) As List(Of Object)
        log.DebugFormat("Получаю данные из таблицы ItemList")
        Try
            Dim personalItemList1 As New List(Of Object)
            For Each item As PersonalPropertyItem In personalItemList
                If item.GroupId.Equals(DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables)) Then
                    Dim debtItem As PropertyItemsSerialization.DebtorsDebtItem = JsonConvert.DeserializeObject(Of PropertyItemsSerialization.DebtorsDebtItem)(item.ItemInfo)
                    If Not debtItem.NotIncluded Then
                        personalItemList1.Add(item)
                    End If
                Else
                    personalItemList1.Add(item)
                End If

            Next
            Return personalItemList1

        Catch exception As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы ItemList {0}", exception.Message)
        End Try
        Return New List(Of Object)

    End Function

    ''' <summary>
    ''' Fetches incoming mail with replies and request types, drops request types 13, 21 and 0, and
    ''' appends the sender to the title of type 3. On an exception the list is returned as it stood
    ''' at that moment.
    ''' </summary>
    Private Function GetRequestItems(manProcId As Guid) As List(Of RequestItemModel)
        log.DebugFormat("Получаю данные из таблиц MailIn и MailOut")
        Dim requestItems As New List(Of RequestItemModel)
        Try
            requestItems = Mail.MailInBO.GetWithReplyWithRequestType(manProcId)
            requestItems = requestItems.Where(Function(x) x.RequestType <> 13 And x.RequestType <> 21 And x.RequestType <> 0).ToList()
            For Each item As RequestItemModel In requestItems
                If item.RequestType = 3 Then
                    item.Title = $"{item.Title} {item.Sender}"
                End If
            Next
        Catch ex As Exception
            log.ErrorFormat("Ошибка при получении списка запросов в контролирующие органы и банки: {0}", ex)
        End Try

        Return requestItems
    End Function


    ''' <summary>
    ''' Combines three sources into one list in this order: DeptorsProperty rows, included
    ''' DeptorsDebt rows and ItemList rows. Each source has its own Try, so a failure in one still
    ''' leaves the rows of the others. A new ItemsListModel is created after every Add, so no added
    ''' entry is shared or overwritten.
    ''' </summary>
    Public Function GetItemsList(manProcId As Guid) As List(Of ItemsListModel)
        Dim itemsModel As New ItemsListModel
        Dim itemsList As New List(Of ItemsListModel)

        log.DebugFormat("Получаю данные из таблицы DeptorsProperty")

        ''обрабатываем данные из таблиы DeptorsProperty
        Try
            Dim deptorsPropDS = DeptorsPropertyBO.GetByFilter(manProcId, "", New ArrayList())
            For i As Integer = 0 To deptorsPropDS.DeptorsProperty.Count - 1
                Dim itemListRow As DeptorsPropertyDS.DeptorsPropertyRow = deptorsPropDS.DeptorsProperty(i)
                ' Every DeptorsProperty row is marked as pledged, and its group name is left
                ' empty.
                itemsModel.Mortagee = True
                itemsModel.Name = If(itemListRow.IsPropNameNull, "", itemListRow.PropName)
                itemsModel.PricePermanent = If(itemListRow.IsPropPricePermanentNull, 0, itemListRow.PropPricePermanent)
                itemsModel.PriceEstimation = If(itemListRow.IsPropPriceEstimationNull, 0, itemListRow.PropPriceEstimation)
                itemsModel.PriceBalance = If(itemListRow.IsPropPriceBalanceNull, 0, itemListRow.PropPriceBalance)
                itemsModel.Gname = ""
                itemsList.Add(itemsModel)
                itemsModel = New ItemsListModel()
            Next
        Catch ex As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы DeptorsProperty {0}", ex.Message)
        End Try

        log.DebugFormat("Получаю данные из таблицы DeptorsDebtsProperty")

        '' обрабатываем данные из DeptorsDebtsProperty
        Try
            Dim depDebtDS = DeptorDebtsBO.GetByManProcId(manProcId, Nothing, Nothing)
            For i As Integer = 0 To depDebtDS.DeptorsDebt.Count - 1
                Dim debtRow As DeptorsDebtDS.DeptorsDebtRow = depDebtDS.DeptorsDebt(i)
                ' Debts flagged not_included are skipped entirely.
                If Not debtRow.not_included Then
                    itemsModel.Mortagee = False
                    itemsModel.Name = debtRow.DebitorName
                    ' Exclude is True when the flag is null or set, and False only for an explicit
                    ' False.
                    itemsModel.Exclude = debtRow.Isitem_excludeNull OrElse debtRow.item_exclude
                    ' The permanent price is Summ minus ExactSumm, sum_repaid_debtor and
                    ' sum_debited, each subtracted only when present. For example, 1000 − 200 −
                    ' 100 with a null sum_debited gives 700. PriceBalance keeps the full Summ.
                    Dim summFromDeptorDebt = debtRow.Summ
                    If Not debtRow.IsExactSummNull Then
                        summFromDeptorDebt -= debtRow.ExactSumm
                    End If
                    If Not debtRow.Issum_repaid_debtorNull Then
                        summFromDeptorDebt -= debtRow.sum_repaid_debtor
                    End If
                    If Not debtRow.Issum_debitedNull Then
                        summFromDeptorDebt -= debtRow.sum_debited
                    End If
                    itemsModel.PricePermanent = summFromDeptorDebt
                    itemsModel.PriceEstimation = If(debtRow.IsDebtValueNull, 0, debtRow.DebtValue)
                    itemsModel.PriceBalance = If(debtRow.IsSummNull, 0, debtRow.Summ)
                    itemsModel.Gname = "Дебиторская задолженности"
                    itemsModel.Quantity = 1
                    itemsList.Add(itemsModel)
                    itemsModel = New ItemsListModel()
                End If
            Next
        Catch ex As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы DeptorsDebtsProperty {0}", ex.Message)
        End Try

        log.DebugFormat("Получаю данные из таблицы ItemList")

        '' обрабатываем данные из ItemList
        Try
            Dim pp As ItemListDS = ItemListBO.GetList(manProcId)
            For i As Integer = 0 To pp.ItemList.Count - 1
                Dim itemRow As ItemListDS.ItemListRow = pp.ItemList(i)
                '' True если имущество в залоге
                itemsModel.Mortagee = itemRow.item_deposit
                itemsModel.Name = If(itemRow.IsnameNull, "", itemRow.name)
                '' true если исключено
                itemsModel.Exclude = itemRow.Isitem_excludeNull OrElse itemRow.item_exclude
                itemsModel.PricePermanent = If(itemRow.Isprice_permanentNull, 0, itemRow.price_permanent)
                '' В одной таблице цена оценки хранится в разных колнках.
                If itemRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.ShortInvestments) OrElse itemRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets) Then
                    itemsModel.PriceEstimation = If(itemRow.Isitem_sumNull, 0, itemRow.item_sum)
                Else
                    itemsModel.PriceEstimation = If(itemRow.Isprice_estimationNull, 0, itemRow.price_estimation)
                End If
                itemsModel.PriceBalance = If(itemRow.Isprice_balanceNull, 0, itemRow.price_balance)
                itemsModel.Gname = If(itemRow.Isg_nameNull, "", itemRow.g_name)
                itemsModel.Quantity = If(itemRow.IsquantityNull, 0, itemRow.quantity)
                itemsModel.Valuta = If(itemRow.IsvalutaNull, "", itemRow.valuta)
                itemsList.Add(itemsModel)
                itemsModel = New ItemsListModel()
            Next
        Catch ex As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы ItemList{0}", ex.Message)
        End Try

        Return itemsList
    End Function

    ''' <summary>
    ''' Builds one AccountsModel per account row, in table order. The message is written to ProcArgs
    ''' directly, whatever mdlShowProgress says.
    ''' </summary>
    Private Function GetAccountsAndTrans(accounts As AccountDS) As List(Of AccountsModel)
        ProcArgs.Message = "Получаю данные по cчетам"
        '' Получаю расчетные счета
        Dim accountsList As New List(Of AccountsModel)
        For i As Integer = 0 To accounts.Account.Count - 1
            Dim accountRecord As AccountDS.AccountRow = accounts.Account(i)
            accountsList.Add(GetAccount(accountRecord))
        Next

        Return accountsList
    End Function

    ''' <summary>
    ''' Loads income, outcome and all transactions for one account. Balance comes from the first
    ''' AccountingAll row, or 0 when there is none. On an exception an empty AccountsModel is
    ''' returned, and GetAccountsAndTrans still adds it to the list.
    ''' </summary>
    Private Function GetAccount(accountRow As AccountDS.AccountRow) As AccountsModel
        log.DebugFormat("Получаю данные из таблицы AccountTransactions")
        Try
            Dim incTransDS = AccountTransactionBO.GetIncome(accountRow.manproc_id, accountRow.account_id, Nothing, Nothing)
            Dim outTransDS = AccountTransactionBO.GetOutcome(accountRow.manproc_id, accountRow.account_id, Nothing, Nothing)

            Dim allAccTrans = AccountTransactionBO.GetAll(accountRow.manproc_id, accountRow.account_id, True, Nothing)

            Dim account As New AccountsModel With {
                .Balance = If(allAccTrans.AccountingAll.Count > 0, allAccTrans.AccountingAll(0).balance, 0),
                .AccountName = If(accountRow.Isaccount_nameNull(), "", accountRow.account_name),
                .Income = GetAccountingIncomeTrans(incTransDS),
                .Outcome = GetAccountingOutcomeTrans(outTransDS)
            }

            Return account

        Catch exception As Exception
            log.DebugFormat("Ошибка при получении данных из таблицы AccountTransactions {0}", exception.Message)
        End Try
        Return New AccountsModel

    End Function

    ''' <summary>
    ''' Maps each income row to a Transaction. A null amount becomes 0 and a null category becomes
    ''' an empty string; otherwise the category is its ToString text.
    ''' </summary>
    Private Function GetAccountingIncomeTrans(transactions As InternalDS) As List(Of Transaction)
        Dim accIncomeTable As InternalDS.AccountingIncomeDataTable = transactions.AccountingIncome
        Dim tempTransactions As New List(Of Transaction)
        For i As Integer = 0 To accIncomeTable.Count - 1
            Dim trnsModel = New Transaction With {
                .Amount = If(accIncomeTable(i).IsamountNull, 0, accIncomeTable(i).amount),
                .Category = If(accIncomeTable(i).IscategoryNull, "", accIncomeTable(i).category.ToString)
            }
            tempTransactions.Add(trnsModel)
        Next
        Return tempTransactions
    End Function

    ''' <summary>
    ''' Same mapping as the income version, applied to the outcome table.
    ''' </summary>
    Private Function GetAccountingOutcomeTrans(transactions As InternalDS) As List(Of Transaction)
        Dim accOutcomeTable As InternalDS.AccountingOutcomeDataTable = transactions.AccountingOutcome
        Dim tempTransactions As New List(Of Transaction)
        For i As Integer = 0 To accOutcomeTable.Count - 1
            Dim trnsModel = New Transaction With {
                 .Amount = If(accOutcomeTable(i).IsamountNull, 0, accOutcomeTable(i).amount),
                 .Category = If(accOutcomeTable(i).IscategoryNull, "", accOutcomeTable(i).category.ToString)
            }
            tempTransactions.Add(trnsModel)
        Next
        Return tempTransactions
    End Function

    ''' <summary>
    ''' Counts the files in the folder whose full path contains fileName, and returns the count as
    ''' text. GenerateReport puts that count in parentheses after the file name. If "name.doc" and
    ''' "name(1).doc" exist, the count is 2 and the new file is "name(2).doc".
    ''' </summary>
    Private Function PathToSring(ByVal folder As String, ByRef fileName As String) As String
        Dim folderList As New List(Of String)
        Dim files As String() = IO.Directory.GetFiles(folder)

        For i As Integer = 0 To files.Length - 1
            If files(i).Contains(fileName) Then
                folderList.Add(files(i))
            End If
        Next
        Return folderList.Count.ToString
    End Function

#End Region

#Region "IFinan"

    ''' <summary>
    ''' Returns the JSON built by LoadReportPage. Before that method finishes, the field is still
    ''' Nothing.
    ''' </summary>
    Public Function GetContentForReport() As String Implements IFinan.GetContentForReport
        Return ReportContent
    End Function

    ''' <summary>
    ''' Replaces the whole diagram list with the parsed JSON. If parsing fails, the previous list
    ''' stays and the error is logged.
    ''' </summary>
    Public Sub PushDiagrammArray(list As String) Implements IFinan.PushDiagrammArray
        Try
            _diagramImages = _jsonHelper.Deserialize(Of List(Of DiagramImage))(list)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при сохранении изображений {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the results JSON and loads the saved debtor info for the procedure. When the saved
    ''' texts already agree with the results, it returns without opening anything. Otherwise it
    ''' writes the default texts for the results into the model and opens the editor form, which
    ''' saves to the database. DefineParentId is called before the form settings are read.
    ''' </summary>
    Public Sub OpenEditorForm(ByVal resultsJson As String)
        Dim _manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(mdlManProc).ManagerProcedure(0)
        Dim myResultsModel = Результаты.FromJSON(resultsJson)

        Dim model As InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(mdlManProc)
        If isFinalResultsSet(myResultsModel, model) Then Exit Sub

        setFinalResults(myResultsModel, model)
        ManagerProcedureBO.DefineParentId(_manProc.procedure_id)
        Dim formSetting As FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting = InfoAboutFADebtorPhysicalController.GetSettingsForForm(_manProc.procedure_id)
        InfoAboutFADebtorPhysicalController.OpenFormWithSavingInDB(mdlManProc, model, formSetting, mdlOwner)

    End Sub

    ''' <summary>
    ''' Each results value picks its text from the default text collection returned by the
    ''' controller.
    ''' </summary>
    Private Sub setFinalResults(results As Результаты, model As InfoAboutFADebtorPhysicalModel)
        model.InfoAboutRestoringDebtor.TypeText = InfoAboutFADebtorPhysicalController.GetDefaultTypeTextForInfoAboutRestoringDebtor()(results.восстановить)
        model.InfoSufficiencyCoverPayingRemunerationAU.TypeText = InfoAboutFADebtorPhysicalController.GetDefaultTypeTextForInfoSufficiencyCoverPayingRemunerationAU()(results.средств)
    End Sub

    ''' <summary>
    ''' Returns True only when both saved texts already match the results. Неопределено expects an
    ''' empty text. The other values expect the text to contain the matching lowercase word, and the
    ''' comparison is made after ToLower. The first section's mismatch returns early, skipping the
    ''' second check.
    ''' </summary>
    Private Function isFinalResultsSet(results As Результаты, model As InfoAboutFADebtorPhysicalModel) As Boolean
        Dim er As Boolean = True
        If results.восстановить = Восстановить.Неопределено AndAlso Not String.IsNullOrEmpty(model.InfoAboutRestoringDebtor.TypeText) Then
            er = False
        Else
            If results.восстановить = Восстановить.Невозможно AndAlso Not model.InfoAboutRestoringDebtor.TypeText.ToLower.Contains("невозможно") Then
                er = False
            Else
                If results.восстановить = Восстановить.Возможно AndAlso Not model.InfoAboutRestoringDebtor.TypeText.ToLower.Contains("возможно") Then
                    er = False
                End If
            End If
        End If

        If Not er Then Return er

        If results.средств = Средств.Неопределено AndAlso Not String.IsNullOrEmpty(model.InfoSufficiencyCoverPayingRemunerationAU.TypeText) Then
            er = False
        Else
            If results.средств = Средств.Недостаточно AndAlso Not model.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower.Contains("недостаточно") Then
                er = False
            Else
                If results.средств = Средств.Достаточно AndAlso Not model.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower.Contains("достаточно") Then
                    er = False
                End If
            End If
        End If

        Return er
    End Function

    ''' <summary>
    ''' Called with the page's final report data and results. The browser is disposed first, then
    ''' the exporter produces HTML content with the pushed diagrams. That content is written to a
    ''' preview file and converted to a .doc by a hidden Word instance. The .doc is copied into the
    ''' procedure folder under a unique name and opened. Errors in that stage are logged, and the
    ''' editor form is still shown.
    ''' </summary>
    Public Sub GenerateReport(reportData As String, resultsJson As String) Implements IFinan.GenerateReport
        mdlBrowser.Dispose()
        Dim reportFactory As New DiagramReportExporter
        reportFactory.Export("", _diagramImages, reportData)
        ' Both temporary files live in the exporter's working directory and share its report name;
        ' they differ only by extension.
        Dim preview As String = IO.Path.Combine(reportFactory.WorkingDirectory, $"{reportFactory.ReportName}.html")
        Dim docName As String = IO.Path.Combine(reportFactory.WorkingDirectory, $"{reportFactory.ReportName}.doc")
        If IO.File.Exists(preview) Then
            IO.File.Delete(preview)
        End If

        ' Opened in overwrite mode with UTF-8, so the preview holds only this export's content.
        Dim writer As New IO.StreamWriter(preview, False, System.Text.Encoding.UTF8)
        Dim msWordApp As Word.Document = Nothing

        Try
            log.DebugFormat("Начинаю запись данных отчета в файл {0}", preview & ".html")
            writer.WriteLine(reportFactory.Content)
            writer.Close()
        Catch exception1 As Exception
            log.DebugFormat("Не удалось записать данныe отчета в файл {0} {1}", preview & ".html", exception1.Message)
        End Try

        Try
            Dim msWordApplication As New Word.ApplicationClass
            msWordApplication.Visible = False
            msWordApplication.Options.ConfirmConversions = False
            ' Marking the Normal template saved and turning alerts off stops Word from showing
            ' prompts while it runs hidden.
            msWordApplication.NormalTemplate.Saved = True
            msWordApplication.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone
            msWordApp = msWordApplication.Documents.Open(preview)
            msWordApp.Activate()
            ' wdFormatDocument saves in the binary .doc format. The document and application are
            ' closed and their COM references released, so the hidden Word process can exit.
            msWordApp.SaveAs(docName, Word.WdSaveFormat.wdFormatDocument)
            msWordApp.Close()
            msWordApplication.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(msWordApp)
            Runtime.InteropServices.Marshal.ReleaseComObject(msWordApplication)

            If IO.File.Exists(preview) Then
                IO.File.Delete(preview)
            End If

            ' The document goes into a "Финансовый aнализ" subfolder of the procedure's folder. A
            ' failure to create it is only logged, and the copy below would then fail.
            Dim folderPath As String = IO.Path.Combine(mdlPathToFolder, "Финансовый aнализ")

            Try
                If Not IO.Directory.Exists(folderPath) Then 'Проверяю наличие директории
                    log.DebugFormat("Директория отсутствует. Создаю директорию {0}", folderPath) 'Если не существует, то нужно создать директорию
                    System.IO.Directory.CreateDirectory(folderPath)
                End If
            Catch ex As Exception
                log.DebugFormat("Не удается создать директорию {0}. {1}", folderPath, ex.Message)
            End Try

            Dim newFolder As String = folderPath
            ' The base name is debtor name plus load date. If that file already exists, the count
            ' from PathToSring is appended in parentheses.
            Dim nameDoc As String = $"Финанализ_{mdlDebtorName}-{mdlToday}"
            Dim testSaveasExe As String = IO.Path.Combine(newFolder, nameDoc) & ".doc"
            Dim postfix As String = ""

            If IO.File.Exists(testSaveasExe) Then
                postfix = $"({PathToSring(newFolder, nameDoc)})"
                nameDoc = nameDoc & postfix
                testSaveasExe = IO.Path.Combine(newFolder, nameDoc) & ".doc"
            End If
            ' The .doc is copied rather than moved, and the temporary copy is deleted afterwards.
            IO.File.Copy(docName, testSaveasExe)

            If IO.File.Exists(docName) Then
                IO.File.Delete(docName)
            End If

            ' The manager's name is compared with one fixed name; only an exact match counts.
            Dim isTest As Boolean = IIf(ManagerBO.GetManagerName(mdlManager, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False)


            ' In a trial host with that manager, the saved file is opened through the PDF route.
            ' In every other case a new Word instance opens it visibly. Both branches log the
            ' generation and set EndProcess.
            If (Launcher.Host.IsTrial AndAlso isTest) Then
                OBVEVO.Reports.BO.ComBO.OpenDocumentInPDF(testSaveasExe)
                ProcArgs.State = State.EndProcess
                LogsController.AddInfoToLogAboutGenerationDocument(mdlManProc, mdlDocId, nameDoc, testSaveasExe, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")
            Else
                '##############################
                '##start document with file####
                '##############################
                Dim msWordApplicationForStartDoc As New Word.ApplicationClass
                msWordApplicationForStartDoc.Visible = False
                msWordApplicationForStartDoc.Options.ConfirmConversions = False
                LogsController.AddInfoToLogAboutGenerationDocument(mdlManProc, mdlDocId, nameDoc, testSaveasExe, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")
                ProcArgs.State = State.EndProcess
                msWordApplicationForStartDoc.Visible = True
                msWordApplicationForStartDoc.Documents.Open(testSaveasExe)
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при создании документа {0}", ex.Message)
        End Try

        ' Runs after the document stage whether or not that stage succeeded.
        OpenEditorForm(resultsJson)

        Dispose()

    End Sub


#End Region

    ''' <summary>
    ''' Only writes a log line. It releases nothing, so the browser is disposed separately in
    ''' GenerateReport.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        log.DebugFormat("Высвобождение объекта")
    End Sub

End Class
End Namespace
