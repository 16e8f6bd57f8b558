' Builds the recipient and search-settings data that the manager procedure forms serialize to
' JSON, and decides whether a recipient can be chosen for a given document. An instance is bound
' to one manager procedure: the constructor loads its row, and GetRecipientsJson combines fixed
' recipients (court, debtor, declarant, SRO, Rosreestr, tax service), debtor details and creditors
' from the registry into one model. Each source is read in its own Try block, so a failing lookup
' only drops its own entry. The shared helpers build single court or debtor models, read addresses
' from data rows and format selection captions without needing an instance.
Imports log4net
Imports OBVEVO.RecipientsSerialization

Namespace ManagerProcedureForms
Public Class RecipientsBuilder
    ''' <summary>
    ''' Backing field for DocWithoutDebtor. It stays Nothing until the property is first read.
    ''' </summary>
    Private Shared _docWithoutDebtor As Dictionary(Of Guid, IEnumerable(Of Guid))
    ''' <summary>
    ''' Caption returned by DescribeRecipients when there is nothing to count.
    ''' </summary>
    Private Const SelectPrompt As String = "Выбрать…"
    Private ReadOnly _managerProcedureId As Guid
    Private ReadOnly _managerProcedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RecipientsBuilder))
    ''' <summary>
    ''' Three word forms passed together with a count to StringUtils.GetNumEnding. SelectedWordForms
    ''' below is passed the same way.
    ''' </summary>
    Private Shared ReadOnly RecipientWordForms As String() = New String() {"получатель", "получателя", "получателей"}
    Private Shared ReadOnly SelectedWordForms As String() = New String() {"Выбран", "Выбрано", "Выбрано"}

    ''' <summary>
    ''' Document IDs for which IsRecipientSelectable returns False and GetSelectionText sets both of
    ''' its flags to True.
    ''' </summary>
    Public Shared ReadOnly SpecialDocumentIds As IEnumerable(Of Guid) = New Guid() {New Guid("000001b4-0000-0000-0000-000000000000"), New Guid("000001b3-0000-0000-0000-000000000000"), New Guid("00000032-0000-0000-0000-000000000000"), New Guid("000001cd-0000-0000-0000-000000000000")}

    ''' <summary>
    ''' Procedure types for which IsRecipientSelectable always returns False, whatever the document
    ''' is.
    ''' </summary>
    Public Shared ReadOnly ManagerProcedureTypeIds As IEnumerable(Of Guid) = New Guid() {OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew),
                   OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
                   OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagementNew),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.Observation),
                   OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedings),
                    OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagement)}

    ''' <summary>
    ''' Builds the map on first read and returns that same cached dictionary on every later read.
    ''' </summary>
    Public Shared ReadOnly Property DocWithoutDebtor As Dictionary(Of Guid, IEnumerable(Of Guid))
        Get
            If _docWithoutDebtor Is Nothing Then
                _docWithoutDebtor = CreateDocWithoutDebtor()
            End If

            Return _docWithoutDebtor
        End Get
    End Property

    ''' <summary>
    ''' The procedure is expected to exist. The first row of the lookup is taken, so an empty result
    ''' fails here and no builder is created.
    ''' </summary>
    Public Sub New(managerProcedureId As Guid)
        Me._managerProcedureId = managerProcedureId
        _managerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure(0)
    End Sub

    ''' <summary>
    ''' Maps a procedure type ID to the document IDs that IsRecipientSelectable blocks for that
    ''' type. Both keys point to the same single document.
    ''' </summary>
    Private Shared Function CreateDocWithoutDebtor() As Dictionary(Of Guid, IEnumerable(Of Guid))
        Dim res As New Dictionary(Of Guid, IEnumerable(Of Guid))
        res.Add(New Guid("00000004-0000-0000-0000-000000000000"), New Guid() {New Guid("00002888-0000-0000-0000-000000000000")})
        res.Add(New Guid("00000008-0000-0000-0000-000000000000"), New Guid() {New Guid("00002888-0000-0000-0000-000000000000")})
        Return res
    End Function

    ''' <summary>
    ''' Turns any problem with the cell into an empty string. A missing column throws and DBNull
    ''' fails in CStr, and both cases land in the Catch, so callers can pass column names a row may
    ''' not have.
    ''' </summary>
    Private Shared Function GetFieldValue(row As DataRow, columnName As String) As String
        Try
            If IsNothing(row(columnName)) Then
                Return String.Empty
            End If
            Return CStr(row(columnName))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Settings are always serialized, even on failure. If only the license lookup fails, the token
    ''' stays empty and SearchAvailable is False while the rest is filled in. Any other exception
    ''' produces a model with everything disabled except the version.
    ''' </summary>
    Public Function GetSearchSettingsJson() As String
        Try
            Dim token = String.Empty
            Dim searchAvailable = True
            Try
                token = LicenseManager2.CurrentLicense.license_id
            Catch licenseEx As Exception
                searchAvailable = False
            End Try

            Dim searchUrl = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}"
            ' Support counts as active up to and including the moment MaxSupportDate is reached.
            Dim supportIsActive As Boolean = WorkspaceState.MaxSupportDate >= Date.Now
            Dim jsonModel = New OBVEVO.Domain.Search.SearchSettings() With {
                .Token = token,
                .SearchUrl = searchUrl,
                .SupportIsActive = supportIsActive,
                .SearchAvailable = searchAvailable,
                .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
            }
            Return Newtonsoft.Json.JsonConvert.SerializeObject(jsonModel)
        Catch ex As Exception
            Dim js As New OBVEVO.Domain.Search.SearchSettings() With {
                .Token = String.Empty,
                .SearchUrl = String.Empty,
                .SupportIsActive = False,
                .SearchAvailable = False,
                .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
            }
            Return Newtonsoft.Json.JsonConvert.SerializeObject(js)
        End Try
    End Function

    ''' <summary>
    ''' Produces the full recipients payload. If any part of the initializer throws, including the
    ''' procedure-type name, the error is logged and an empty RecipientsContentModel is serialized
    ''' in its place.
    ''' </summary>
    Public Function GetRecipientsJson() As String
        Try
            Dim jsonModel = New RecipientsContentModel With {
                .AllTypesResponse = GetAllTypes(),
                .DebtorInfo = GetDebtorInfo(),
                .AllCreditorResponse = GetAllCreditors(),
                .ProcType = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(_managerProcedure.procedure_id, Nothing))
        }
            Return Newtonsoft.Json.JsonConvert.SerializeObject(jsonModel)
        Catch ex As Exception
            Log.Error("Произошла ошибка при получении данных для получателей", ex)
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New RecipientsContentModel())
        End Try
    End Function

    ''' <summary>
    ''' Loads the procedure again by its ID to get the debtor. It does not read the row cached in
    ''' the constructor.
    ''' </summary>
    Private Function GetDebtorInfo() As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
        Return OBVEVO.Data.BO.DeptorBO.GetDebtorInfo(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0).deptor_id)
    End Function

    ''' <summary>
    ''' Returns the actual address (columns ending in 2) when it is not empty, and the legal address
    ''' otherwise. Creditor registry rows name their columns with a leading underscore, which
    ''' prefixedColumns selects. If building an address throws, both strings keep whatever they held
    ''' before, so the method may return empty.
    ''' </summary>
    Private Function GetAddress(row As DataRow, Optional prefixedColumns As Boolean = False) As String
        Dim actualAddress As String = String.Empty
        Dim legalAddress As String = String.Empty
        Try
            If prefixedColumns Then
                actualAddress = OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "_post_index2"), GetFieldValue(row, "_region2"), GetFieldValue(row, "_city2"), GetFieldValue(row, "_a_address2"))
                legalAddress = OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "_post_index"), GetFieldValue(row, "_region"), GetFieldValue(row, "_city"), GetFieldValue(row, "_a_address"))
            Else
                actualAddress = OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "post_index2"), GetFieldValue(row, "region2"), GetFieldValue(row, "city2"), GetFieldValue(row, "a_address2"))
                legalAddress = OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "post_index"), GetFieldValue(row, "region"), GetFieldValue(row, "city"), GetFieldValue(row, "a_address"))
            End If
        Catch ex As Exception
            Log.Error("Произошла ошибка при получени адреса в Получателях", ex)
        End Try

        If String.IsNullOrEmpty(actualAddress) Then
            Return legalAddress
        Else
            Return actualAddress
        End If
    End Function

    ''' <summary>
    ''' The order of these calls fixes the order of the list: court, debtor, declarant, SRO,
    ''' Rosreestr, then tax service. An entry whose lookup fails or returns nothing is left out, and
    ''' the rest stay in order.
    ''' </summary>
    Private Function GetAllTypes() As List(Of DefaultRecipientsModel)
        Dim jsonRepsonse = New List(Of DefaultRecipientsModel)
        Me.AddCourt(jsonRepsonse)
        Me.AddDebtor(jsonRepsonse, _managerProcedure.deptor_id)
        Me.AddDeclarant(jsonRepsonse, _managerProcedure)
        Me.AddSro(jsonRepsonse, _managerProcedure.manager_id)
        Me.AddRosreestr(jsonRepsonse)
        Me.AddTaxService(jsonRepsonse)
        Return jsonRepsonse
    End Function

    ''' <summary>
    ''' Adds the court. Its ContactId comes from the court's contact row. Any error is logged with
    ''' its message only and does not stop the other Add calls.
    ''' </summary>
    Private Sub AddCourt(ByRef recipients As List(Of DefaultRecipientsModel))
        Try
            Dim court = OBVEVO.Data.BO.ManagerProcedureBO.GetCourt(Me._managerProcedureId)
            If Not IsNothing(court) Then

                recipients.Add(New DefaultRecipientsModel With {
                                   .Title = court.lastname,
                                   .Address = GetContactAddress(court),
                                   .RecipientType = "recipient",
                                   .Value = "Суд",
                                    .ContactId = court.contact_id.ToString
                               })
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The debtor entry carries Guid.Empty as its ContactId instead of a contact ID. Its address
    ''' uses the same actual-then-legal fallback as contacts.
    ''' </summary>
    Private Sub AddDebtor(ByRef recipients As List(Of DefaultRecipientsModel), debtorId As Guid)
        Try

            Dim debtor As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.GetById(debtorId).Deptor(0)
            If Not IsNothing(debtor) Then
                recipients.Add(New DefaultRecipientsModel With {
                                   .Title = debtor.name,
                                   .Address = GetContactAddress(debtor),
                                   .RecipientType = "recipient",
                                   .Value = "Должник",
                                   .ContactId = System.Guid.Empty.ToString
                               })
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных должника: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The declarant is optional. When declarant_id is null no lookup is made and no entry is
    ''' added.
    ''' </summary>
    Private Sub AddDeclarant(ByRef recipients As List(Of DefaultRecipientsModel), procedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)
        Try
            If Not procedure.Isdeclarant_idNull Then

                Dim declarant As OBVEVO.Data.ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(procedure.declarant_id, Nothing, Nothing).Contact(0)
                If Not IsNothing(declarant) Then
                    recipients.Add(New DefaultRecipientsModel With {
                                   .Title = declarant.lastname,
                                   .Address = GetContactAddress(declarant),
                                   .RecipientType = "recipient",
                                   .Value = "Заявитель",
                                   .ContactId = declarant.contact_id.ToString
                               })
                End If
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных заявителя по делу: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The SRO entry is built from the manager row: memberof becomes the title and sro_address is
    ''' used as it is. Its ContactId is Guid.Empty.
    ''' </summary>
    Private Sub AddSro(ByRef recipients As List(Of DefaultRecipientsModel), managerId As Guid)
        Try

            Dim manager As OBVEVO.Data.ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(managerId).Manager(0)
            If Not IsNothing(manager) Then
                recipients.Add(New DefaultRecipientsModel With {
                                   .Title = manager.memberof,
                                   .Address = manager.sro_address,
                                   .RecipientType = "recipient",
                                   .Value = "СРО",
                                   .ContactId = System.Guid.Empty.ToString
                               })
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных СРО: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The result is typed Object, so shortname, address and contact_id are resolved by late
    ''' binding at run time. A missing member throws and is caught here, and the tax-service entry
    ''' is then skipped.
    ''' </summary>
    Private Sub AddTaxService(ByRef recipients As List(Of DefaultRecipientsModel))
        Try

            Dim taxService As Object = OBVEVO.Data.BO.ManagerProcedureBO.GetIFNSInfo(Me._managerProcedureId)
            If Not IsNothing(taxService) Then
                recipients.Add(New DefaultRecipientsModel With {
                                   .Title = CStr(taxService.shortname),
                                   .Address = CStr(taxService.address),
                                   .RecipientType = "recipient",
                                   .Value = "ФНС",
                                   .ContactId = taxService.contact_id.ToString
                               })
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных ФНС: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same late-bound pattern as AddTaxService, but for the Rosreestr record.
    ''' </summary>
    Private Sub AddRosreestr(ByRef recipients As List(Of DefaultRecipientsModel))
        Try

            Dim rosreestr As Object = OBVEVO.Data.BO.ManagerProcedureBO.GetRosreestInfo(Me._managerProcedureId)
            If Not IsNothing(rosreestr) Then
                recipients.Add(New DefaultRecipientsModel With {
                                   .Title = CStr(rosreestr.shortname),
                                   .Address = CStr(rosreestr.address),
                                   .RecipientType = "recipient",
                                   .Value = "Росреестр",
                                   .ContactId = rosreestr.contact_id.ToString
                               })
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных Росреестра: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one entry per distinct creditor name. Only root registry rows are kept, and excluded
    ''' states are skipped. A failure partway through returns whatever was added before it.
    ''' </summary>
    Private Function GetAllCreditors() As List(Of DefaultRecipientsModel)
        Dim response As New List(Of DefaultRecipientsModel)
        Try
            Dim registry = New OBVEVO.Data.CreditorRegistryDS
            OBVEVO.Data.BO.CreditorRegistryBO.GetAllByManProcIdWithoutCurrent(Me._managerProcedureId, registry)

            ' Walks backwards so that removing a row does not shift the indexes of rows not yet
            ' visited. For example, with rows 0 to 2 where row 1 is not a root, removing it at i =
            ' 1 leaves row 0 in place for the next step.
            For i = registry.CreditorRegistry.Count - 1 To 0 Step -1
                Dim row = registry.CreditorRegistry(i)
                If row.registry_id <> row.root_id Then
                    registry.CreditorRegistry.RemoveCreditorRegistryRow(row)
                End If
            Next
            Dim addedNames = New List(Of String)
            For Each creditor In registry.CreditorRegistry
                ' Skips names already emitted and creditors in either ISKL state. For example, two
                ' root rows named the same produce only the first entry, and a later row with that
                ' name is ignored even if its state differs.
                If addedNames.Contains(creditor._name) OrElse creditor._registry_state = OBVEVO.Data.DBCommon.RegistryState.ISKL_NERAS OrElse creditor._registry_state = OBVEVO.Data.DBCommon.RegistryState.ISKL_UDOV Then
                    Continue For
                End If

                response.Add(New DefaultRecipientsModel With {
                         .Title = creditor._name,
                         .Address = GetAddress(creditor, True),
                         .RecipientType = "category",
                         .Value = If(creditor._registry_state = OBVEVO.Data.DBCommon.RegistryState.VKL, "includeCreditors",
                                       "excludeCreditors"),
                         .ContactId = creditor.contact_id.ToString
                })
                ' The name is recorded only after the entry is added, so skipped rows do not block
                ' a later row with the same name.
                addedNames.Add(creditor._name)
            Next

        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных всех кредиторов: {0}", ex.Message)
        End Try
        Return response
    End Function


    ''' <summary>
    ''' Shared version of AddCourt that needs no instance. Returns Nothing when there is no court or
    ''' the lookup fails.
    ''' </summary>
    Public Shared Function GetCourtRecipient(managerProcedureId As Guid) As DefaultRecipientsModel
        Try
            Dim court = OBVEVO.Data.BO.ManagerProcedureBO.GetCourt(managerProcedureId)
            If Not IsNothing(court) Then
                Return New DefaultRecipientsModel With {
                .Title = court.lastname,
                .Address = GetContactAddress(court),
                .RecipientType = "recipient",
                .Value = "Суд",
                .ContactId = court.contact_id.ToString
            }
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the court from a preview data buffer instead of querying by procedure ID. Returns
    ''' Nothing when the procedure row has no court contact or an error occurs.
    ''' </summary>
    Public Shared Function GetCourtRecipientFromBuffer(buffer As GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer) As DefaultRecipientsModel
        Try
            Dim court = GetCourtContact(buffer)
            If court Is Nothing Then
                Return Nothing
            End If
            Return New DefaultRecipientsModel With {
            .Title = court.lastname,
            .Address = GetContactAddress(court),
            .RecipientType = "recipient",
            .Value = "Суд",
            .ContactId = court.contact_id.ToString
        }

        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads contact_id from the buffer's procedure row and resolves it through the buffer. This
    ''' method does not catch errors, so a Nothing buffer throws to the caller.
    ''' </summary>
    Public Shared Function GetCourtContact(buffer As GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer) As OBVEVO.Data.ContactDS.ContactRow
        If buffer.ManagerProcedureRow.Iscontact_idNull Then
            Return Nothing
        End If
        Return buffer.ContactDsGetById(buffer.ManagerProcedureRow.contact_id)
    End Function

    ''' <summary>
    ''' Same court lookup as GetCourtRecipient, but shaped as a RecipientsModel. The court name goes
    ''' into SenderName and the fixed label into Title.
    ''' </summary>
    Public Shared Function GetCourtSender(managerProcedureId As Guid) As RecipientsModel
        Try
            Dim court = OBVEVO.Data.BO.ManagerProcedureBO.GetCourt(managerProcedureId)


            If Not court Is Nothing Then
                Return New RecipientsModel With {
                    .Address = GetContactAddress(court),
                    .Contact_id = court.contact_id.ToString,
                      .SenderName = court.lastname,
                    .Title = "Суд"
                }
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Debtor counterpart of GetCourtSender. As in AddDebtor, the contact ID is Guid.Empty, and
    ''' Nothing is returned on failure.
    ''' </summary>
    Public Shared Function GetDebtorSender(debtorId As Guid) As RecipientsModel
        Try

            Dim debtor As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.GetById(debtorId).Deptor(0)
            If debtor IsNot Nothing Then
                Return New RecipientsModel With {
                    .Address = GetContactAddress(debtor),
                     .Contact_id = System.Guid.Empty.ToString,
                      .SenderName = debtor.name,
                    .Title = "Должник"
                }
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении данных должника: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Shared form of GetAddress for columns without a prefix. It prefers the actual address and
    ''' falls back to the legal one. Unlike GetAddress, an exception returns an empty string
    ''' directly.
    ''' </summary>
    Private Shared Function GetContactAddress(row As DataRow) As String
        Try

            Dim actualAddress As String = OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "post_index2"), GetFieldValue(row, "region2"), GetFieldValue(row, "city2"), _
                GetFieldValue(row, "a_address2"))
            If Not String.IsNullOrEmpty(actualAddress) Then
                Return actualAddress
            Else
                Return OBVEVO.Common.StringUtils.GetFullAddress(
                GetFieldValue(row, "post_index"), GetFieldValue(row, "region"), GetFieldValue(row, "city"), _
                GetFieldValue(row, "a_address"))
            End If
        Catch ex As Exception
            Log.Error("Произошла ошибка при получени адреса в Получателях", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Builds a caption from the count, using the selected-word form, the number, then the
    ''' recipient-word form. With no recipients, or a Nothing argument, it returns SelectPrompt. For
    ''' 3 recipients both word forms are chosen by GetNumEnding for 3.
    ''' </summary>
    Public Shared Function DescribeRecipients(recipients As IEnumerable(Of RecipientsModel)) As String
        If recipients IsNot Nothing AndAlso recipients.Any Then
            Dim num = recipients.Count()
            Return $"{OBVEVO.Common.StringUtils.GetNumEnding(num, SelectedWordForms)}: {num} {OBVEVO.Common.StringUtils.GetNumEnding(num, RecipientWordForms)}"
        End If


        Return SelectPrompt
    End Function

    Public Shared Function GetSelectionText(managerProcedureId As Guid, reportTypeId As Guid,
                tooltip As String, recipients As IEnumerable(Of RecipientsModel)) As String
        ' A Nothing list yields an empty string, and RecipientsLetterBuilder is not called.
        If recipients Is Nothing Then
            Return String.Empty
        End If


        ' Both boolean arguments come from the same test: whether the report type is one of
        ' SpecialDocumentIds.
        Return RecipientsLetterBuilder.BuildRecipients(
            managerProcedureId,
            tooltip,
            recipients,
        SpecialDocumentIds.Contains(reportTypeId),
            SpecialDocumentIds.Contains(reportTypeId)
        )
    End Function

    ''' <summary>
    ''' All three conditions must hold for True. The document is not special, the procedure type
    ''' does not block this document in DocWithoutDebtor, and the type is not one of
    ''' ManagerProcedureTypeIds. For example, a type that is a key in DocWithoutDebtor returns False
    ''' only for the document IDs listed under it.
    ''' </summary>
    Public Shared Function IsRecipientSelectable(documentId As Guid, procedureTypeId As Guid) As Boolean

        Return Not SpecialDocumentIds.Contains(documentId) AndAlso
        (Not DocWithoutDebtor.ContainsKey(procedureTypeId) OrElse Not DocWithoutDebtor(procedureTypeId).Contains(documentId)) AndAlso
        Not ManagerProcedureTypeIds.Contains(procedureTypeId)
    End Function
End Class
End Namespace
