' Builds the JSON payloads and answers the callbacks for two tabs of a manager-procedure
' properties form, with both tab classes exposed to COM through ComVisible. An abstract base holds
' the procedure, debtor and manager rows given at construction and offers guarded readers that
' turn DataRow columns into strings, booleans, dates, times and contact references. Each tab fills
' a model object from those rows and serializes it with Json.NET. Its other methods either search
' contacts or ask the parent form to open a modal form tagged with a fresh Guid, which is returned
' as a string. The publish tab also lazily loads, edits and saves an EFRSB demand row, then copies
' its data back into the procedure row and the database.
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.Data
Imports OBVEVO.ManagerProcedureSerialization
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports GARTARO.EFRSB.DB.Datasets
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.AutomationEFRSB.Forms
Imports App.Messaging

Namespace CreditorClaims
    ''' <summary>
    ''' Shared state and column readers for the tab classes below. Its protected properties only
    ''' expose the references captured by the constructor, and nothing here reloads or replaces
    ''' them.
    ''' </summary>
    Public MustInherit Class ManagerProcedureTabBase

        Private ReadOnly _parent As Form
        Private ReadOnly _manProc As ManagerProcedureDS.ManagerProcedureRow
        Private ReadOnly _debtor As DeptorDS.DeptorRow
        Private ReadOnly _manager As ManagerDS.ManagerRow

        Protected ReadOnly Property ManProc As ManagerProcedureDS.ManagerProcedureRow
            Get
                Return _manProc
            End Get
        End Property

        Protected ReadOnly Property Debtor As DeptorDS.DeptorRow
            Get
                Return _debtor
            End Get
        End Property

        Protected ReadOnly Property Manager As ManagerDS.ManagerRow
            Get
                Return _manager
            End Get
        End Property

        Protected ReadOnly Property Parent As IManagerProcedureForm
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Starts as Nothing and is filled only by GetEfrsbDemandRow in the publish tab. After that
        ''' it is the cached dataset that new demand rows are added to and that SaveEfrsbDemand
        ''' writes.
        ''' </summary>
        Protected Property EfrsbDemandDS As EfrsbDemandDS

        Protected ReadOnly Property IsEnterprise As Boolean
            Get
                Return OBVEVO.Common.Common.g_IsEnterprise
            End Get
        End Property

        ''' <summary>
        ''' Stores the four references as given, with no null checks. Later calls such as
        ''' Debtor.fullname or ManProc.procedure_id need these rows to be present.
        ''' </summary>
        Public Sub New(parent As IManagerProcedureForm, manproc As ManagerProcedureDS.ManagerProcedureRow, debtor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow)
            _parent = parent
            _manProc = manproc
            _debtor = debtor
            _manager = manager
        End Sub

        ''' <summary>
        ''' Returns an empty ManProcContact when the row is missing, the column is DBNull or holds
        ''' Guid.Empty, or anything fails along the way. If the column is not a Guid, the cast
        ''' throws in the first Try and is swallowed. The same cast then throws again in the second
        ''' Try, so the empty result comes back. When no contact matches the id, FirstOrDefault
        ''' yields Nothing, contact.contact_id throws, and the result is again empty.
        ''' </summary>
        Protected Function GetContactFromRowColumn(contactRow As DataRow, columnName As String) As ManProcContact
            Dim result As New ManProcContact
            If contactRow Is Nothing Then
                Return result
            End If

            Try
                If contactRow.IsNull(columnName) OrElse
                   CType(contactRow(columnName), Guid) = Guid.Empty Then

                    Return result
                End If
            Catch ex As Exception
                'скорее всего тип поля отличается от Guid
            End Try

            Try
                Dim id As Guid = CType(contactRow(columnName), Guid)
                Dim contactDS As ContactDS = BO.ContactBO.GetById(id, Nothing)
                Dim contact As ContactDS.ContactRow = contactDS.Contact.FirstOrDefault
                result.ContactId = contact.contact_id
                ' Prefers the short name and falls back to the full name. IIf evaluates both
                ' arguments before choosing, so ContactFullName is always read.
                result.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
            Catch ex As Exception
                'Скорее всего поля нет или тип поля отличается от Guid
                'в любом случае — это не ошибка
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Same lookup as GetContactFromRowColumn, but from an id already in hand. Guid.Empty
        ''' short-circuits to an empty result, and any exception during the lookup leaves the result
        ''' as far as it was filled.
        ''' </summary>
        Protected Function GetContactById(id As Guid) As ManProcContact
            Dim result As New ManProcContact

            If IsNothing(id) OrElse id = Guid.Empty Then
                Return result
            End If

            Try
                Dim contact As ContactDS.ContactRow = BO.ContactBO.GetById(id, Nothing).Contact.FirstOrDefault
                result.ContactId = contact.contact_id
                result.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
            Catch ex As Exception
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Returns String.Empty for a missing row, a DBNull value, the Util.MinDate placeholder, or
        ''' any exception, such as a missing column or a value that is not a date. The comparison
        ''' and ToShortDateString are late-bound on the column value, and the output follows the
        ''' current culture's short date pattern.
        ''' </summary>
        Protected Function GetShortDateString(contactRow As DataRow, columnName As String) As String
            If contactRow Is Nothing Then
                Return String.Empty
            End If

            Try
                If Not contactRow.IsNull(columnName) AndAlso
                   contactRow(columnName) <> Util.MinDate Then

                    Return contactRow(columnName).ToShortDateString
                End If
            Catch ex As Exception

            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Same guards as GetShortDateString, but formats only the time with "HH:mm", a 24-hour
        ''' clock. A value at 2:05 in the afternoon gives "14:05".
        ''' </summary>
        Protected Function GetTimeString(contactRow As DataRow, columnName As String) As String
            If contactRow Is Nothing Then
                Return String.Empty
            End If

            Try
                If Not contactRow.IsNull(columnName) AndAlso
                   contactRow(columnName) <> Util.MinDate Then

                    Return Format(contactRow(columnName), "HH:mm")
                End If
            Catch ex As Exception

            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Unlike the date readers there is no Try here, so a column name the row does not have
        ''' throws from the DataRow indexer. A non-string value is converted implicitly to text.
        ''' </summary>
        Protected Function GetStringValue(contactRow As DataRow, columnName As String) As String
            If contactRow Is Nothing Then
                Return String.Empty
            End If

            If Not contactRow.IsNull(columnName) Then
                Return contactRow(columnName)
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' A missing row, a null or empty column name, or DBNull all give False. Any other value is
        ''' converted implicitly to Boolean, so a value that cannot convert throws.
        ''' </summary>
        Protected Function GetBoolValue(contactRow As DataRow, columnName As String) As Boolean
            If contactRow Is Nothing OrElse columnName Is Nothing OrElse columnName = String.Empty Then
                Return False
            End If

            If contactRow.IsNull(columnName) Then
                Return False
            End If

            Return contactRow(columnName)
        End Function

        ''' <summary>
        ''' Joins lastname, firstname and middlename, putting a space only before a part when
        ''' something is already collected. With lastname "Ivanov", firstname DBNull and middlename
        ''' "Petrovich", the result is "Ivanov Petrovich". The row must have all three columns,
        ''' because IsNull throws on an unknown column name.
        ''' </summary>
        Protected Function GetFullName(contactRow As DataRow) As String
            If contactRow Is Nothing Then
                Return String.Empty
            End If

            Dim fullName As String = String.Empty
            If Not contactRow.IsNull("lastname") Then
                fullName = fullName & contactRow("lastname")
            End If
            If Not contactRow.IsNull("firstname") Then
                If Not String.IsNullOrEmpty(fullName) Then
                    fullName = fullName & " "
                End If
                fullName = fullName & contactRow("firstname")
            End If
            If Not contactRow.IsNull("middlename") Then
                If Not String.IsNullOrEmpty(fullName) Then
                    fullName = fullName & " "
                End If
                fullName = fullName & contactRow("middlename")
            End If

            Return fullName
        End Function

    End Class

    ''' <summary>
    ''' Backs the "main" tab. Every method is a COM-callable entry point that returns plain strings
    ''' or JSON text.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class MainTabExternal
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab)

        Public Sub New(parent As Form,
                       manproc As ManagerProcedureDS.ManagerProcedureRow,
                       debtor As DeptorDS.DeptorRow,
                       manager As ManagerDS.ManagerRow)

            MyBase.New(parent, manproc, debtor, manager)
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetTabName
            Return "main"
        End Function

        ''' <summary>
        ''' Builds a ManProcGeneralTab and returns it as JSON. isDebug is fixed at False. Both the
        ''' meeting date and the meeting time are read from the single next_session_date column.
        ''' </summary>
        Public Function GetContentForTab() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetContentForTab

            Dim isDebug As Boolean = False
            Dim generalTab As New ManProcGeneralTab() With {
                .IsEnterprise = IsEnterprise,
                .IsDebug = isDebug,
                .CourtCaseNumber = GetStringValue(ManProc, "verdict_def_id"),
                .DeclarationDate = GetShortDateString(ManProc, "declaration_date"),
                .Court = GetContactFromRowColumn(ManProc, "contact_id"),
                .CourtMeetingDate = GetShortDateString(ManProc, "next_session_date"),
                .CourtMeetingTime = GetTimeString(ManProc, "next_session_date"),
                .FinishDate = GetShortDateString(ManProc, "procedure_finish"),
                .ContinueDate = GetShortDateString(ManProc, "procedure_continue")
            }

            ' The full name comes from the typed debtor row, and the short title from the d_name
            ' column of the procedure row.
            generalTab.Debtor.Title = Debtor.fullname
            generalTab.Debtor.ShortTitle = GetStringValue(ManProc, "d_name")
            generalTab.Manager.Title = GetFullName(Manager)
            ' manager_id is sent as the manager's contact id, so the client sees one id field for
            ' every contact kind.
            generalTab.Manager.ContactId = Manager.manager_id

            generalTab.Manager.IsIOManager = ManProc.is_iomanager

            generalTab.ProcedureType.Title = GetStringValue(ManProc, "p_readablename")
            ' The short procedure name is derived in two steps: procedure_id gives the procedure
            ' type, and the type gives the short name.
            generalTab.ProcedureType.ShortTitle = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id, Nothing))
            generalTab.ProcedureType.TypeId = ManProc.procedure_id

            ' When neither declarant_id nor declarant_name is set, the declarant is the debtor
            ' ("Должник"). Otherwise it is "Другой" (other). The id is copied only when present,
            ' and the title comes from declarant_name and may be empty.
            If ManProc.Isdeclarant_idNull And ManProc.Isdeclarant_nameNull Then
                generalTab.Declarant.ContactType = "Должник"
            Else
                generalTab.Declarant.ContactType = "Другой"

                If Not ManProc.Isdeclarant_idNull Then
                    generalTab.Declarant.ContactId = ManProc.declarant_id
                End If
                generalTab.Declarant.Title = GetStringValue(ManProc, "declarant_name")
            End If

            generalTab.Judge.Title = GetStringValue(ManProc, "judge_name")

            ' The three foundation blocks below all follow one pattern. The stored integer is cast
            ' to DocumentOnInproductionProcedure, the document and resolution dates are formatted,
            ' and the appeal court is kept only for Resolution; for every other type it is set to
            ' String.Empty.
            generalTab.BeginFoundation.FoundationType = CType(ManProc.beginFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            generalTab.BeginFoundation.DocDate = GetShortDateString(ManProc, "procedure_start")
            generalTab.BeginFoundation.ResoluteDate = GetShortDateString(ManProc, "proc_start_resolute")
            If generalTab.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                generalTab.BeginFoundation.AppealCourt = ManProc.begin_foundation_court
            Else
                generalTab.BeginFoundation.AppealCourt = String.Empty
            End If

            generalTab.ManagerAssingFoundation.FoundationType = CType(ManProc.appointFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            generalTab.ManagerAssingFoundation.DocDate = GetShortDateString(ManProc, "assigned_manager_date")
            generalTab.ManagerAssingFoundation.ResoluteDate = GetShortDateString(ManProc, "assigned_manager_resolute")
            If generalTab.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                generalTab.ManagerAssingFoundation.AppealCourt = ManProc.appoint_foundation_court
            Else
                generalTab.ManagerAssingFoundation.AppealCourt = String.Empty
            End If

            generalTab.DeceasedFoundation.FoundationType = CType(ManProc.deceased_foundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            generalTab.DeceasedFoundation.DocDate = GetShortDateString(ManProc, "deceased_foundation_date")
            generalTab.DeceasedFoundation.ResoluteDate = GetShortDateString(ManProc, "deceased_resolution_date")
            If generalTab.DeceasedFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                generalTab.DeceasedFoundation.AppealCourt = ManProc.deceased_foundation_court
            Else
                generalTab.DeceasedFoundation.AppealCourt = String.Empty
            End If

            ' The whole model, including the nested Debtor, Manager, Declarant and foundation
            ' objects, is serialized with Json.NET default settings.
            Return JsonConvert.SerializeObject(generalTab)
        End Function

        ''' <summary>
        ''' Every Open* method follows the same pattern. A new Guid names the request, BwFormArgs
        ''' carries it with the action name, and the parent opens the form. The same id is returned
        ''' as text, so the caller holds the value the parent received.
        ''' </summary>
        Public Function OpenDebtorProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenDebtorProps
            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenDebtorProps", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        Public Function OpenManagerProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerProps
            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenManagerProps", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        Public Function OpenManagerList() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerList
            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenManagerList", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        ''' <summary>
        ''' Passes the case number through to the parent unchanged.
        ''' </summary>
        Public Sub OpenKadArbitrCase(caseNumber As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenKadArbitrCase
            Parent.OpenKadArbitr(caseNumber)
        End Sub

        ''' <summary>
        ''' Searches contacts by name with a limit argument of 10. Titles here use ContactFullName,
        ''' not the short name that GetContactFromRowColumn prefers. No matches gives an empty JSON
        ''' array.
        ''' </summary>
        Public Function FindDeclarantsByName(text As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindDeclarantsByName

            Dim result As ContactDS = BO.ContactBO.FindContactByName(text, 10)

            Dim itemsList As New List(Of Object)

            For Each contact As ContactDS.ContactRow In result.Contact
                itemsList.Add(New ManProcContact With {
                    .ContactId = contact.contact_id,
                    .Title = contact.ContactFullName
                })
            Next

            Return JsonConvert.SerializeObject(itemsList)
        End Function

        ''' <summary>
        ''' Filters by the Court contact type, the same call FindCourtsByName makes, so both return
        ''' the same list for the same text.
        ''' </summary>
        Public Function FindJudgesByName(text As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindJudgesByName
            Dim result As ContactDS = BO.ContactBO.FindContactByNameAndType(text, DBCommon.GetGuid(DBCommon.ContactType.Court), 10)

            Dim itemsList As New List(Of Object)

            For Each contact As ContactDS.ContactRow In result.Contact
                itemsList.Add(New ManProcContact With {
                    .ContactId = contact.contact_id,
                    .Title = contact.ContactFullName
                })
            Next

            Return JsonConvert.SerializeObject(itemsList)
        End Function

        Public Function FindCourtsByName(text As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindCourtsByName
            Dim result As ContactDS = BO.ContactBO.FindContactByNameAndType(text, DBCommon.GetGuid(DBCommon.ContactType.Court), 10)

            Dim itemsList As New List(Of Object)

            For Each contact As ContactDS.ContactRow In result.Contact
                itemsList.Add(New ManProcContact With {
                    .ContactId = contact.contact_id,
                    .Title = contact.ContactFullName
                })
            Next

            Return JsonConvert.SerializeObject(itemsList)
        End Function

        ''' <summary>
        ''' Reports readiness under the key "main", the same value GetTabName returns.
        ''' </summary>
        Public Sub TabReady() Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).TabReady
            Parent.SetTabReady("main")
        End Sub

        Public Function OpenProcedureContinueHistoryForm() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenProcedureContinueHistoryForm

            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenProcedureContinueHistoryForm", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        Public Function OpenProcedureStatusForm() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenProcedureStatusForm
            Dim formId As Guid = Guid.NewGuid
            Parent.OpenModalBackgroundForm(New BwFormArgs(formId, "OpenProcedureStatusForm", String.Empty, String.Empty))
            Return formId.ToString
        End Function

        ''' <summary>
        ''' TryCast yields Nothing when the parent is not a Form, and the warning is then shown with
        ''' no owner.
        ''' </summary>
        Public Sub ShowWarningError(message As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).ShowWarningError
            Alert.Warning(TryCast(Parent, Form), message)
        End Sub

    End Class

    ''' <summary>
    ''' Backs the publication tab: newspaper and Fedresurs details, the creditor registry close
    ''' date, and the EFRSB demand dialog.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class PublishInfoTabExternal
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab)

        Public Sub New(parent As Form, manproc As ManagerProcedureDS.ManagerProcedureRow, debtor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow)
            MyBase.New(parent, manproc, debtor, manager)
        End Sub

        ''' <summary>
        ''' TabReady in this class reports the key "publish", not this name.
        ''' </summary>
        Public Function GetTabName() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetTabName
            Return "publishInfo"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetContentForTab

            Dim isDebug As Boolean = False

            ' IsEnterprise passes through ToString and CBool, which gives back the same Boolean
            ' ("True" parses to True).
            Dim tab As New ManProcPublishInfoTab() With {
                .IsEnterprise = CBool(IsEnterprise.ToString),
                .IsDebug = isDebug,
                .ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id, Nothing)),
                .NewsPaper = GetContactFromRowColumn(ManProc, "newspaper_contact_id"),
                .NewsPaperPublishDate = GetShortDateString(ManProc, "publication_date"),
                .NewsPaperNumber = GetStringValue(ManProc, "newspaper_no"),
                .NewsPaperMessageNumber = GetStringValue(ManProc, "poster_no"),
                .FedresursPublishDate = GetShortDateString(ManProc, "fedresurs_date"),
                .FedresursMessageNumber = GetStringValue(ManProc, "fedresurs_number"),
                .CreditorRegistryCloseDate = GetShortDateString(ManProc, "registryclose_date"),
                .ManagerEmail = GetStringValue(ManProc, "manager_email")
            }

            ' The appeal court is set only for a Resolution whose court column is not null.
            ' Otherwise it keeps the model's default, unlike the main tab, which sets
            ' String.Empty.
            tab.BeginFoundation.FoundationType = CType(ManProc.beginFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            If ManProc.beginFoundation = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution AndAlso Not ManProc.Isbegin_foundation_courtNull Then
                tab.BeginFoundation.AppealCourt = ManProc.begin_foundation_court
            End If
            tab.BeginFoundation.DocDate = GetShortDateString(ManProc, "procedure_start")
            tab.BeginFoundation.ResoluteDate = GetShortDateString(ManProc, "proc_start_resolute")

            ' When no newspaper contact is stored on the procedure, the first contact found by the
            ' fixed INN is used. Its title is the lastname if present, otherwise the full name. If
            ' none is found, the newspaper stays empty.
            If tab.NewsPaper.ContactId = Guid.Empty Then
                Dim newsPapers As ContactDS = BO.ContactBO.ExistsByINN("7707120552", Nothing)

                If newsPapers.Contact.Count > 0 Then
                    tab.NewsPaper.ContactId = newsPapers.Contact(0).contact_id
                    tab.NewsPaper.Title = IIf(String.IsNullOrEmpty(newsPapers.Contact(0).lastname), newsPapers.Contact(0).ContactFullName, newsPapers.Contact(0).lastname)
                End If
            End If

            Return JsonConvert.SerializeObject(tab)
        End Function

        ''' <summary>
        ''' Passes Nothing as the owner, so the message is not tied to the parent form.
        ''' </summary>
        Public Sub ShowInfoMessage(message As String) Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).ShowInfoMessage
            Alert.Info(Nothing, message)
        End Sub

        Public Function OpenNewsPaperLookup() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenNewsPaperLookup
            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenNewsPaperLookup", String.Empty, String.Empty)

            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        Public Function OpenMassMediaForm() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenMassMediaForm
            Dim formId As Guid = Guid.NewGuid
            Dim formArgs As New BwFormArgs(formId, "OpenMassMediaForm", String.Empty, String.Empty)

            Parent.OpenModalBackgroundForm(formArgs)
            Return formId.ToString
        End Function

        Public Sub TabReady() Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).TabReady
            Parent.SetTabReady("publish")
        End Sub

        ''' <summary>
        ''' Loads the demand dataset for this procedure with message type 1S only on the first call
        ''' and caches it in EfrsbDemandDS. Later calls reuse that dataset, including rows added in
        ''' memory. Returns the first row, or Nothing when there is none.
        ''' </summary>
        Public Function GetEfrsbDemandRow() As EfrsbDemandDS.EfrsbDemandRow
            If EfrsbDemandDS Is Nothing Then
                EfrsbDemandDS = EfrsbDemandController.SelectRowByManProcIdAndMessageTypeFromDB(ManProc.manproc_id, 1S, DB.g_Connection, Nothing, Nothing)
            End If
            Return EfrsbDemandDS.EfrsbDemand.FirstOrDefault
        End Function

        Public Function OpenFormDataMessageEfrsb() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenFormDataMessageEfrsb
            ' Loading the row first also fills EfrsbDemandDS, which the insert branch below relies
            ' on. The controller builds the dialog input from the existing row, or a new model
            ' from ManProc when the row is Nothing.
            Dim existsRow As EfrsbDemandDS.EfrsbDemandRow = GetEfrsbDemandRow()
            Dim dtoDataEfrsbInput As DataAboutMessageEfrsbModel = DataAboutMessageEfrsbController.GetDataFromRowOrNew(existsRow, ManProc)

            Dim fedresursPostMessage As New Global.Approvals.EfrsbMessagePoster

            Dim formSetting As New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting

            ' DirectCast-style CType, so an owner that is not a ManagerProcedureForm throws
            ' InvalidCastException here.
            Dim formManProcForm As ManagerProcedureForm = CType(Parent.GetFormAsOwner(), ManagerProcedureForm)

            ' When the procedure form was opened from the Fedresurs message preparation form, the
            ' dialog's button for that message is hidden.
            If formManProcForm.ViewState.FormSettingFlags.HasFlag(ManagerProcedureForm.ProcedureOpenFlags.OpenFromFormFedresursMessagePrepare) Then
                formSetting.HideMessageOnEfrsbBtn = True
            End If

            'При dtNow > MaxSupportDate нужно скрыть кнопку "Найти по номеру сообщения"
            If WorkspaceState.MaxSupportDate < DateTime.Now Then
                formSetting.HideFindByMessageNumberBtn = True
            End If

            ' The dialog runs modally over the owner form. A Nothing result skips every write
            ' below, and the method then returns Nothing.
            Dim newDtoData As DataAboutMessageEfrsbModel =
                DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(
                    dtoDataEfrsbInput,
                    fedresursPostMessage,
                    formSetting,
                    Parent.GetFormAsOwner()
                )

            If newDtoData IsNot Nothing Then
                ' A new row is filled from the model before it gets its own Guid, and is then
                ' added to the cached dataset so SaveEfrsbDemand inserts it. An existing row is
                ' updated in place.
                If existsRow Is Nothing Then
                    existsRow = EfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(existsRow, newDtoData)
                    existsRow.id = Guid.NewGuid
                    EfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(existsRow)
                Else
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(existsRow, newDtoData)
                End If

                ' The order matters. The demand is saved first, then its values are copied into
                ' ManProc, then ManProc's EFRSB fields are written to the database, so the
                ' procedure row reflects the saved demand.
                SaveEfrsbDemand()

                EfrsbDemandController.UpdateManProcRowByEfrsbDemandRow(ManProc, existsRow)
                EfrsbDemandController.UpdateEfrsbDataInManProcRowInDB(ManProc, DB.g_Connection, Nothing)

                Return JsonConvert.SerializeObject(newDtoData)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes every pending change in the cached dataset. EfrsbDemandDS is Nothing until
        ''' GetEfrsbDemandRow has run.
        ''' </summary>
        Public Sub SaveEfrsbDemand()
            EfrsbDemandController.UpdateAll(EfrsbDemandDS, DB.g_Connection, Nothing)
        End Sub

        ''' <summary>
        ''' Builds the link text from the demand row when one exists, and otherwise from the
        ''' procedure row. Either way the first call loads and caches the demand dataset.
        ''' </summary>
        Public Function GetEfrsbDataLinkText() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetEfrsbDataLinkText
            Dim exitsRow As EfrsbDemandDS.EfrsbDemandRow = GetEfrsbDemandRow()
            If exitsRow Is Nothing Then
                Return DataAboutMessageEfrsbController.GetEfrsbDataLinkText(ManProc)
            End If

            Return DataAboutMessageEfrsbController.GetEfrsbDataLinkText(exitsRow)
        End Function

    End Class
End Namespace
