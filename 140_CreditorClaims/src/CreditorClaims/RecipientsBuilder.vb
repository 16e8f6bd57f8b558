' Produces the JSON strings a recipients picker reads for one manager procedure, plus shared
' helpers that summarize chosen recipients and decide which documents may be offered. The
' constructor loads the procedure row once. BuildRecipientsJson then combines fixed recipients
' (court, debtor, declarant, SRO, Rosreestr, ФНС), debtor details and root creditor-registry
' entries into a RecipientsContentModel, while BuildSearchSettingsJson packages licence and
' support data. Most lookups catch and log their own errors, so a failing source usually drops
' only its own entry. GetFieldFromDataRow and GetRecipientAddress turn raw DataRows into address
' strings for these models.
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Search
Imports OBVEVO.RecipientsSerialization

Namespace CreditorClaims
    Public Class RecipientsBuilder

#Region "Константы/поля"

        ''' <summary>
        ''' Backing field for DocWithoutDebtor. It is filled on the first read of that property and
        ''' then reused for the life of the process.
        ''' </summary>
        Private Shared _docWithoutDebtor As Dictionary(Of Guid, IEnumerable(Of Guid))

        ''' <summary>
        ''' Returned by GetRecipientsSummary when no recipients are given.
        ''' </summary>
        Private Const DefaultSelectText As String = "Выбрать…"

        Private ReadOnly manProcId As Guid

        ''' <summary>
        ''' Read once in the constructor. GetAllTypesResponse and the procedure type in
        ''' BuildRecipientsJson use this copy, whereas GetDebtorInfo fetches the row again.
        ''' </summary>
        Private ReadOnly currentProcRow As ManagerProcedureDS.ManagerProcedureRow

        Private Shared ReadOnly logger As ILog = LogManager.GetLogger(GetType(RecipientsBuilder))

        ''' <summary>
        ''' These three forms are handed to StringUtils.GetNumEnding, which picks one by count for
        ''' the summary text.
        ''' </summary>
        Private Shared ReadOnly recipientWordForms As String() = {"получатель", "получателя", "получателей"}

        Private Shared ReadOnly selectedWordForms As String() = {"Выбран", "Выбрано", "Выбрано"}

        ''' <summary>
        ''' New Guid(3) declares an upper bound of 3, so the array holds four ids. CanShowDocument
        ''' refuses these documents, and GetRecipientsDisplay passes their membership to
        ''' RecipientTextBuilder.
        ''' </summary>
        Public Shared ReadOnly ExcludedDocumentIds As IEnumerable(Of Guid) = New Guid(3) {
            New Guid("000001b4-0000-0000-0000-000000000000"),
            New Guid("000001b3-0000-0000-0000-000000000000"),
            New Guid("00000032-0000-0000-0000-000000000000"),
            New Guid("000001cd-0000-0000-0000-000000000000")}

        ''' <summary>
        ''' For any of these six procedure types, CanShowDocument returns False whichever document
        ''' is asked for.
        ''' </summary>
        Public Shared ReadOnly RestrictedProcedureTypeIds As IEnumerable(Of Guid) = New Guid() {DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)}

#End Region 'Константы/поля

#Region "Свойства"

        ''' <summary>
        ''' Document Types (DictWithoutDebtor)
        ''' </summary>
        Public Shared ReadOnly Property DocWithoutDebtor() As Dictionary(Of Guid, IEnumerable(Of Guid))
            Get
                If _docWithoutDebtor Is Nothing Then
                    _docWithoutDebtor = GetDictWithoutDebtor()
                End If
                Return _docWithoutDebtor
            End Get
        End Property

#End Region 'Свойства

#Region "Конструкторы"

        Public Sub New(ByVal mp_Id As Guid)
            manProcId = mp_Id
            ' Row 0 is read outside any Try, so a procedure id with no row makes the constructor
            ' throw to its caller.
            currentProcRow = ManagerProcedureBO.GetByManProcId(mp_Id).ManagerProcedure(0)
        End Sub

#End Region 'Конструкторы

#Region "Методы"

        Private Shared Function GetDictWithoutDebtor() As Dictionary(Of Guid, IEnumerable(Of Guid))
            Dim dict = New Dictionary(Of Guid, IEnumerable(Of Guid))
            ' Maps a procedure-type id to the document ids hidden for that type. Both keys list
            ' the same single document.
            dict.Add(New Guid("00000004-0000-0000-0000-000000000000"), New Guid() {New Guid("00002888-0000-0000-0000-000000000000")})
            dict.Add(New Guid("00000008-0000-0000-0000-000000000000"), New Guid() {New Guid("00002888-0000-0000-0000-000000000000")})
            Return dict
        End Function

        Private Shared Function GetFieldFromDataRow(ByVal row As DataRow, ByVal fieldName As String) As String
            Dim rValue As String
            Try
                ' A DBNull value is not Nothing, so it reaches CStr, which throws. That exception
                ' and a missing column both land in the Catch, so the method returns an empty
                ' string instead of throwing.
                If (IsNothing(row(fieldName))) Then
                    rValue = String.Empty
                Else
                    rValue = CStr(row(fieldName))
                End If
            Catch ex As Exception
                rValue = String.Empty
            End Try
            Return rValue
        End Function

        Public Function BuildSearchSettingsJson() As String
            Dim recipientsSettings As String

            Try
                Dim licensedId As String = String.Empty
                Dim analyticsAvailable As Boolean = True

                Try
                    ' A failed licence lookup only marks search as unavailable and leaves the
                    ' token empty. The rest of the settings are still built.
                    licensedId = LicenseManager2.CurrentLicense.license_id
                Catch ex As Exception
                    analyticsAvailable = False
                End Try

                ' Formatting with {0} turns a Nothing setting into an empty string.
                Dim analyticsUrl = String.Format("{0}", Settings.Instance.ALinkAnalytics)
                ' Support counts as active while MaxSupportDate is not earlier than the current
                ' moment.
                Dim isSupportActive = WorkspaceState.MaxSupportDate >= Date.Now
                recipientsSettings = JsonConvert.SerializeObject(New SearchSettings With {
                        .Token = licensedId,
                        .SearchUrl = analyticsUrl,
                        .SupportIsActive = isSupportActive,
                        .SearchAvailable = analyticsAvailable,
                        .Version = Settings.Instance.PRODUCT_VERSION_FULL})
            Catch exception As Exception
                ' Any other failure falls back to settings with search and support switched off,
                ' keeping only the product version.
                recipientsSettings = JsonConvert.SerializeObject(New SearchSettings With {
                        .Token = String.Empty,
                        .SearchUrl = String.Empty,
                        .SupportIsActive = False,
                        .SearchAvailable = False,
                        .Version = Settings.Instance.PRODUCT_VERSION_FULL})
            End Try

            Return recipientsSettings
        End Function

        Public Function BuildRecipientsJson() As String
            Dim result As String

            Try
                ' GetAllTypesResponse and GetAllCreditorResponse catch their own errors and return
                ' partial lists. A failure in GetDebtorInfo or in the procedure-type lookup
                ' reaches the Catch below and empties the whole model.
                Dim recipients = New RecipientsContentModel With {
                        .AllTypesResponse = GetAllTypesResponse(),
                        .DebtorInfo = GetDebtorInfo(),
                        .AllCreditorResponse = GetAllCreditorResponse(),
                        .ProcType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(currentProcRow.procedure_id, Nothing))
                    }
                result = JsonConvert.SerializeObject(recipients)
            Catch ex As Exception
                logger.Error("Произошла ошибка при получении данных для получателей", ex)
                result = JsonConvert.SerializeObject(New RecipientsContentModel)
            End Try

            Return result
        End Function

        Private Function GetDebtorInfo() As DebtorData.DebtorFullInfo
            ' Fetches the procedure row again by manProcId instead of reusing currentProcRow, so
            ' the debtor id is read from current data.
            Dim procRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)

            Dim debtor As DebtorData.DebtorFullInfo
            debtor = DeptorBO.GetDebtorInfo(procRow.deptor_id)
            Return debtor
        End Function

        Private Function MakeCompleteAddress(ByVal row As DataRow, ByVal Optional isTrustable As Boolean = False) As String
            Dim fullAddress As String = String.Empty
            Dim fullAddress2 As String = String.Empty
            Try
                ' isTrustable switches to the underscore-prefixed column names read from
                ' creditor-registry rows; otherwise the plain names are read.
                If isTrustable Then
                    fullAddress = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "_post_index2"), GetFieldFromDataRow(row, "_region2"), GetFieldFromDataRow(row, "_city2"), GetFieldFromDataRow(row, "_a_address2"))
                    fullAddress2 = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "_post_index"), GetFieldFromDataRow(row, "_region"), GetFieldFromDataRow(row, "_city"), GetFieldFromDataRow(row, "_a_address"))
                Else
                    fullAddress = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "post_index2"), GetFieldFromDataRow(row, "region2"), GetFieldFromDataRow(row, "city2"), GetFieldFromDataRow(row, "a_address2"))
                    fullAddress2 = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "post_index"), GetFieldFromDataRow(row, "region"), GetFieldFromDataRow(row, "city"), GetFieldFromDataRow(row, "a_address"))
                End If
            Catch ex As Exception
                logger.Error("Произошла ошибка при получени адреса в Получателях", ex)
            End Try

            ' The address built from the "2" columns is preferred. The plain-column address is
            ' returned only when the first one is an empty string, including when an exception
            ' left both unset.
            If String.IsNullOrEmpty(fullAddress) Then
                Return fullAddress2
            Else
                Return fullAddress
            End If
        End Function

        Private Function GetAllTypesResponse() As List(Of DefaultRecipientsModel)
            Dim recipients As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)

            ' The order of these calls is the order of entries in the JSON list. Each Add method
            ' guards itself, so one failing source drops only its own entry.
            AddCourt(recipients)

            AddDebtor(recipients, currentProcRow.deptor_id)

            AddCommon(recipients, currentProcRow)

            AddSro(recipients, currentProcRow.manager_id)

            AddRosreestr(recipients)

            AddIfnc(recipients)

            Return recipients
        End Function

        Private Sub AddCourt(ByRef recipients As List(Of DefaultRecipientsModel))
            Try
                Dim arbCont As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(manProcId)

                If Not IsNothing(arbCont) Then
                    ' ContactId carries the court contact's id. The debtor and SRO entries use
                    ' Guid.Empty instead, because they are not built from contact rows.
                    recipients.Add(New DefaultRecipientsModel With {.Title = arbCont.lastname, .Address = GetRecipientAddress(arbCont), .RecipientType = "recipient", .Value = "Суд", .ContactId = arbCont.contact_id.ToString()})
                End If

            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
            End Try
        End Sub

        Private Sub AddDebtor(ByRef recipients As List(Of DefaultRecipientsModel), ByVal debtorId As Guid)
            Try
                ' When the debtor has no row, index 0 throws and the error is logged, so no debtor
                ' entry is added.
                Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(debtorId).Deptor(0)
                If Not IsNothing(deptor) Then
                    recipients.Add(New DefaultRecipientsModel With {.Title = deptor.name, .Address = GetRecipientAddress(deptor), .RecipientType = "recipient", .Value = "Должник", .ContactId = Guid.Empty.ToString()})
                End If

            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных должника: {0}", ex.Message)
            End Try
        End Sub

        Private Sub AddCommon(ByRef recipients As List(Of DefaultRecipientsModel), ByVal procRow As ManagerProcedureDS.ManagerProcedureRow)
            Try
                ' The declarant entry is added only when the procedure has a declarant id.
                If (Not procRow.Isdeclarant_idNull()) Then
                    Dim declContact As ContactDS.ContactRow = ContactBO.GetById(procRow.declarant_id, Nothing).Contact(0)

                    If (Not IsNothing(declContact)) Then
                        recipients.Add(New DefaultRecipientsModel With {.Title = declContact.lastname, .Address = GetRecipientAddress(declContact), .RecipientType = "recipient", .Value = "Заявитель", .ContactId = declContact.contact_id.ToString()})
                    End If
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных заявителя по делу: {0}", ex.Message)
            End Try
        End Sub

        Private Sub AddSro(ByRef recipients As List(Of DefaultRecipientsModel), ByVal managerId As Guid)
            Try
                Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(managerId).Manager(0)

                If Not IsNothing(manager) Then
                    ' The SRO title and address come straight from the manager row rather than
                    ' from GetRecipientAddress.
                    recipients.Add(New DefaultRecipientsModel With {.Title = manager.memberof, .Address = manager.sro_address, .RecipientType = "recipient", .Value = "СРО", .ContactId = Guid.Empty.ToString()})
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных СРО: {0}", ex.Message)
            End Try

        End Sub

        Private Sub AddIfnc(ByRef recipients As List(Of DefaultRecipientsModel))
            Try
                ' The result is declared As Object, so shortname, address and contact_id are bound
                ' late at run time. The same holds in AddRosreestr, and a missing member there
                ' throws and is only logged.
                Dim msiFnc As Object = ManagerProcedureBO.GetIFNSInfo(manProcId)
                If Not IsNothing(msiFnc) Then
                    recipients.Add(New DefaultRecipientsModel With {.Title = msiFnc.shortname, .Address = msiFnc.address, .RecipientType = "recipient", .Value = "ФНС", .ContactId = msiFnc.contact_id.ToString()})
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных ФНС: {0}", ex.Message)
            End Try
        End Sub

        Private Sub AddRosreestr(ByRef recipients As List(Of DefaultRecipientsModel))
            Try
                Dim msiRosreestr As Object = ManagerProcedureBO.GetRosreestInfo(manProcId)

                If Not IsNothing(msiRosreestr) Then
                    recipients.Add(New DefaultRecipientsModel With {.Title = msiRosreestr.shortname, .Address = msiRosreestr.address, .RecipientType = "recipient", .Value = "Росреестр", .ContactId = msiRosreestr.contact_id.ToString()})
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных Росреестра: {0}", ex.Message)
            End Try
        End Sub

        Private Function GetAllCreditorResponse() As List(Of DefaultRecipientsModel)
            Dim allResponses As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)

            Try
                Dim allCreditorsDs = New CreditorRegistryDS()

                CreditorRegistryBO.GetAllByManProcIdWithoutCurrent(manProcId, allCreditorsDs)

                ' Walks backwards because removing rows while moving forward would shift the next
                ' row under the current index and skip it. Only rows whose registry_id equals
                ' their root_id remain.
                For i As Integer = allCreditorsDs.CreditorRegistry.Count - 1 To 0 Step -1
                    Dim rowcr As CreditorRegistryDS.CreditorRegistryRow = allCreditorsDs.CreditorRegistry.Item(i)
                    If rowcr.registry_id <> rowcr.root_id Then
                        allCreditorsDs.CreditorRegistry.RemoveCreditorRegistryRow(rowcr)
                    End If
                Next

                ' Holds the names seen so far; the first accepted row with a given _name wins, in
                ' table order.
                Dim dublicateCheck = New List(Of String)

                For Each cr As CreditorRegistryDS.CreditorRegistryRow In allCreditorsDs.CreditorRegistry
                    ' The duplicate test comes before the state filter, and a name is recorded
                    ' only after its row is accepted. For rows A (state 2), A (state 0), A (state
                    ' 1), the first is skipped, the second becomes includeCreditors and the third
                    ' is dropped as a duplicate.
                    If (dublicateCheck.Contains(cr._name)) Then
                        Continue For
                    End If
                    If (cr._registry_state = 2) Then
                        Continue For
                    End If
                    If (cr._registry_state = 3) Then
                        Continue For
                    End If

                    ' State 0 maps to includeCreditors; every other state left after the filter
                    ' maps to excludeCreditors.
                    allResponses.Add(New DefaultRecipientsModel With {
                                         .Title = cr._name, .Address = MakeCompleteAddress(cr, True), .RecipientType = "category", .Value = If(cr._registry_state = 0, "includeCreditors", "excludeCreditors"), .ContactId = cr.contact_id.ToString()
                                     })
                    dublicateCheck.Add(cr._name)

                Next
            Catch exception As Exception
                logger.ErrorFormat("Ошибка при получении данных всех кредиторов: {0}", exception.Message)
            End Try

            ' After an exception, the list holds whatever was added before it.
            Return allResponses
        End Function

        ''' <summary>
        ''' Builds the same entry as AddCourt, but for any procedure id. It returns Nothing when the
        ''' court is missing or the lookup fails.
        ''' </summary>
        Public Shared Function CreateCourtRecipientModel(ByVal procId As Guid) As DefaultRecipientsModel
            Try
                Dim court As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(procId)

                If Not IsNothing(court) Then
                    Return New DefaultRecipientsModel With {.Title = court.lastname, .Address = GetRecipientAddress(court), .RecipientType = "recipient", .Value = "Суд", .ContactId = court.contact_id.ToString()}
                End If

            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
            End Try

            Return Nothing
        End Function

        Public Shared Function CreateCourtSummaryModel(ByVal procId As Guid) As RecipientsModel
            Try
                Dim court As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(procId)

                If court IsNot Nothing Then
                    ' In this model, SenderName holds the court's name and Title holds the
                    ' category label.
                    Return New RecipientsModel With {.Address = GetRecipientAddress(court), .Contact_id = court.contact_id.ToString(), .SenderName = court.lastname, .Title = "Суд"}
                End If

            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
            End Try

            Return Nothing
        End Function

        Public Shared Function CreateDebtorSummaryModel(ByVal debtorId As Guid) As RecipientsModel
            Try
                Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(debtorId).Deptor(0)

                If deptor IsNot Nothing Then
                    ' The debtor has no contact row, so Contact_id is the string form of
                    ' Guid.Empty.
                    Return New RecipientsModel With {.Address = GetRecipientAddress(deptor), .Contact_id = Guid.Empty.ToString(), .SenderName = deptor.name, .Title = "Должник"}
                End If

            Catch exception As Exception
                logger.ErrorFormat("Ошибка при получении данных должника: {0}", exception.Message)
            End Try

            Return Nothing
        End Function

        Private Shared Function GetRecipientAddress(ByVal row As DataRow) As String
            Dim address As String

            Try
                ' Uses the same preference as MakeCompleteAddress without isTrustable: the "2"
                ' columns first, then the plain ones. Any exception gives an empty string.
                Dim fullAddress = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "post_index2"), GetFieldFromDataRow(row, "region2"), GetFieldFromDataRow(row, "city2"), GetFieldFromDataRow(row, "a_address2"))

                If Not String.IsNullOrEmpty(fullAddress) Then
                    Return fullAddress
                End If

                address = StringUtils.GetFullAddress(GetFieldFromDataRow(row, "post_index"), GetFieldFromDataRow(row, "region"), GetFieldFromDataRow(row, "city"), GetFieldFromDataRow(row, "a_address"))
            Catch ex As Exception
                logger.Error("Произошла ошибка при получени адреса в Получателях", ex)
                address = String.Empty
            End Try

            Return address
        End Function

        Public Shared Function GetRecipientsSummary(ByVal recipients As IEnumerable(Of RecipientsModel)) As String
            If recipients IsNot Nothing AndAlso recipients.Any() Then
                ' Example: three recipients give "<selected form>: 3 <recipient form>", with both
                ' forms picked by GetNumEnding for the count 3.
                Dim count = recipients.Count()
                Return $"{StringUtils.GetNumEnding(count, selectedWordForms)}: {count} {StringUtils.GetNumEnding(count, recipientWordForms)}"
            End If
            Return DefaultSelectText
        End Function

        Public Shared Function GetRecipientsDisplay(ByVal procedureId As Guid, ByVal documentId As Guid, ByVal correlationId As String, ByVal recipients As IEnumerable(Of RecipientsModel)) As String
            ' A Nothing list gives an empty string, unlike GetRecipientsSummary, which falls back
            ' to DefaultSelectText. The same exclusion flag is passed for both Boolean parameters.
            If (recipients IsNot Nothing) Then
                Return RecipientTextBuilder.BuildRecipientText(procedureId, correlationId, recipients, ExcludedDocumentIds.Contains(documentId), ExcludedDocumentIds.Contains(documentId))
            Else
                Return String.Empty
            End If
        End Function

        Public Shared Function CanShowDocument(ByVal documentId As Guid, ByVal procedureTypeId As Guid) As Boolean
            ' OrElse short-circuits, so DocWithoutDebtor is read only when the id is not in
            ' ExcludedDocumentIds. A document is hidden if it is excluded, is listed for that
            ' procedure type, or the type is restricted.
            Return Not (ExcludedDocumentIds.Contains(documentId) OrElse (DocWithoutDebtor.ContainsKey(procedureTypeId) AndAlso DocWithoutDebtor(procedureTypeId).Contains(documentId)) OrElse RestrictedProcedureTypeIds.Contains(procedureTypeId))
        End Function

#End Region 'Методы

    End Class

End Namespace
