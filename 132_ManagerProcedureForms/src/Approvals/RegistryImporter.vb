' Imports rows parsed from an Excel sheet into a managing procedure. For each row it finds or
' creates the building by name and the creditor's contact, then finds or creates a creditor
' registry record and adds a claim to it, plus a separate damage claim when a damage amount is
' given. ImportRegistryClaims drives the loop and keeps per-run dictionaries of buildings,
' contacts, registry records, creditor numbers and co-owner claim numbers, so later rows reuse
' what earlier rows found or created. The procedure id and the claim reason live in shared fields
' that ImportRegistryClaims sets first and the helpers read, so the helpers only work after that
' call, and each new import overwrites them. Each create step wraps any failure in a new exception
' with a Russian message and keeps the original as the inner exception.
Imports ManagerProcedureForms
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.RegistryBuilding

Namespace Approvals
Public Class RegistryImporter
    ''' <summary>
    ''' Procedure id that every created building, contact log, registry record and claim is tied to,
    ''' and that the number lookups are scoped by; set at the start of each import.
    ''' </summary>
    Private Shared Property _manProcId As Guid
    ''' <summary>
    ''' Reason text copied into every claim's reason field; the queue 100 overload appends the claim
    ''' date to it.
    ''' </summary>
    Private Shared _reasonForm As String
    ''' <summary>
    ''' Passport type ids that GetIdPassport returns and Create_Contact stores in passport_id.
    ''' </summary>
    Private Shared ReadOnly TypeOfPassport_MIA As Guid = New Guid("{0000012C-0000-0000-0000-000000000000}")
    Private Shared ReadOnly TypeOfPassport_Foreign As Guid = New Guid("{0000012E-0000-0000-0000-000000000000}")
    Private Shared ReadOnly TypeOfPassport_General As Guid = New Guid("{00000136-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Импорт из Excel
    ''' </summary>
    Public Shared Function ImportRegistryClaims(importData As List(Of RegistryBuildingImportInfo), docId As Guid,
                                                reasonForm As String) As List(Of Guid)
        ' Both shared fields must be set before any helper runs, because the helpers read them
        ' instead of taking them as parameters.
        _manProcId = docId
        _reasonForm = reasonForm

        ' Maps a claim key such as "100-0_3_P1" to a registry record id, so a second row for the
        ' same creditor, building, queue and part adds its claim to the same record without
        ' another lookup.
        Dim creditorIds As Dictionary(Of String, Guid) = New Dictionary(Of String, Guid)
        ' Maps "buildingLine_passportId" to a creditor number, so one creditor keeps one creditor
        ' number on a building across different queues and parts.
        Dim claimLines As New Dictionary(Of String, Long)
        ' Maps CreditorPassportId to a contact id for this run, so a creditor appearing on several
        ' rows is looked up or created only once.
        Dim contactIds As New Dictionary(Of String, Guid)
        ' Co-owner group id to the claim number and number line the group shares; damage claims
        ' use their own dictionary so a group's damage claim is numbered apart from its main
        ' claim.
        Dim claimGroups As New Dictionary(Of Guid, ClaimNumbers)
        Dim DamageClaimGroups As New Dictionary(Of Guid, ClaimNumbers)

        ' The procedure's buildings are loaded once; Create_Building adds new rows to this same
        ' dataset, so a later row with the same building name finds the building created earlier.
        Dim buildings As BuildingDS = BuildingBO.GetByManProc(_manProcId)
        ' New buildings get consecutive numbers from the next free one: if it is 5, the first two
        ' unknown names become 5 and 6.
        Dim buildingNumberLine As Integer = CInt(BuildingBO.GetNextBuildingNumber(docId))

        'foreach по данным парсинга
        For Each buildingInfo In importData
            Dim currBuildingInfo = buildingInfo
            ' True only when a claim type is given and its lower-cased text lacks "денежное"; this
            ' picks queue 100 part 0 or queue 10 part 2 below.
            Dim IsClaimMonetary As Boolean = IsClaimMonetary_(currBuildingInfo.ClaimType)
            ' A damage claim is made only for a positive damage amount; zero or negative adds
            ' nothing.
            Dim hasDamageClaim As Boolean = currBuildingInfo.AmountOfDamage > 0

            'поиск в БД по наименованию объекта строительства, если нет, то создание
            Dim buildingRow = buildings.Building.FirstOrDefault(Function(x) x.name = currBuildingInfo.BuildingName)
            If buildingRow IsNot Nothing Then
                currBuildingInfo.BuildingId = buildingRow.building_id
                currBuildingInfo.BuildingNumberLine = CStr(buildingRow.number)
            Else
                currBuildingInfo.BuildingId = Guid.NewGuid()
                currBuildingInfo.BuildingNumberLine = CStr(buildingNumberLine)
                buildingNumberLine += 1
                Create_Building(currBuildingInfo, buildings)
            End If

            'определяем объект "Контакт"
            If (contactIds.ContainsKey(currBuildingInfo.CreditorPassportId)) Then
                currBuildingInfo.ContactId = contactIds.Item(currBuildingInfo.CreditorPassportId)
            Else
                ' The database lookup needs both series and number, and a passport hit counts only
                ' if the stored "last first middle" name equals CreditorName exactly.
                If (Not String.IsNullOrEmpty(currBuildingInfo.PassportSeries) _
                    AndAlso Not String.IsNullOrEmpty(currBuildingInfo.PassportNumber)) Then

                    'ищем контакт по серии/номеру документа
                    Dim contact = ContactBO.GetContactByPassport(currBuildingInfo.PassportSeries,
                                                                 currBuildingInfo.PassportNumber)

                    If contact.Contact.Count > 0 Then
                        Dim foundContact = contact.Contact.FirstOrDefault(
                            Function(x) GetPlugWithoutInvalidSymbol(x.firstname, x.middlename, x.lastname) = currBuildingInfo.CreditorName)
                        If foundContact IsNot Nothing Then
                            currBuildingInfo.ContactId = foundContact.contact_id
                            contactIds.Add(currBuildingInfo.CreditorPassportId, currBuildingInfo.ContactId)
                        End If
                    End If
                End If

                ' ContactId is still Guid.Empty when the lookup was skipped or no name matched,
                ' which relies on the row arriving with an empty ContactId.
                If currBuildingInfo.ContactId = Guid.Empty Then
                    'создаём Контакт
                    currBuildingInfo.ContactId = Guid.NewGuid()
                    contactIds.Add(currBuildingInfo.CreditorPassportId, currBuildingInfo.ContactId)
                    Create_Contact(currBuildingInfo)
                End If
            End If

            ' Key example: queue 100, part 0, building line "3" and passport id "P1" give
            ' "100-0_3_P1", keeping one creditor's records apart per queue and part.
            Dim queueF As Byte = IIf(IsClaimMonetary, 100, 10)
            Dim bankCardNumF As Byte = IIf(IsClaimMonetary, 0, 2)
            Dim uniqueKey As String =
                    String.Format("{0}-{1}_{2}_{3}", queueF.ToString(), bankCardNumF.ToString(),
                                  currBuildingInfo.BuildingNumberLine, currBuildingInfo.CreditorPassportId)
            'определяем запись в Реестре ЖП и Требование
            If IsClaimMonetary Then
                ProcessClaim(currBuildingInfo, creditorIds, claimLines, claimGroups, uniqueKey, queueF,
                             bankCardNumF, docId)
            Else
                ProcessClaim(currBuildingInfo, creditorIds, claimLines, claimGroups, uniqueKey, queueF,
                             bankCardNumF)
            End If


            'Требования по компенсации
            If hasDamageClaim Then
                queueF = 10
                bankCardNumF = 4
                uniqueKey =
                    String.Format("{0}-{1}_{2}_{3}", queueF.ToString(), bankCardNumF.ToString(),
                                  currBuildingInfo.BuildingNumberLine, currBuildingInfo.CreditorPassportId)
                ProcessClaim(currBuildingInfo, creditorIds, claimLines, DamageClaimGroups, uniqueKey, queueF,
                             bankCardNumF)
            End If
        Next

        ' Returns the id of every building of the procedure: those loaded at the start plus those
        ' created in this run.
        Return buildings.Building.Select(Function(x) x.building_id).ToList()
    End Function


    ''' <summary>
    ''' Составление ФИО: фамилия, имя и, если задано, отчество через пробел
    ''' </summary>
    Private Shared Function GetPlugWithoutInvalidSymbol(strWithInvalidSymbol As String, invalidSymbol As String,
                                              substringInString As String) As String
        ' Callers pass first, middle and last name in that order; the result is "last first", with
        ' " middle" added only when the middle name is non-empty. For example ("B", "C", "A")
        ' gives "A B C". First and last name must not be Nothing, since Trim is called on them.
        Dim value As New Text.StringBuilder()
        value.AppendFormat("{0} {1}", substringInString.Trim(), strWithInvalidSymbol.Trim())
        If (invalidSymbol IsNot Nothing AndAlso Not invalidSymbol = String.Empty) Then
            value.AppendFormat(" {0}", invalidSymbol.Trim())
        End If

        Return value.ToString()
    End Function

    Private Shared Sub Create_Building(ByVal buildingInfo As RegistryBuildingImportInfo,
                                       ByVal dsBuilding As BuildingDS)
        Try
            ' The row goes into the shared buildings dataset so later rows can find it by name and
            ' the import can return its id.
            Dim rowBuilding As BuildingDS.BuildingRow = dsBuilding.Building.NewBuildingRow()
            rowBuilding.building_id = buildingInfo.BuildingId
            rowBuilding.manproc_id = _manProcId
            ' BuildingNumberLine holds the number set by ImportRegistryClaims, so CLng converts it
            ' back to the stored number.
            rowBuilding.number = CLng(buildingInfo.BuildingNumberLine)
            rowBuilding.name = buildingInfo.BuildingName
            rowBuilding.author = WorkspaceState.CurrentUser.Id

            dsBuilding.Building.AddBuildingRow(rowBuilding)
            BuildingBO.Create(dsBuilding, Nothing)

            ' AcceptChanges marks every row Unchanged after the save, so on the next call only the
            ' newly added building is in the Added state.
            dsBuilding.AcceptChanges()
        Catch ex As Exception
            Throw New Exception("Ошибка при создании объекта строительства", ex)
        End Try
    End Sub

    Private Shared Sub Create_Contact(ByVal buildingInfo As RegistryBuildingImportInfo)
        Try
            ' The contact is built and saved in its own dataset, then a log entry tied to the
            ' procedure is written for it.
            Dim ds As New ContactDS
            Dim rowContact As ContactDS.ContactRow = ds.Contact.NewContactRow()
            rowContact.contact_id = buildingInfo.ContactId
            rowContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
            Dim IsGenderDetected = False, IsGenderSetToMale = False, IsGenderSetToFemale = False

            ' CreditorName is split on whitespace into at most three parts, read as last, first
            ' and middle name; with four words the third part is "middle rest", and a double space
            ' produces an empty part.
            Dim r As New Text.RegularExpressions.Regex("\s")
            Dim strings = r.Split(buildingInfo.CreditorName, 3)
            ' Gender is taken from the middle name first, and from the last name only when the
            ' middle name gave no answer.
            If strings.Length > 2 Then
                rowContact.middlename = strings(2)
                IsGenderDetected = StringUtils.CheckGenderByMiddleName(rowContact.middlename, IsGenderSetToMale,
                                                                       IsGenderSetToFemale)
            End If
            If strings.Length > 1 Then
                rowContact.firstname = strings(1)
            End If

            If strings.Length > 0 Then
                rowContact.lastname = strings(0)
                If Not (IsGenderDetected) Then
                    IsGenderDetected = StringUtils.CheckGenderByLastName(rowContact.lastname, IsGenderSetToMale,
                                                                         IsGenderSetToFemale)
                End If
            End If

            ' If both flags come back set, male wins because it is assigned last; when gender was
            ' not detected, sex defaults to True.
            If IsGenderDetected Then
                If (IsGenderSetToFemale) Then rowContact.sex = False
                If (IsGenderSetToMale) Then rowContact.sex = True
            Else
                rowContact.sex = True
            End If

            SetAddress(rowContact, buildingInfo.Address)

            rowContact.phone = buildingInfo.PhoneNumber
            rowContact.bank_is_structured = False
            rowContact.bank_requisites = buildingInfo.BankRequisites
            rowContact.email = buildingInfo.Email

            ' GetIdPassport must run before series and number are copied, because for documents
            ' that are not the MIA type it overwrites them from PassportGiven.
            rowContact.passport_id = GetIdPassport(buildingInfo)
            rowContact.passport_series = buildingInfo.PassportSeries
            rowContact.passport_number = buildingInfo.PassportNumber
            Dim strPassportDate As String = String.Empty
            If buildingInfo.PassportDate.HasValue Then strPassportDate = buildingInfo.PassportDate.Value.ToShortDateString()
            ' passport_given becomes "code, date", only the code, only the date, or an empty
            ' string when neither is known.
            If String.IsNullOrEmpty(buildingInfo.PassportCode) Then
                rowContact.passport_given = strPassportDate
            Else
                rowContact.passport_given = buildingInfo.PassportCode
                If Not String.IsNullOrEmpty(strPassportDate) Then
                    rowContact.passport_given &= ", " & strPassportDate
                End If
            End If

            ' Records the row's position in the file so the created contact can be traced back to
            ' the import.
            rowContact.description =
                "Контрагент создан для импорта требований из excel, номер в файле по порядку {" & buildingInfo.Number &
                "}"

            rowContact.author = WorkspaceState.CurrentUser.Id

            ds.Contact.AddContactRow(rowContact)
            ContactBO.Create(ds, Nothing)

            ContactController.AddLogsForDataSet(ds, "Создана запись ", _manProcId, Nothing)
        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о контрагенте", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the full address into postcode, region, city and remaining street address, each
    ''' trimmed and cut to 255 characters. An empty address writes nothing, leaving all four fields
    ''' unset.
    ''' </summary>
    Private Shared Sub SetAddress(ByRef rowContact As ContactDS.ContactRow, fullAddress As String)
        RegularExpressionClaim(fullAddress)
        If (Not String.IsNullOrEmpty(fullAddress)) Then
            ' Collapses one level of empty segments: ",," becomes "," but ",,," becomes ",,".
            fullAddress = fullAddress.Replace(",,", ",")
            Dim postIndex As String = Parser.GetPostIndex(fullAddress)
            RegularExpressionClaim(postIndex)
            Dim Region As String = Parser.GetRegion(fullAddress)
            RegularExpressionClaim(Region)
            Dim City As String = Parser.GetCity(fullAddress)
            RegularExpressionClaim(City)

            Dim address As String = fullAddress
            ' r1 strips leading commas and spaces; r2 to r4 strip the postcode, region and city
            ' only when they sit at the very start, with their text escaped so it matches
            ' literally.
            Dim r1 As New Text.RegularExpressions.Regex("^(\s*,\s*)+")
            Dim r2 As New Text.RegularExpressions.Regex("^" & GetSymbolSpecial(postIndex))
            Dim r3 As New Text.RegularExpressions.Regex("^" & GetSymbolSpecial(Region))
            Dim r4 As New Text.RegularExpressions.Regex("^" & GetSymbolSpecial(City))

            'удаление пробелов  вначале строки и индексов
            address = r2.Replace(address, "")
            address = r1.Replace(address, "")
            address = r3.Replace(address, "")
            address = r1.Replace(address, "")
            address = r4.Replace(address, "")
            address = r1.Replace(address, "")
            'сохраняем значения

            rowContact.post_index2 = postIndex
            rowContact.city2 = City
            rowContact.region2 = Region
            rowContact.a_address2 = address
        End If
    End Sub

    ''' <summary>
    ''' Escapes characters that have a meaning in regular expressions so parsed address parts match
    ''' literally. Backslash is escaped first; otherwise the backslashes added by later replacements
    ''' would be doubled too. Example: "1.2(a)" becomes "1\.2\(a\)".
    ''' </summary>
    Private Shared Function GetSymbolSpecial(ByVal str As String) As String
        Dim result As New Text.StringBuilder()
        result.Append(str)
        result.Replace("\", "\\")
        result.Replace(Chr(171), "\" & Chr(171))
        result.Replace(Chr(187), "\" & Chr(187))
        result.Replace("/", "\/")
        result.Replace("(", "\(")
        result.Replace(")", "\)")
        result.Replace("?", "\?")
        result.Replace("""", "\""")
        result.Replace("|", "\|")
        result.Replace(":", "\:")
        result.Replace("*", "\*")
        result.Replace("$", "\$")
        result.Replace("^", "\^")
        result.Replace("+", "\+")
        result.Replace("[", "\[")
        result.Replace("]", "\]")
        result.Replace(".", "\.")
        Return result.ToString()
    End Function

    ''' <summary>
    ''' When PassportGiven is empty or PassportCode has the form ddd-ddd, the MIA type is returned
    ''' and the series and number are left as they are. Otherwise PassportSeries and PassportNumber
    ''' are overwritten from PassportGiven. A PassportCode of Nothing is matched as an empty string.
    ''' </summary>
    Private Shared Function GetIdPassport(ByRef buildingInfo As RegistryBuildingImportInfo) As Guid
        Dim code As String = buildingInfo.PassportCode
        Dim given As String = buildingInfo.PassportGiven

        ' The whole code must be three digits, a dash and three digits, so "123-456" matches and
        ' "123-4567" does not.
        Dim rn As New Text.RegularExpressions.Regex("^\d{3}-\d{3}$")
        Dim isMatch As Boolean = rn.IsMatch(If(code, String.Empty))

        If (String.IsNullOrEmpty(given) OrElse isMatch) Then _
            Return TypeOfPassport_MIA

        ' Looks anywhere in the text for two groups of one or two characters from the class of I,
        ' V and a literal bar, then a dash, two Cyrillic letters and digits.
        Dim rForeign As New Text.RegularExpressions.Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]\s*\d+")
        Dim rVoen As Text.RegularExpressions.Regex

        Dim typeOfPassportVal As Guid

        If rForeign.IsMatch(given) Then
            ' The series pattern drops the trailing digits, so the digits remain as the number:
            ' "IV-АБ 123456" gives series "IV-АБ" and, after trimming, number "123456".
            rVoen = New Text.RegularExpressions.Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]")
            typeOfPassportVal = TypeOfPassport_Foreign
        Else
            ' Otherwise the series is the first run of up to three letter words (Latin or
            ' Cyrillic). Replace removes every such run, not only the first, so "AB 123" leaves
            ' number "123".
            rVoen = New Text.RegularExpressions.Regex("[A-Za-zА-ЯЁа-яё]+\s*[A-Za-zА-ЯЁа-яё]*\s*[A-Za-zА-ЯЁа-яё]*")
            typeOfPassportVal = TypeOfPassport_General
        End If

        buildingInfo.PassportSeries = rVoen.Match(given).Value.ToString()
        buildingInfo.PassportNumber = rVoen.Replace(given, "").ToString()

        ' Only the number is trimmed and capped here; the series is stored as matched.
        RegularExpressionClaim(buildingInfo.PassportNumber)

        Return typeOfPassportVal
    End Function

    ''' <summary>
    ''' Trims the value in place and caps it at 255 characters, keeping the first 255 of a
    ''' 300-character string; Nothing stays Nothing and an empty string stays empty.
    ''' </summary>
    Private Shared Sub RegularExpressionClaim(ByRef value As String)
        If (Not String.IsNullOrEmpty(value)) Then
            value = value.Trim
        End If

        If value IsNot Nothing AndAlso value.Length > 255 Then
            value = value.Substring(0, 255)
        End If
    End Sub

    ''' <summary>
    ''' Only adds the registry row to the given dataset; the row is passed to CreditorClaimBO.Create
    ''' in the same dataset as the new claim. registry_id and root_id are both the CreditorId that
    ''' the caller has just generated.
    ''' </summary>
    Private Shared Sub Create_CreditorRegistry(ByVal dataSet As CreditorRegistryDS,
                                               ByVal itemInfo As RegistryBuildingImportInfo, ByVal queue As Byte,
                                               ByVal part As Byte, ByRef creditorNumbers As Dictionary(Of String, Long))
        Try
            Dim rowCreditorRegistry As CreditorRegistryDS.CreditorRegistryRow = dataSet.CreditorRegistry.NewCreditorRegistryRow()
            rowCreditorRegistry.manproc_id = _manProcId
            rowCreditorRegistry.registry_id = itemInfo.CreditorId
            rowCreditorRegistry.root_id = itemInfo.CreditorId
            rowCreditorRegistry.contact_id = itemInfo.ContactId
            rowCreditorRegistry.building_id = itemInfo.BuildingId

            ' Building line "3" and passport "P1" give "3_P1"; the first time this key is seen,
            ' the next free creditor number for the building is requested, and later queues or
            ' parts reuse it.
            Dim dicKey As String = String.Format("{0}_{1}", itemInfo.BuildingNumberLine, itemInfo.CreditorPassportId)
            If (creditorNumbers.ContainsKey(dicKey)) Then
                rowCreditorRegistry.creditor_no = creditorNumbers.Item(dicKey)
            Else
                rowCreditorRegistry.creditor_no =
                    CreditorRegistryBO.GetNextAvailableCreditorNumberForBuilding(_manProcId, itemInfo.BuildingId, Nothing)
                creditorNumbers.Add(dicKey, rowCreditorRegistry.creditor_no)
            End If
            ' The number line is requested fresh for every new record, scoped by procedure, queue,
            ' part and building.
            rowCreditorRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part,
                                                          itemInfo.BuildingId, Nothing)

            If (itemInfo.CreditorDateIn.HasValue()) Then rowCreditorRegistry.date_in = itemInfo.CreditorDateIn.Value
            rowCreditorRegistry.queue = queue
            rowCreditorRegistry.part = part
            rowCreditorRegistry.name = itemInfo.CreditorName
            rowCreditorRegistry.address = itemInfo.Address
            rowCreditorRegistry.requisites = itemInfo.BankRequisites
            rowCreditorRegistry.author = WorkspaceState.CurrentUser.Id
            dataSet.CreditorRegistry.AddCreditorRegistryRow(rowCreditorRegistry)

        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о кредиторе", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Создание записи в Требование
    ''' </summary>
    Private Shared Sub ProcessClaim(ByRef item As RegistryBuildingImportInfo,
                                    ByRef creditorIds As Dictionary(Of String, Guid),
                                    ByRef claimLines As Dictionary(Of String, Long),
                                    ByRef claimGroups As Dictionary(Of Guid, ClaimNumbers), ByVal claimUniqueKey As String _
                                    , ByVal queue As Byte, ByVal part As Byte, ByVal DocId As Guid)
        Try
            ' Row 0 of this dataset must hold the creditor record the claim links to; the new
            ' claim is added to the same dataset and saved at the end.
            Dim tDataSet As New CreditorRegistryDS

            'Поиск по ключевым полям в таблице Реестр ЖП
            'Если нет, то проверка в БД по ключевым полям через GetRegistryByBuildingAndContactId
            If creditorIds.ContainsKey(claimUniqueKey) Then
                CreditorRegistryBO.GetById(creditorIds(claimUniqueKey), tDataSet, Nothing)
                item.CreditorId = creditorIds(claimUniqueKey)
            Else
                'получаем реестр по объекту, контакту, очереди, части
                tDataSet =
                    CreditorRegistryBO.GetRegistryByBuildingAndContactId(DocId, item.BuildingId, item.ContactId,
                                                                         queue, part)
                If (tDataSet.CreditorRegistry.Count > 0) Then
                    item.CreditorId = tDataSet.CreditorRegistry(0).registry_id
                Else
                    item.CreditorId = Guid.NewGuid()
                    Create_CreditorRegistry(tDataSet, item, queue, part, claimLines)
                End If

                creditorIds.Add(claimUniqueKey, item.CreditorId)
            End If

            Dim tRowCreditor As CreditorRegistryDS.CreditorRegistryRow = tDataSet.CreditorRegistry(0)

            Dim rClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(tDataSet)
            rClaim.claim_id = Guid.NewGuid()
            rClaim.root_id = rClaim.claim_id
            rClaim.registry_id = tRowCreditor.registry_id
            Dim numbers = New ClaimNumbers()
            Dim claimExists = False
            ' Co-owners with the same ClaimGroupId share one claim number and number line: the
            ' first row of the group requests them, later rows reuse the stored pair. A co-owner
            ' row must have a ClaimGroupId.
            If (item.IsCoOwner) Then
                rClaim.claim_group_id = item.ClaimGroupId.Value
                If (claimGroups.ContainsKey(rClaim.claim_group_id)) Then
                    numbers = claimGroups(rClaim.claim_group_id)
                    claimExists = True
                End If
            End If
            If (Not claimExists) Then
                ' The claim number is scoped by procedure, building and queue; the number line is
                ' also scoped by part.
                numbers.Number = CreditorClaimBO.GetNextNumber(_manProcId, item.BuildingId, queue, Nothing)
                numbers.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId,
                                                                       queue, part,
                                                                       item.BuildingId, Nothing)
                If (item.IsCoOwner) Then
                    claimGroups.Add(rClaim.claim_group_id, numbers)
                End If
            End If

            ' A claim is marked included only when the creditor's entry date is known.
            If item.CreditorDateIn.HasValue Then
                rClaim.date_in = item.CreditorDateIn.Value
                rClaim.include = True
            End If
            If item.DateOfClaim.HasValue Then
                ' For example the reason becomes "<reason> от <short date>" when the claim date is
                ' set, or the bare reason otherwise.
                rClaim.reason = $"{_reasonForm} от {item.DateOfClaim.Value.ToShortDateString()}"
            Else
                rClaim.reason = _reasonForm
            End If

            If item.ClaimReasonDocumentDate.HasValue Then
                rClaim.claim = $"{item.ClaimReasonDocumentNumber} от {item.ClaimReasonDocumentDate.Value.ToShortDateString()}"
            Else
                rClaim.claim = item.ClaimReasonDocumentNumber
            End If

            If item.DateOfClaim.HasValue Then
                rClaim.claim_date = item.DateOfClaim.Value
            End If
            rClaim.claim_no = numbers.Number
            rClaim.number_line = numbers.NumberLine
            rClaim.building_sum = item.ClaimSumPaid
            rClaim.building_rest = item.ClaimSumUnpaid
            ' The premise details are stored twice: as readable text and as JSON of the same
            ' PremiseInfo.
            Dim premisesInfo = GetInfoOfPremise(item)
            rClaim.building_info = premisesInfo.ToRegistryFormulation()
            rClaim.building_premise_info = Newtonsoft.Json.JsonConvert.SerializeObject(premisesInfo)

            ' Lines are joined with CRLF. The building-passed and compensation lines are always
            ' added, so the comment is never empty.
            Dim sbComment As New Text.StringBuilder
            If (item.CostDDU > 0) Then sbComment.AppendFormat("Цена ДДУ: {0} руб.", Util.FormatCurrency(item.CostDDU))
            If (item.ClaimSum > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Размер требования в рублях: {0} руб.", Util.FormatCurrency(item.ClaimSum))
            End If
            If (item.MarketPrice > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Рыночная цена: {0} руб.", Util.FormatCurrency(item.MarketPrice))
            End If
            If (item.DateOfNotificationCreditor.HasValue) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Дата уведомления дольщика: {0}",
                                       item.DateOfNotificationCreditor.Value.ToShortDateString())
            End If
            If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
            sbComment.AppendFormat("Дом {0}сдан", If(item.BuildingWasPassed, "", "не "))
            If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
            sbComment.AppendFormat("Компенсация: {0}", If(item.BuildingHasCompensation, "да", "нет"))
            If (item.AmountOfDamage > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Размер ущерба: {0} руб.", Util.FormatCurrency(item.AmountOfDamage))
            End If

            rClaim.comment = sbComment.ToString

            rClaim.author = WorkspaceState.CurrentUser.Id

            tDataSet.CreditorClaim.AddCreditorClaimRow(rClaim)

            CreditorClaimBO.Create(tDataSet, "", Nothing)
        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о требовании в РЖП", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Создание записи в Требование
    ''' </summary>
    Private Shared Sub ProcessClaim(ByRef item As RegistryBuildingImportInfo,
                                    ByRef creditorIds As Dictionary(Of String, Guid),
                                    ByRef claimLines As Dictionary(Of String, Long),
                                    ByRef claimGroups As Dictionary(Of Guid, ClaimNumbers), ByVal claimUniqueKey As String _
                                    , ByVal queue As Byte, ByVal part As Byte)
        ' Handles queue 10 claims, both part 2 and part 4 damage claims. Unlike the other overload
        ' it sets claim_sum, canvote and commitment, takes date_in from DateOfClaim, and leaves
        ' the reason without a date.
        Try
            Dim tDataSet As New CreditorRegistryDS
            Dim tRowCreditor As CreditorRegistryDS.CreditorRegistryRow
            Dim tRowClaim As CreditorRegistryDS.CreditorClaimRow
            Dim numbers As ClaimNumbers
            Dim claimExists As Boolean

            ' In both found cases the record is loaded by id into tDataSet, so the record row sits
            ' at index 0.
            If (creditorIds.ContainsKey(claimUniqueKey)) Then
                CreditorRegistryBO.GetById(creditorIds(claimUniqueKey), tDataSet, Nothing)
                item.CreditorId = creditorIds(claimUniqueKey)
            Else
                'ищем кредитора в реестре по объекту, контакту, очереди и части
                Dim creditorDs =
                    CreditorRegistryBO.GetRegistryByBuildingAndContactId(_manProcId, item.BuildingId, item.ContactId,
                                                                         queue, part)
                If (creditorDs.CreditorRegistry.Count > 0) Then
                    item.CreditorId = creditorDs.CreditorRegistry(0).registry_id
                    creditorIds.Add(claimUniqueKey, item.CreditorId)
                    CreditorRegistryBO.GetById(item.CreditorId, tDataSet, Nothing)
                Else
                    ' A new record row goes into the still empty tDataSet, so it becomes the row
                    ' at index 0 below.
                    item.CreditorId = Guid.NewGuid()
                    creditorIds.Add(claimUniqueKey, item.CreditorId)
                    Create_CreditorRegistry(tDataSet, item, queue, part, claimLines)
                End If
            End If

            tRowCreditor = tDataSet.CreditorRegistry(0)

            tRowClaim = CreditorClaimBO.NewCreditorClaimRow(tDataSet)
            tRowClaim.claim_id = Guid.NewGuid()
            tRowClaim.root_id = tRowClaim.claim_id
            tRowClaim.registry_id = tRowCreditor.registry_id

            numbers = New ClaimNumbers()
            claimExists = False
            If (item.IsCoOwner) Then
                ' A damage claim groups by DamageClaimGroupId when one is given and otherwise
                ' falls back to ClaimGroupId. The caller passes DamageClaimGroups for part 4, so
                ' the group's damage claim does not take the main claim's numbers.
                If part = 4 Then
                    If (item.DamageClaimGroupId.HasValue) Then
                        tRowClaim.claim_group_id = item.DamageClaimGroupId.Value
                    Else
                        tRowClaim.claim_group_id = item.ClaimGroupId.Value
                    End If
                Else
                    tRowClaim.claim_group_id = item.ClaimGroupId.Value
                End If

                If (claimGroups.ContainsKey(tRowClaim.claim_group_id)) Then
                    numbers = claimGroups(tRowClaim.claim_group_id)
                    claimExists = True
                End If
            End If

            If (Not claimExists) Then
                ' For part 4, Guid.Empty is passed instead of the building id, so damage claim
                ' numbers and lines are not requested per building.
                numbers.Number = CreditorClaimBO.GetNextNumber(_manProcId, IIf(part = 4, Guid.Empty, _
                item.BuildingId), queue, Nothing)
                numbers.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId,
                                                                       queue, part,
                                                                       IIf(part = 4, Guid.Empty, _
                item.BuildingId), Nothing)
                If (item.IsCoOwner) Then
                    claimGroups.Add(tRowClaim.claim_group_id, numbers)
                End If
            End If

            ' Here the claim date sets both date_in and the included flag.
            If item.DateOfClaim.HasValue Then
                tRowClaim.date_in = item.DateOfClaim.Value
                tRowClaim.include = True
            End If

            tRowClaim.reason = _reasonForm
            If item.ClaimReasonDocumentDate.HasValue Then
                tRowClaim.claim = $"{item.ClaimReasonDocumentNumber} от {item.ClaimReasonDocumentDate.Value.ToShortDateString()}"
            Else
                tRowClaim.claim = item.ClaimReasonDocumentNumber
            End If
            If item.DateOfClaim.HasValue Then
                tRowClaim.claim_date = item.DateOfClaim.Value
            End If

            tRowClaim.claim_no = numbers.Number
            tRowClaim.number_line = numbers.NumberLine

            ' A damage claim carries the damage amount; every other claim carries ClaimSum.
            If part = 4 Then
                tRowClaim.claim_sum = item.AmountOfDamage
            Else
                tRowClaim.claim_sum = item.ClaimSum
            End If
            tRowClaim.canvote = True
            tRowClaim.datetime_added = DateTime.Now

            'Основание
            If part = 4 Then
                tRowClaim.commitment = "Убытки"
            Else
                tRowClaim.commitment = "Договор"
            End If

            'comment - Комментарий для кредитора
            Dim sbComment As New Text.StringBuilder
            Dim tPremisesInfo = GetInfoOfPremise(item)
            ' Premise types whose value is below NonResidential count as residential, so this depends on
            ' the declaration order of Premise.PremiseTypeEnum.
            Dim bIsLivingCare = tPremisesInfo.PremiseType < Premise.PremiseTypeEnum.NonResidential

            ' The paid and unpaid lines, and the premise line, use residential or non-residential
            ' wording based on the parsed premise type.
            If (item.ClaimSumPaid > 0) Then sbComment.AppendFormat(
                "Сумма, уплаченная кредитором застройщику по договору, предусматривающему передачу {0} помещения и (или) стоимость переданного застройщику имущества в рублях: {1} руб.",
                If(bIsLivingCare, "жилого", "нежилого"), Util.FormatCurrency(item.ClaimSumPaid))
            If (item.ClaimSumUnpaid > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat(
                    "Размер неисполненных обязательств участника строительства перед застройщиком по договору, предусматривающему передачу {0} помещения, в рублях: {1} руб.",
                    If(bIsLivingCare, "жилого", "нежилого"), Util.FormatCurrency(item.ClaimSumUnpaid))
            End If
            If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
            sbComment.AppendFormat("Сведения о {0} помещении: {1}", If(bIsLivingCare, "жилом", "нежилом"),
                                   tPremisesInfo.ToRegistryFormulation())
            If (item.MarketPrice > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Рыночная цена: {0} руб.", Util.FormatCurrency(item.MarketPrice))
            End If
            If (item.CostDDU > 0) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Цена ДДУ: {0} руб.", Util.FormatCurrency(item.CostDDU))
            End If
            If (item.DateOfNotificationCreditor.HasValue) Then
                If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
                sbComment.AppendFormat("Дата уведомления дольщика: {0}",
                                       item.DateOfNotificationCreditor.Value.ToShortDateString())
            End If

            ' The building-passed and compensation lines are always written, so the comment is
            ' never empty.
            If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
            sbComment.AppendFormat("Дом {0}сдан", If(item.BuildingWasPassed, "", "не "))
            If (sbComment.Length > 0) Then sbComment.Append(vbCrLf)
            sbComment.AppendFormat("Компенсация: {0}", If(item.BuildingHasCompensation, "да", "нет"))

            tRowClaim.comment = sbComment.ToString

            tRowClaim.author = WorkspaceState.CurrentUser.Id

            tDataSet.CreditorClaim.AddCreditorClaimRow(tRowClaim)

            CreditorClaimBO.Create(tDataSet, "", Nothing)
        Catch ex As Exception
            Throw New Exception(
                $"Ошибка при создании записи о денежном требовании, часть очереди: {part.ToString}, ФИО: {item.CreditorName}",
                ex)
        End Try
    End Sub

    ''' <summary>
    ''' Проверка вида требования: задан и не является денежным
    ''' </summary>
    Private Shared Function IsClaimMonetary_(ByVal claimType As String) As Boolean
        ' ToLower uses the current culture. For example "Денежное требование" gives False, an
        ' empty or missing type gives False, and any other text gives True.
        Return Not String.IsNullOrEmpty(claimType) _
               AndAlso Not claimType.ToLower().Contains("денежное")
    End Function

    ''' <summary>
    ''' Сведения о помещении по данным импорта
    ''' </summary>
    Private Shared Function GetInfoOfPremise(ByVal importInfo As RegistryBuildingImportInfo) _
        As Premise.PremiseInfo
        ' Each numeric text is parsed with TryParse in the current culture; a failed parse gives
        ' Nothing rather than zero. Blank or whitespace-only text fields also become Nothing, and
        ' Part is always left empty.
        Dim roomsCount As Integer? = 0
        If Not Integer.TryParse(importInfo.RoomsCount, roomsCount) Then roomsCount = Nothing
        Dim square As Single? = 0
        If Not Single.TryParse(importInfo.BuildingSquare, square) Then square = Nothing
        Dim costDDU As Decimal? = 0
        If Not Decimal.TryParse(importInfo.CostDDU, costDDU) Then costDDU = Nothing
        Dim marketPrice As Decimal? = 0
        If Not Decimal.TryParse(importInfo.MarketPrice, marketPrice) Then marketPrice = Nothing

        Return New Premise.PremiseInfo() With {
            .PremiseType = Premise.PremiseTypeHelper.ParsePremiseType(importInfo.PremiseType),
            .RoomCount = roomsCount,
            .Floor = If(String.IsNullOrWhiteSpace(importInfo.BuildingLevel), Nothing, importInfo.BuildingLevel),
            .Section = If(String.IsNullOrWhiteSpace(importInfo.BuildingSection), Nothing, importInfo.BuildingSection),
            .Entrance = If(String.IsNullOrWhiteSpace(importInfo.BuildingEntrance), Nothing,
                           importInfo.BuildingEntrance),
            .PremiseNumber = If(String.IsNullOrWhiteSpace(importInfo.BuildingNumber), Nothing,
                                importInfo.BuildingNumber),
            .Part = Nothing,
            .Area = square,
            .ContractCost = costDDU,
            .MarketCost = marketPrice
        }
    End Function
End Class

End Namespace
