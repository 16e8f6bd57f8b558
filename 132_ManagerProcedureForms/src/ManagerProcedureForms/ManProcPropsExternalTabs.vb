' Backs two tabs of a manager-procedure properties form with COM-visible objects that read the
' procedure, debtor and manager rows given at construction, fill tab models and return them as
' JSON strings. ManagerProcedureTabBase holds those rows and the owning form, and it supplies
' lenient readers that turn missing, null or sentinel column values into empty strings, False or
' an empty contact. MainTabExternal fills the general tab and answers contact searches.
' PublishInfoTabExternal fills publication data and edits the stored EFRSB message record. Actions
' that need another window create a new Guid, pass it with an action name to the parent form and
' return that id to the caller.
Imports System.Runtime.InteropServices
Imports GARTARO.AutomationEFRSB
Imports GARTARO.AutomationEFRSB.Forms
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Shared base for the tab objects. It keeps the rows read-only for the lifetime of the tab, so
    ''' every GetContentForTab call reads whatever values those rows hold at that moment.
    ''' </summary>
    Public MustInherit Class ManagerProcedureTabBase
        ''' <summary>
        ''' Stored as a Form and cast back to IManagerProcedureForm on each use. The owner must
        ''' therefore be both, or one of the CType casts throws InvalidCastException.
        ''' </summary>
        Private ReadOnly _parent As Form
        Private ReadOnly _ManProc As ManagerProcedureDS.ManagerProcedureRow
        Private ReadOnly _Debtor As DeptorDS.DeptorRow
        Private ReadOnly _Manager As ManagerDS.ManagerRow
        ''' <summary>
        ''' The only mutable field. PublishInfoTabExternal fills it lazily on first access and then
        ''' reuses it for later reads and saves.
        ''' </summary>
        Private _EfrsbDemandDS As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS

        Protected ReadOnly Property ManProc As ManagerProcedureDS.ManagerProcedureRow
            Get
                Return _ManProc
            End Get
        End Property

        Protected ReadOnly Property Debtor As DeptorDS.DeptorRow
            Get
                Return _Debtor
            End Get
        End Property

        Protected ReadOnly Property Manager As ManagerDS.ManagerRow
            Get
                Return _Manager
            End Get
        End Property

        Protected ReadOnly Property Parent As IManagerProcedureForm
            Get
                ' A cast, not a stored reference of the interface type; it succeeds only because
                ' the constructor requires the same object to be a Form.
                Return CType(_parent, IManagerProcedureForm)
            End Get
        End Property

        Protected Property EfrsbDemandDS As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS
            Get
                Return _EfrsbDemandDS
            End Get
            Set(value As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS)
                _EfrsbDemandDS = value
            End Set
        End Property

        Protected ReadOnly Property IsProPlus As Boolean
            Get
                ' Read from the global flag on every access, so a change to that flag shows up in
                ' the next content build.
                Return OBVEVO.Common.Common.g_IsProPlus
            End Get
        End Property

        Public Sub New(form As IManagerProcedureForm, procedureRow As ManagerProcedureDS.ManagerProcedureRow, debtorRow As DeptorDS.DeptorRow, managerRow As ManagerDS.ManagerRow)
            ' Throws here if the object implementing IManagerProcedureForm is not a Form.
            _parent = CType(form, Form)
            _ManProc = procedureRow
            _Debtor = debtorRow
            _Manager = managerRow
        End Sub

#Region "Protected Methods"

        'Проверяем, что в DataRow есть колонка с именем columnName, и ее значение не null и не default
        Protected Function ContactFromRowField(row As DataRow, columnName As String) As ManProcContact
            ' Every exit returns this object, so callers never receive Nothing; an unresolved
            ' contact is a ManProcContact whose fields keep their defaults.
            Dim _answ As New ManProcContact
            If row Is Nothing Then Return _answ
            Dim k As Guid
            Dim obj As Object
            Try
                ' DataRow.IsNull throws for an unknown column, and CType throws for a non-Guid
                ' value. The Catch below swallows both, so control falls into the second Try,
                ' which fails the same way and returns the empty answer.
                If Not row.IsNull(columnName) Then
                    obj = row(columnName)
                    k = CType(obj, Guid)
                    If k = Guid.Empty Then
                        Return _answ        'пустой id - пустой ответ
                    End If
                Else
                    Return _answ        'пустое значение - пустой ответ
                End If
            Catch ex As Exception
                'в dataRow нет такой колонки или ее значение некорректно - пустой ответ
            End Try
            'здесь значение есть, пробуем его использовать
            Try
                ' The value is read again because the first Try may have been left through the
                ' Catch. For example, a valid, non-empty Guid reaches this point with k already
                ' set, and this re-read sets it to the same value.
                obj = row(columnName)
                k = CType(obj, Guid)
                ' If no contact has this id, FirstOrDefault yields Nothing and the next line
                ' throws. The exception is caught before anything is assigned, so the result stays
                ' empty.
                Dim contactRow = ContactBO.GetById(k, Nothing, Nothing).Contact.FirstOrDefault()
                _answ.ContactId = contactRow.contact_id
                ' The short name wins when present, so a contact with shortname "X" and full name
                ' "X Full" gets the title "X". IIf evaluates both arguments before choosing.
                _answ.Title = CStr(IIf(String.IsNullOrEmpty(contactRow.shortname), contactRow.ContactFullName, contactRow.shortname))
            Catch ex As Exception
                'что-то пошло не так - пустой ответ
            End Try
            Return _answ
        End Function

        'если у нас уже есть contactId - то просто достаем Contact по нему
        Protected Function ContactById(contactId As Guid) As ManProcContact
            Dim _answ As New ManProcContact
            ' Guid.Empty is the only value that short-circuits here; a Guid is a value type.
            If IsNothing(contactId) OrElse contactId = Guid.Empty Then Return _answ
            Try
                ' The lookup and title rule match ContactFromRowField, so both paths produce
                ' titles in the same way.
                Dim contactRow = ContactBO.GetById(contactId, Nothing, Nothing).Contact.FirstOrDefault()
                _answ.ContactId = contactRow.contact_id
                _answ.Title = CStr(IIf(String.IsNullOrEmpty(contactRow.shortname), contactRow.ContactFullName, contactRow.shortname))
            Catch ex As Exception
                'что-то пошло не так - пустой ответ
            End Try
            Return _answ
        End Function

        'Проверяем, что в DataRow есть колонка с именем columnName, и ее значение не null и не default
        Protected Function DateStringFromRow(row As DataRow, columnName As String) As String
            If row Is Nothing Then Return String.Empty
            Try
                ' Util.MinDate serves as the stored "not set" value. This comparison is late-bound
                ' on the Object cell, and any failure, such as a missing column or a non-date
                ' value, falls into the empty Catch.
                If Not row.IsNull(columnName) AndAlso row(columnName) <> Util.MinDate Then
                    ' ToShortDateString follows the current culture, so the JSON text depends on
                    ' the machine's regional settings.
                    Return row(columnName).ToShortDateString
                End If
            Catch ex As Exception
            End Try
            Return String.Empty
        End Function

        'Проверяем, что в DataRow есть колонка с именем columnName, и ее значение не null и не default
        Protected Function TimeStringFromRow(row As DataRow, columnName As String) As String
            If row Is Nothing Then Return String.Empty
            Try
                If Not row.IsNull(columnName) AndAlso row(columnName) <> Util.MinDate Then
                    ' Uses a 24-hour format, so a session at 2:30 PM gives "14:30". The main tab
                    ' reads the date and the time from the same next_session_date column.
                    Return Format(row(columnName), "HH:mm")
                End If
            Catch ex As Exception
            End Try
            Return String.Empty
        End Function

        'Проверяем, что значение колонки с именем columnName не null
        Protected Function StringFromRow(row As DataRow, columnName As String) As String
            If row Is Nothing Then Return String.Empty
            ' Unlike the date readers, this has no Try. A column name the row lacks throws from
            ' IsNull straight to the caller.
            If Not row.IsNull(columnName) Then
                ' CStr converts non-string values as well; for example, a numeric newspaper_no of
                ' 15 becomes "15".
                Return CStr(row(columnName))
            Else
                Return String.Empty
            End If
        End Function

        'Проверяем, что имя колонки задано и значение колонки с именем columnName не null
        Protected Function BoolFromRow(row As DataRow, columnName As String) As Boolean
            ' A null row or a blank column name counts as False instead of raising an error.
            If row Is Nothing OrElse columnName Is Nothing OrElse columnName = String.Empty Then Return False
            If row.IsNull(columnName) Then Return False
            ' CBool throws if the stored value cannot be converted to Boolean.
            Return CBool(row(columnName))
        End Function

        'Собираем ФИО из колонок lastname, firstname и middlename
        Protected Function FullNameFromRow(row As DataRow) As String
            ' Requires the lastname, firstname and middlename columns to exist; only null values
            ' are skipped.
            If row Is Nothing Then Return String.Empty
            Dim ans As String = String.Empty
            If Not row.IsNull("lastname") Then ans &= CStr(row.Item("lastname"))
            If Not row.IsNull("firstname") Then
                ' A separator is added only after non-empty text, so lastname "Ivanov" with a null
                ' firstname and middlename "Petrovich" gives "Ivanov Petrovich", with no double or
                ' leading space.
                If Not String.IsNullOrEmpty(ans) Then ans &= " "
                ans &= CStr(row.Item("firstname"))
            End If
            If Not row.IsNull("middlename") Then
                If Not String.IsNullOrEmpty(ans) Then ans &= " "
                ans &= CStr(row.Item("middlename"))
            End If
            Return ans
        End Function
#End Region

    End Class

    ''' <summary>
    ''' COM visibility exposes the public methods to callers outside .NET; data crosses that
    ''' boundary only as strings.
    ''' </summary>
    <ComVisible(True)>
    Public Class MainTabExternal
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab)

        Public Sub New(form As Form, procedureRow As ManagerProcedureDS.ManagerProcedureRow, debtorRow As DeptorDS.DeptorRow, managerRow As ManagerDS.ManagerRow)
            ' The reverse cast of the base constructor, so the form argument must implement
            ' IManagerProcedureForm.
            MyBase.New(CType(form, IManagerProcedureForm), procedureRow, debtorRow, managerRow)
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetTabName
            ' Key that identifies this tab; TabReady reports the same "main" key to the parent.
            Return "main"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetContentForTab

            ' Stays False here, so IsDebug is always false in the produced JSON.
            Dim debug As Boolean = False

            Dim obj As New ManProcGeneralTab With {
                .IsEnterprise = IsProPlus,
                .IsDebug = debug,
                .CourtCaseNumber = StringFromRow(ManProc, "verdict_def_id"),
                .DeclarationDate = DateStringFromRow(ManProc, "declaration_date"),
                .Court = ContactFromRowField(ManProc, "contact_id"),
                .CourtMeetingDate = DateStringFromRow(ManProc, "next_session_date"),
                .CourtMeetingTime = TimeStringFromRow(ManProc, "next_session_date"),
                .FinishDate = DateStringFromRow(ManProc, "procedure_finish"),
                .ContinueDate = DateStringFromRow(ManProc, "procedure_continue"),
                .ProcedureStatus = CType(ManProc.procedure_status, OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus)
            }
            obj.Debtor.Title = Debtor.fullname
            obj.Debtor.ShortTitle = StringFromRow(ManProc, "d_name")
            obj.Manager.Title = FullNameFromRow(Manager)
            obj.Manager.ContactId = Manager.manager_id
            obj.Manager.IsIOManager = ManProc.is_iomanager
            obj.ProcedureType.Title = StringFromRow(ManProc, "p_readablename")
            ' The short name is looked up again from procedure_id, while Title comes from the
            ' p_readablename column of the row.
            obj.ProcedureType.ShortTitle = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id, Nothing))
            obj.ProcedureType.TypeId = ManProc.procedure_id


            ' Uses And, not AndAlso; both null checks are cheap, and the declarant counts as the
            ' debtor only when both id and name are null.
            If ManProc.Isdeclarant_idNull And ManProc.Isdeclarant_nameNull Then
                obj.Declarant.ContactType = "Должник"
            Else
                obj.Declarant.ContactType = "Другой"
                ' A declarant may have a name with no id, for example text entered without linking
                ' a contact. ContactId then keeps its default.
                If Not ManProc.Isdeclarant_idNull Then
                    obj.Declarant.ContactId = ManProc.declarant_id
                End If
                obj.Declarant.Title = StringFromRow(ManProc, "declarant_name")

            End If
            obj.Judge.Title = StringFromRow(ManProc, "judge_name")


            ' The AppealCourt rule in the three foundation blocks below is the same: the court is
            ' copied only for Resolution and blanked otherwise, so stale court text is never sent
            ' for other document types.
            obj.BeginFoundation.FoundationType = CType(ManProc.beginFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            obj.BeginFoundation.DocDate = DateStringFromRow(ManProc, "procedure_start")
            obj.BeginFoundation.ResoluteDate = DateStringFromRow(ManProc, "proc_start_resolute")
            If obj.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                ' This typed accessor is not guarded by a null check, unlike the publish tab's
                ' version of the same field.
                obj.BeginFoundation.AppealCourt = ManProc.begin_foundation_court
            Else
                obj.BeginFoundation.AppealCourt = String.Empty
            End If

            obj.ManagerAssingFoundation.FoundationType = CType(ManProc.appointFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            obj.ManagerAssingFoundation.DocDate = DateStringFromRow(ManProc, "assigned_manager_date")
            obj.ManagerAssingFoundation.ResoluteDate = DateStringFromRow(ManProc, "assigned_manager_resolute")
            If obj.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                obj.ManagerAssingFoundation.AppealCourt = ManProc.appoint_foundation_court
            Else
                obj.ManagerAssingFoundation.AppealCourt = String.Empty
            End If

            obj.DeceasedFoundation.FoundationType = CType(ManProc.deceased_foundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            obj.DeceasedFoundation.DocDate = DateStringFromRow(ManProc, "deceased_foundation_date")
            obj.DeceasedFoundation.ResoluteDate = DateStringFromRow(ManProc, "deceased_resolution_date")
            If obj.DeceasedFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution Then
                obj.DeceasedFoundation.AppealCourt = ManProc.deceased_foundation_court
            Else
                obj.DeceasedFoundation.AppealCourt = String.Empty
            End If

            ' Newtonsoft serializes the model with its public property names as JSON keys, which
            ' is the shape the tab content receives.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(obj)
        End Function

        Public Function OpenDebtorProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenDebtorProps
            ' The fresh id is both put into the form arguments and returned, so the caller can
            ' match later results from the parent to this request.
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenDebtorProps", String.Empty, String.Empty)
            ' The action name string is what tells the parent which form to open; the two empty
            ' strings are passed through unchanged.
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Function OpenManagerProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerProps
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenManagerProps", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Function OpenManagerList() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerList
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenManagerList", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Sub OpenKadArbitrCase(caseNumber As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenKadArbitrCase
            ' The case number is forwarded unchecked; an empty string still reaches the parent.
            Parent.OpenKadArbitr(caseNumber)
        End Sub

        Public Function FindDeclarantsByName(name As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindDeclarantsByName
            ' The result list serializes as a JSON array of contacts with ContactId and Title.
            ' Full names are used here, not the shortname rule of ContactById.
            Dim ds = ContactBO.FindContactByName(name, 10)
            Dim ans As New List(Of Object)
            For Each r In ds.Contact
                ans.Add(New ManProcContact() With {
                        .ContactId = r.contact_id,
                        .Title = r.ContactFullName
                        })
            Next
            Return Newtonsoft.Json.JsonConvert.SerializeObject(ans)
        End Function

        Public Function FindJudgesByName(name As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindJudgesByName
            ' Queries with the Court contact type and the same count of 10, exactly like
            ' FindCourtsByName below.
            Dim ds = ContactBO.FindContactByNameAndType(name, DBCommon.GetGuid(DBCommon.ContactType.Court), 10)
            Dim ans As New List(Of Object)
            For Each r In ds.Contact
                ans.Add(New ManProcContact() With {
                        .ContactId = r.contact_id,
                        .Title = r.ContactFullName
                        })
            Next
            Return Newtonsoft.Json.JsonConvert.SerializeObject(ans)
        End Function

        Public Function FindCourtsByName(name As String) As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).FindCourtsByName
            Dim ds = ContactBO.FindContactByNameAndType(name, DBCommon.GetGuid(DBCommon.ContactType.Court), 10)
            Dim ans As New List(Of Object)
            For Each r In ds.Contact
                ans.Add(New ManProcContact() With {
                        .ContactId = r.contact_id,
                        .Title = r.ContactFullName
                        })
            Next
            Return Newtonsoft.Json.JsonConvert.SerializeObject(ans)
        End Function

        Public Sub TabReady() Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).TabReady
            ' Reports readiness to the parent under the same key that GetTabName returns.
            Parent.SetTabReady("main")
        End Sub

        Public Function OpenProcedureContinueHistoryForm() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenProcedureContinueHistoryForm
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenProcedureContinueHistoryForm", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Function OpenProcedureStatusForm() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenProcedureStatusForm
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenProcedureStatusForm", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Sub ShowWarningError(message As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).ShowWarningError
            ' TryCast yields Nothing if the parent is not a Form, in which case the warning is
            ' shown with no owner.
            Alert.Warning(TryCast(Parent, Form), message)
            Return
        End Sub


    End Class

    <ComVisible(True)>
    Public Class PublishInfoTabExternal
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab)

        Public Sub New(form As Form, procedureRow As ManagerProcedureDS.ManagerProcedureRow, debtorRow As DeptorDS.DeptorRow, managerRow As ManagerDS.ManagerRow)
            MyBase.New(CType(form, IManagerProcedureForm), procedureRow, debtorRow, managerRow)
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetTabName
            Return "publishInfo"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetContentForTab

            Dim debug As Boolean = False

            ' IsProPlus is passed through its string form ("True"/"False") and converted back to
            ' Boolean.
            Dim obj As New ManProcPublishInfoTab With {.IsEnterprise = CType(IsProPlus.ToString, Boolean),
                                                       .IsDebug = debug,
                                                       .ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id, Nothing)),
                                                       .NewsPaper = ContactFromRowField(ManProc, "newspaper_contact_id"),
                                                       .NewsPaperPublishDate = DateStringFromRow(ManProc, "publication_date"),
                                                       .NewsPaperNumber = StringFromRow(ManProc, "newspaper_no"),
                                                       .NewsPaperMessageNumber = StringFromRow(ManProc, "poster_no"),
                                                       .FedresursPublishDate = DateStringFromRow(ManProc, "fedresurs_date"),
                                                       .FedresursMessageNumber = StringFromRow(ManProc, "fedresurs_number"),
                                                       .CreditorRegistryCloseDate = DateStringFromRow(ManProc, "registryclose_date"),
                                                       .ManagerEmail = StringFromRow(ManProc, "manager_email")}
            obj.BeginFoundation.FoundationType = CType(ManProc.beginFoundation, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)
            ' Only foundation code 2 with a non-null court copies the court; otherwise AppealCourt
            ' is left as the model initialises it, unlike the main tab, which sets it to an empty
            ' string.
            If ManProc.beginFoundation = 2 AndAlso Not ManProc.Isbegin_foundation_courtNull Then
                obj.BeginFoundation.AppealCourt = ManProc.begin_foundation_court
            End If
            obj.BeginFoundation.DocDate = DateStringFromRow(ManProc, "procedure_start")
            obj.BeginFoundation.ResoluteDate = DateStringFromRow(ManProc, "proc_start_resolute")
            'Редакция
            If obj.NewsPaper.ContactId = Guid.Empty Then
                ' When no newspaper is stored, the first contact matching this fixed INN is
                ' offered instead. The default goes only into the JSON; ManProc is not changed.
                Dim listOfContact = ContactBO.ExistsByINN("7707120552", Guid.Empty)
                'если нет указанной редакции, то...
                If listOfContact.Contact.Count > 0 Then
                    obj.NewsPaper.ContactId = listOfContact.Contact.Item(0).contact_id
                    ' Unlike the contact readers in the base class, this fallback titles the
                    ' contact by lastname when present, not by shortname.
                    obj.NewsPaper.Title = CStr(IIf(String.IsNullOrEmpty(listOfContact.Contact.Item(0).lastname), listOfContact.Contact.Item(0).ContactFullName, listOfContact.Contact.Item(0).lastname))
                End If
            End If

            Return Newtonsoft.Json.JsonConvert.SerializeObject(obj)
        End Function

        Public Sub ShowInfoMessage(message As String) Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).ShowInfoMessage
            ' No owner window is passed, unlike ShowWarningError on the main tab.
            Alert.Info(Nothing, message)
            Return
        End Sub

        Public Function OpenNewsPaperLookup() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenNewsPaperLookup
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenNewsPaperLookup", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Function OpenMassMediaForm() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenMassMediaForm
            Dim formId = Guid.NewGuid()
            Dim args = New Model.BwFormArgs(formId, "OpenMassMediaForm", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return formId.ToString()
        End Function

        Public Sub TabReady() Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).TabReady
            ' The parent receives "publish" as this tab's ready key.
            Parent.SetTabReady("publish")
        End Sub

        Public Function GetEfrsbDemandRow() As GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS.EfrsbDemandRow
            ' The first call loads the stored record for message type 1 of this procedure; later
            ' calls reuse the cached dataset, so rows added in memory are seen without another
            ' database read.
            If EfrsbDemandDS Is Nothing Then
                EfrsbDemandDS = Controllers.EfrsbDemandController.SelectRowByManProcIdAndMessageTypeFromDB(ManProc.manproc_id, 1S, DB.g_Connection, Nothing, Nothing)
            End If

            ' Returns Nothing when the procedure has no stored record yet;
            ' OpenFormDataMessageEfrsb treats that as the signal to create one.
            Return EfrsbDemandDS.EfrsbDemand.FirstOrDefault
        End Function

        Public Function OpenFormDataMessageEfrsb() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenFormDataMessageEfrsb
            ' This call must come first, because it fills EfrsbDemandDS, which the new-row branch
            ' below adds to.
            Dim efrsbDemandRow = GetEfrsbDemandRow()
            Dim data = Controllers.DataAboutMessageEfrsbController.GetDataFromRowOrNew(efrsbDemandRow, ManProc)
            Dim postMessage As New Approvals.EfrsbMessagePoster
            Dim settingForm As New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting
            ' DirectCast requires the owner to be a ManagerProcedureForm and throws otherwise.
            ' When the procedure form was opened from the Fedresurs message preparation flow, the
            ' publish button is hidden.
            If DirectCast(Parent.GetFormAsOwner(), ManagerProcedureForm)._mode.FormSettingFlags.HasFlag(ManagerProcedureForm.FormOpenFlags.OpenFromFormFedresursMessagePrepare) Then
                settingForm.HideMessageOnEfrsbBtn = True
            End If

            ' Once the support date has passed, searching by message number is not offered.
            If WorkspaceState.MaxSupportDate < Date.Now Then
                settingForm.HideFindByMessageNumberBtn = True
            End If

            Dim resultForm = Controllers.DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(data, postMessage, settingForm, Parent.GetFormAsOwner())
            ' A Nothing result means the dialog produced no data; nothing is written, and Nothing
            ' goes back to the caller.
            If resultForm Is Nothing Then
                Return Nothing
            End If

            Dim needCreateRow = efrsbDemandRow Is Nothing
            If needCreateRow Then
                ' The new row is created from the cached table, filled, given a fresh Guid key and
                ' then added, so the row already holds its data when it enters the table.
                efrsbDemandRow = EfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow
                Controllers.DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(efrsbDemandRow, resultForm)
                efrsbDemandRow.id = Guid.NewGuid()
                EfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(efrsbDemandRow)
            Else
                Controllers.DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(efrsbDemandRow, resultForm)
            End If
            ' Saving comes before the sync so the demand record is persisted even if updating the
            ' procedure row fails afterwards.
            Me.SaveEfrsbDemand()
            'Синхронизация сведений о сообщении с табом "Сведения об ЕФРСБ" в карточки ПУ
            Controllers.EfrsbDemandController.UpdateManProcRowByEfrsbDemandRow(ManProc, efrsbDemandRow)
            Controllers.EfrsbDemandController.UpdateEfrsbDataInManProcRowInDB(ManProc, DB.g_Connection, Nothing)
            Return Newtonsoft.Json.JsonConvert.SerializeObject(resultForm)
        End Function

        Public Sub SaveEfrsbDemand()
            ' Writes all pending changes in the cached dataset through the global connection, with
            ' no transaction argument, and relies on GetEfrsbDemandRow having loaded the dataset.
            Controllers.EfrsbDemandController.UpdateAll(EfrsbDemandDS, DB.g_Connection, Nothing)
        End Sub

        Public Function GetEfrsbDataLinkText() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).GetEfrsbDataLinkText
            Dim efrsbDemandRow = GetEfrsbDemandRow()
            ' With no stored record, the link text is built from the procedure row instead, so the
            ' tab always gets some text.
            If efrsbDemandRow Is Nothing Then Return Controllers.DataAboutMessageEfrsbController.GetEfrsbDataLinkText(ManProc)
            Return Controllers.DataAboutMessageEfrsbController.GetEfrsbDataLinkText(efrsbDemandRow)
        End Function

    End Class

End Namespace
