' Imports a list of parsed registry rows into the creditor registry of one proceeding, identified
' by manProcId. For each row, ImportRegistry finds or creates a building by name and a contact by
' passport and full name. It then creates either a premise claim or a monetary claim, plus an
' extra monetary damage claim when a damage amount is present. Dictionaries local to one
' ImportRegistry call carry creditor IDs, creditor numbers, contact IDs and co-owner claim numbers
' from row to row, so later rows reuse what earlier rows found or created. The proceeding ID and
' the claim reason sit in shared fields that ImportRegistry sets first and the helpers read, so
' the helpers must not run before that. Each helper wraps its failure in an exception carrying its
' own message.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.RegistryBuilding
Imports OBVEVO.Domain.RegistryBuilding.Premise

Namespace App.Hashing
Public Class RegistryImporter

    ' Виды документа, удостоверяющего личность
    Private Shared ReadOnly PassportRfTypeId As New Guid("{0000012C-0000-0000-0000-000000000000}")
    Private Shared ReadOnly RomanSeriesDocumentTypeId As New Guid("{0000012E-0000-0000-0000-000000000000}")
    Private Shared ReadOnly OtherDocumentTypeId As New Guid("{00000136-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Shared state: ImportRegistry sets the proceeding ID through _manProcId before any helper
    ''' runs, and every helper that builds or numbers rows reads it from here. Because it is Shared,
    ''' each call of ImportRegistry overwrites the value that all helpers see.
    ''' </summary>
    Private Shared manProcIdValue As Guid
    Private Shared Property _manProcId As Guid
        Get
            Return manProcIdValue
        End Get
        Set(ByVal value As Guid)
            manProcIdValue = value
        End Set
    End Property
    ''' <summary>
    ''' Reason text passed to ImportRegistry. Premise claims append the claim date to it, while
    ''' monetary claims use it unchanged.
    ''' </summary>
    Private Shared claimReason As String

    ''' <summary>
    ''' Rows are processed strictly in list order, because lookups for later rows depend on the
    ''' dictionaries and the buildings dataset filled by earlier rows. Each info object is mutated:
    ''' BuildingId, BuildingNumberLine and ContactId are set here, and CreditorId is set in the
    ''' claim helpers. An empty list creates nothing and still returns the IDs of the proceeding's
    ''' existing buildings.
    ''' </summary>
    Public Shared Function ImportRegistry(ByVal importInfos As List(Of RegistryBuildingImportInfo), ByVal manProcId As Guid, ByVal reason As String) As List(Of Guid)

        _manProcId = manProcId
        claimReason = reason

        ' Premise, monetary and damage claims use different queue and part values, so one creditor
        ' gets a separate registry entry for each kind of claim in each building.
        Dim creditorIds As New Dictionary(Of String, Guid) ' ключ - Очередь - Часть очереди - номер объекта строительства - паспорт кредитора
        ' Unlike creditorIds, this key leaves out queue and part, so the creditor number is shared
        ' by all of a creditor's entries in one building.
        Dim creditorNumbers As New Dictionary(Of String, Long) ' ключ - номер объекта строительства + паспорт кредитора
        Dim contactIds As New Dictionary(Of String, Guid) ' ключ - паспорт кредитора - ID контрагента

        Dim premiseClaimNumbers As New Dictionary(Of Guid, ClaimNumbers) ' Ключ - ID группы, значение - основной номер и номер строки требования
        ' Kept apart from premiseClaimNumbers so that a damage claim's group ID never picks up the
        ' numbers of a main claim with the same group ID.
        Dim damageClaimNumbers As New Dictionary(Of Guid, ClaimNumbers) ' Ключ - ID группы, значение - основной номер и номер строки требования

        Dim buildings As BuildingDS = BuildingBO.GetByManProc(_manProcId)

        ' Fetched once and then counted up locally. For example, if it returns 7, the first two
        ' unknown building names become buildings 7 and 8.
        Dim nextBuildingNumber As Integer = BuildingBO.GetNextBuildingNumber(manProcId)

        For Each info In importInfos

            Dim isPremiseClaim As Boolean = IsPremiseClaimType(info.ClaimType) ' Признак: требование о передаче помещения (True) или денежное (False)
            ' A positive damage amount adds a second claim, for damages, from the same row,
            ' whatever the main claim type is.
            Dim hasDamage As Boolean = info.AmountOfDamage > 0


            ' Matching is by exact name against the buildings dataset, which CreateBuilding
            ' appends to. A later row with the same new name therefore finds the building created
            ' for the earlier row.
            Dim building As BuildingDS.BuildingRow = buildings.Building.FirstOrDefault(Function(v) v.name = info.BuildingName)
            If Not building Is Nothing Then
                info.BuildingId = building.building_id
                info.BuildingNumberLine = building.number
            Else
                ' Создаем новый объект строительства 
                info.BuildingId = Guid.NewGuid()
                info.BuildingNumberLine = nextBuildingNumber
                nextBuildingNumber += 1

                ' CreateBuilding saves right away, so the building exists before any claim that
                ' refers to it is created.
                CreateBuilding(info, buildings)
            End If


            ' Contacts are cached by CreditorPassportId, so each passport ID is looked up or
            ' created once per import. Later rows with that ID reuse the contact even if their
            ' name differs.
            If contactIds.ContainsKey(info.CreditorPassportId) Then
                info.ContactId = contactIds(info.CreditorPassportId)
            Else
                ' The database lookup needs both series and number; a row lacking either falls
                ' through to creating a new contact.
                If Not String.IsNullOrEmpty(info.PassportSeries) AndAlso Not String.IsNullOrEmpty(info.PassportNumber) Then

                    Dim contacts As ContactDS = ContactBO.GetContactByPassport(info.PassportSeries, info.PassportNumber)
                    If contacts.Contact.Count > 0 Then

                        ' Of the contacts with this passport, only one whose "Last First Middle"
                        ' name from FormatFullName equals CreditorName exactly is taken. A
                        ' passport match with a different name leads to a new contact.
                        Dim contact As ContactDS.ContactRow = contacts.Contact.FirstOrDefault(Function(v) FormatFullName(v.firstname, v.middlename, v.lastname) = info.CreditorName)
                        If Not contact Is Nothing Then
                            ' Нашли контрагента по паспорту и ФИО
                            info.ContactId = contact.contact_id
                            contactIds.Add(info.CreditorPassportId, info.ContactId)

                        End If

                    End If

                End If


                ' Reached when passport data was missing or no contact matched, both of which
                ' leave ContactId empty here.
                If info.ContactId = Guid.Empty Then
                    ' Создаем нового контрагента
                    info.ContactId = Guid.NewGuid()
                    contactIds.Add(info.CreditorPassportId, info.ContactId)
                    CreateContact(info)
                End If
            End If

            ' Очередь и часть очереди зависят от вида требования
            Dim queue As Byte = IIf(isPremiseClaim, 100, 10)
            ' The values differ per claim type (100/0 for premise, 10/2 for monetary). They feed
            ' both the registry key and the numbering calls inside the helpers.
            Dim part As Byte = IIf(isPremiseClaim, 0, 2)


            ' Создаем основное требование
            Dim key As String = String.Format("{0}-{1}_{2}_{3}", queue.ToString, part.ToString, info.BuildingNumberLine, info.CreditorPassportId)

            ' The key built above joins queue, part, building number and passport ID, e.g.
            ' "10-2_3_P" for a monetary claim in building 3. Both branches receive
            ' premiseClaimNumbers, so co-owner numbers for main claims are shared whatever the
            ' claim type.
            If isPremiseClaim Then
                ' требование о передаче помещения
                CreatePremiseClaim(info, creditorIds, creditorNumbers, premiseClaimNumbers, key, queue, part, manProcId)
            Else
                ' денежное требование
                CreateMonetaryClaim(info, creditorIds, creditorNumbers, premiseClaimNumbers, key, queue, part)
            End If

            If hasDamage Then
                ' Убытки
                queue = 10
                ' Damage claims always get queue 10 and part 4. CreateMonetaryClaim checks part 4
                ' to choose the damage sum, the damage group ID and numbering without the building
                ' ID.
                part = 4

                ' Создаем требование об убытках
                Dim damageKey As String = String.Format("{0}-{1}_{2}_{3}", queue.ToString, part.ToString, info.BuildingNumberLine, info.CreditorPassportId)
                CreateMonetaryClaim(info, creditorIds, creditorNumbers, damageClaimNumbers, damageKey, queue, part)

            End If
        Next


        Dim buildingTable As BuildingDS.BuildingDataTable = buildings.Building
        ' Returns the IDs of every row in the buildings dataset: those loaded for the proceeding
        ' plus those created in this import, not only the ones the rows referred to.
        Return buildingTable.Select(Function(v) v.building_id).ToList
    End Function
    ''' <summary>
    ''' Builds "Last First", plus " Middle" when a middle name is present, with each part trimmed.
    ''' For example, ("B", "C", "A") gives "A B C", which is the order in which CreateContact splits
    ''' CreditorName.
    ''' </summary>
    Private Shared Function FormatFullName(firstName As String, middleName As String, lastName As String) As String
        Dim builder As New Text.StringBuilder
        builder.AppendFormat("{0} {1}", lastName.Trim, firstName.Trim)
        If Not middleName Is Nothing AndAlso Not middleName = String.Empty Then
            builder.AppendFormat(" {0}", middleName.Trim)
        End If
        Return builder.ToString
    End Function
    ''' <summary>
    ''' Adds the row to the shared buildings dataset, so later lookups by name find it, then saves
    ''' that dataset through BuildingBO.Create.
    ''' </summary>
    Private Shared Sub CreateBuilding(info As RegistryBuildingImportInfo, buildingData As BuildingDS)
        Try
            Dim row As BuildingDS.BuildingRow = buildingData.Building.NewBuildingRow
            row.building_id = info.BuildingId
            row.manproc_id = _manProcId
            row.number = info.BuildingNumberLine
            row.name = info.BuildingName
            row.author = CreditorClaims.WorkspaceState.CurrentUser.Id
            buildingData.Building.AddBuildingRow(row)

            BuildingBO.Create(buildingData, Nothing)
            ' AcceptChanges marks the new row as unchanged, so it is no longer a pending addition
            ' when the same dataset goes to BuildingBO.Create for the next new building.
            buildingData.AcceptChanges()
        Catch ex As Exception
            Throw New Exception("Ошибка при создании объекта строительства", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one person contact from the row, saves it, and then logs it under the current
    ''' proceeding.
    ''' </summary>
    Private Shared Sub CreateContact(info As RegistryBuildingImportInfo)
        Try

            Dim contactData As New ContactDS

            Dim contact As ContactDS.ContactRow = contactData.Contact.NewContactRow
            contact.contact_id = info.ContactId
            contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)

            Dim genderFound As Boolean = False
            Dim isMale As Boolean, isFemale As Boolean

            Dim spaceRegex As New System.Text.RegularExpressions.Regex("\s")
            ' Splits on single whitespace characters into at most three parts: last name, first
            ' name, and the rest as middle name. For example, "A B C D" gives last "A", first "B",
            ' middle "C D"; a double space yields an empty part.
            Dim nameParts As String() = spaceRegex.Split(info.CreditorName, 3)
            If nameParts.Length > 2 Then
                contact.middlename = nameParts(2)
                ' Gender is taken from the middle name first, and from the last name only if that
                ' gave no answer.
                genderFound = OBVEVO.Common.StringUtils.CheckGenderByMiddleName(contact.middlename, isMale, isFemale)
            End If
            If nameParts.Length > 1 Then contact.firstname = nameParts(1)
            If nameParts.Length > 0 Then
                contact.lastname = nameParts(0)
                If Not genderFound Then genderFound = OBVEVO.Common.StringUtils.CheckGenderByLastName(contact.lastname, isMale, isFemale)
            End If
            ' Если определили пол по отчеству или фамилии, то задаем его
            If genderFound Then
                ' If both flags are set, the male assignment runs last and wins. When neither name
                ' decided, sex defaults to True, the value used for male.
                If isFemale Then contact.sex = False
                If isMale Then contact.sex = True
            Else
                contact.sex = True
            End If

            ' The address fills only the second set of address fields, and an empty address leaves
            ' them unset.
            FillAddress(contact, info.Address)

            contact.phone = info.PhoneNumber
            contact.bank_is_structured = False
            contact.bank_requisites = info.BankRequisites
            contact.email = info.Email
            ' The passport type must be decided before series and number are copied, because
            ' DefinePassportType may rewrite both on info.
            contact.passport_id = DefinePassportType(info)
            contact.passport_series = info.PassportSeries
            contact.passport_number = info.PassportNumber
            Dim passportDate As String = String.Empty
            If info.PassportDate.HasValue Then passportDate = info.PassportDate.Value.ToShortDateString
            ' passport_given holds the division code, followed by ", " and the short date when
            ' both exist. With no code it holds just the date, which may be empty.
            If String.IsNullOrEmpty(info.PassportCode) Then
                contact.passport_given = passportDate
            Else
                contact.passport_given = info.PassportCode
                If Not String.IsNullOrEmpty(passportDate) Then
                    contact.passport_given &= ", " & passportDate
                End If
            End If

            ' The row's ordinal number from the input file goes into the description, so the
            ' created contact can be traced back to its source line.
            contact.description = "Контрагент создан для импорта требований из excel, номер в файле по порядку {" & info.Number & "}"
            contact.author = CreditorClaims.WorkspaceState.CurrentUser.Id
            contactData.Contact.AddContactRow(contact)

            ContactBO.Create(contactData, Nothing)

            CreditorClaims.ContactController.AddLogsForDataSet(contactData, "Создана запись ", _manProcId, Nothing)
        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о контрагенте", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Splits a free-text address into post index, region, city and the rest, each capped at 255
    ''' characters by TrimToMaxLength. The parsers supply the parts, and each part is stripped only
    ''' where it stands at the start of what remains. The parts must therefore appear in that order
    ''' for the rest to lose them.
    ''' </summary>
    Private Shared Sub FillAddress(ByRef contact As ContactDS.ContactRow, address As String)
        ' address is passed ByVal, so trimming here changes only the local copy used below.
        TrimToMaxLength(address)
        If Not String.IsNullOrEmpty(address) Then
            ' This is a single pass, so ",,," becomes ",,"; leading separators are removed later
            ' anyway.
            address = address.Replace(",,", ",")

            Dim postIndex As String = OBVEVO.Common.Parser.GetPostIndex(address)
            TrimToMaxLength(postIndex)
            Dim region As String = OBVEVO.Common.Parser.GetRegion(address)
            TrimToMaxLength(region)
            Dim city As String = OBVEVO.Common.Parser.GetCity(address)
            TrimToMaxLength(city)

            ' Сохраняем остаток адреса без индекса, региона и города
            Dim rest As String = address
            ' Из строки удаляем запятые в начале
            Dim separatorRegex As New System.Text.RegularExpressions.Regex("^(\s*,\s*)+")
            ' Из строки удаляем почтовый индекс
            Dim postIndexRegex As New System.Text.RegularExpressions.Regex("^" & EscapeRegex(postIndex))
            ' For example, "123456, R, C, Street 1" with parsed parts "123456", "R" and "C" leaves
            ' "Street 1". An empty part gives the pattern "^", which removes nothing.
            rest = postIndexRegex.Replace(rest, "")
            rest = separatorRegex.Replace(rest, "")
            ' Из строки удаляем регион
            Dim regionRegex As New System.Text.RegularExpressions.Regex("^" & EscapeRegex(region))
            rest = regionRegex.Replace(rest, "")
            rest = separatorRegex.Replace(rest, "")
            ' Из строки удаляем город
            Dim cityRegex As New System.Text.RegularExpressions.Regex("^" & EscapeRegex(city))
            rest = cityRegex.Replace(rest, "")
            rest = separatorRegex.Replace(rest, "")

            contact.post_index2 = postIndex
            contact.city2 = city
            contact.region2 = region
            contact.a_address2 = rest
        End If
    End Sub
    ''' <summary>
    ''' Prefixes a fixed set of characters with a backslash so the parsed address parts can be used
    ''' as literal patterns. Backslash is replaced first; otherwise the backslashes added for the
    ''' other characters would be doubled. Characters outside the list pass through unchanged, and a
    ''' Nothing input yields an empty string.
    ''' </summary>
    Private Shared Function EscapeRegex(text As String) As String
        Dim builder As New Text.StringBuilder
        builder.Append(text)
        builder.Replace("\", "\\")
        builder.Replace(Chr(171), "\" & Chr(171))
        builder.Replace(Chr(187), "\" & Chr(187))
        builder.Replace("/", "\/")
        builder.Replace("(", "\(")
        builder.Replace(")", "\)")
        builder.Replace("?", "\?")
        builder.Replace("""", "\""")
        builder.Replace("|", "\|")
        builder.Replace(":", "\:")
        builder.Replace("*", "\*")
        builder.Replace("$", "\$")
        builder.Replace("^", "\^")
        builder.Replace("+", "\+")
        builder.Replace("[", "\[")
        builder.Replace("]", "\]")
        builder.Replace(".", "\.")
        Return builder.ToString
    End Function
    ' определяем  вид паспорта
    Private Shared Function DefinePassportType(ByRef info As RegistryBuildingImportInfo) As Guid
        ' Returns the first document type when PassportGiven is empty or PassportCode is exactly
        ' three digits, a hyphen and three digits, leaving series and number as given. Otherwise
        ' it parses PassportGiven. A Roman-numeral series such as "II-АБ 123456" gives the second
        ' type, with series "II-АБ" and number "123456". Any other text gives the third type, with
        ' the first run of up to three letter groups as the series.
        Dim passportCode As String = info.PassportCode
        Dim passportGiven As String = info.PassportGiven

        Dim codeRegex As New Text.RegularExpressions.Regex("^\d{3}-\d{3}$")

        Dim typeId As Guid
        ' A PassportCode of Nothing is matched as an empty string.
        Dim isCode As Boolean = codeRegex.IsMatch(If(passportCode, String.Empty))
        If String.IsNullOrEmpty(passportGiven) OrElse isCode Then
            typeId = PassportRfTypeId
        Else
            Dim romanSeriesRegex As New Text.RegularExpressions.Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]\s*\d+")
            Dim seriesRegex As Text.RegularExpressions.Regex
            If romanSeriesRegex.IsMatch(passportGiven) Then
                seriesRegex = New Text.RegularExpressions.Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]")
                typeId = RomanSeriesDocumentTypeId
            Else
                seriesRegex = New Text.RegularExpressions.Regex("[A-Za-zА-ЯЁа-яё]+\s*[A-Za-zА-ЯЁа-яё]*\s*[A-Za-zА-ЯЁа-яё]*")
                typeId = OtherDocumentTypeId
            End If
            info.PassportSeries = seriesRegex.Match(passportGiven).Value.ToString
            ' Replace removes every match, not only the first, so letters elsewhere are dropped
            ' too: "AB 123 CD" leaves " 123 ", which trimming turns into "123". The series is kept
            ' exactly as matched and is not trimmed.
            info.PassportNumber = seriesRegex.Replace(passportGiven, "").ToString
            TrimToMaxLength(info.PassportNumber)
        End If
        Return typeId

    End Function

    ''' <summary>
    ''' Null or empty text stays as it is. Anything else is trimmed and cut to its first 255
    ''' characters, so a 300-character value keeps 255.
    ''' </summary>
    Private Shared Sub TrimToMaxLength(ByRef text As String)
        If Not String.IsNullOrEmpty(text) Then
            text = text.Trim

            If text.Length > 255 Then text = text.Substring(0, 255)
        End If
    End Sub
    ''' <summary>
    ''' Adds a new creditor entry to registryData without saving it; both registry_id and root_id
    ''' take info.CreditorId. Callers then read the entry as CreditorRegistry(0), so registryData
    ''' must hold no earlier registry rows.
    ''' </summary>
    Private Shared Sub CreateCreditorRegistryRow(registryData As CreditorRegistryDS, info As RegistryBuildingImportInfo, queue As Byte, part As Byte, ByRef creditorNumbers As Dictionary(Of String, Long))
        Try
            Dim row As CreditorRegistryDS.CreditorRegistryRow = registryData.CreditorRegistry.NewCreditorRegistryRow()
            row.manproc_id = _manProcId
            row.registry_id = info.CreditorId
            row.root_id = info.CreditorId
            row.contact_id = info.ContactId
            row.building_id = info.BuildingId

            ' If this creditor already has a number in this building, that creditor_no is reused.
            ' Otherwise a new number is requested and cached. number_line below is requested anew
            ' for every entry.
            Dim numberKey As String = String.Format("{0}_{1}", info.BuildingNumberLine, info.CreditorPassportId)
            If creditorNumbers.ContainsKey(numberKey) Then
                row.creditor_no = creditorNumbers(numberKey)
            Else
                row.creditor_no = CreditorRegistryBO.GetNextAvailableCreditorNumberForBuilding(_manProcId, info.BuildingId, Nothing)
                creditorNumbers.Add(numberKey, row.creditor_no)
            End If

            row.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, info.BuildingId, Nothing)

            If info.CreditorDateIn.HasValue Then row.date_in = info.CreditorDateIn.Value
            row.queue = queue
            row.part = part
            row.name = info.CreditorName
            row.address = info.Address
            row.requisites = info.BankRequisites
            row.author = CreditorClaims.WorkspaceState.CurrentUser.Id
            registryData.CreditorRegistry.AddCreditorRegistryRow(row)
        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о кредиторе", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the creditor entry for the key, adds one premise claim row under it and saves
    ''' registryData through CreditorClaimBO.Create. The entry comes from the per-import cache by
    ''' key, else from a database lookup by proceeding, building, contact, queue and part, else it
    ''' is newly built. The last two outcomes are cached under the key.
    ''' </summary>
    Private Shared Sub CreatePremiseClaim(ByRef info As RegistryBuildingImportInfo, ByRef creditorIds As Dictionary(Of String, Guid), ByRef creditorNumbers As Dictionary(Of String, Long), ByRef claimNumbersByGroup As Dictionary(Of Guid, ClaimNumbers), key As String, queue As Byte, part As Byte, manProcId As Guid)
        Try
            Dim registryData As CreditorRegistryDS = New CreditorRegistryDS

            ' For a cached key the entry is loaded by ID into the fresh dataset. Otherwise the
            ' lookup result itself becomes registryData, so row 0 below is either the found entry
            ' or the one just added.
            If creditorIds.ContainsKey(key) Then
                ' Если такой кредитор уже внесен в реестр, то сохраняем только требование из строки 
                CreditorRegistryBO.GetById(creditorIds(key), registryData, Nothing)
                info.CreditorId = creditorIds(key)
            Else
                ' Сначала проверяем, возможно кредитор уже имеется в реестре
                registryData = CreditorRegistryBO.GetRegistryByBuildingAndContactId(manProcId, info.BuildingId, info.ContactId, queue, part)

                If registryData.CreditorRegistry.Count > 0 Then
                    ' Кредитор уже имеется
                    info.CreditorId = registryData.CreditorRegistry(0).registry_id
                Else
                    ' В первый раз встречаем такого кредитора - заводим новую запись в реестре и создаем требование
                    info.CreditorId = Guid.NewGuid

                    ' Сохраняем информацию о кредиторе
                    CreateCreditorRegistryRow(registryData, info, queue, part, creditorNumbers)
                End If

                creditorIds.Add(key, info.CreditorId)
            End If

            ' A newly added registry row gets no separate save here; it travels in registryData to
            ' CreditorClaimBO.Create together with the claim.
            Dim creditorRegistryRow As CreditorRegistryDS.CreditorRegistryRow = registryData.CreditorRegistry(0)
            Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(registryData)
            creditorClaimRow.claim_id = Guid.NewGuid()
            creditorClaimRow.root_id = creditorClaimRow.claim_id
            creditorClaimRow.registry_id = creditorRegistryRow.registry_id

            ' Проверяем, если требование долевое, то присваиваем ему номер основного требования и номер строки
            Dim claimNumbers As New ClaimNumbers
            ' Co-owner rows that share a ClaimGroupId also share one claim number and line. For
            ' example, the first such row gets Number 15 and NumberLine 42 from the BO and stores
            ' them under the group, and each later row reuses 15 and 42 without asking the BO.
            Dim coOwnerFound As Boolean = False
            If info.IsCoOwner Then
                creditorClaimRow.claim_group_id = info.ClaimGroupId.Value
                If claimNumbersByGroup.ContainsKey(creditorClaimRow.claim_group_id) Then
                    ' Требование с таким кодом уже было в реестрах, то переиспользуем номера 
                    claimNumbers = claimNumbersByGroup(creditorClaimRow.claim_group_id)
                    coOwnerFound = True
                End If
            End If
            If Not coOwnerFound Then
                ' Требование с таким кодом не было в реестрах, то создаем новые номера
                claimNumbers.Number = CreditorClaimBO.GetNextNumber(_manProcId, info.BuildingId, queue, Nothing)
                claimNumbers.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, part, info.BuildingId, Nothing)

                ' Если требование долевое, то сохраняем номера в коллекции
                If info.IsCoOwner Then claimNumbersByGroup.Add(creditorClaimRow.claim_group_id, claimNumbers)
            End If

            ' Only a row with a creditor date is marked as included, and that date becomes
            ' date_in.
            If info.CreditorDateIn.HasValue Then
                creditorClaimRow.date_in = info.CreditorDateIn.Value
                creditorClaimRow.include = True
            End If

            ' The claim date is appended to the shared reason after " от ", giving "R от <short
            ' date>" for reason R.
            If info.DateOfClaim.HasValue Then
                creditorClaimRow.reason = claimReason & " от " & info.DateOfClaim.Value.ToShortDateString
            Else
                creditorClaimRow.reason = claimReason
            End If

            ' Основание требования - договор или справка
            If info.ClaimReasonDocumentDate.HasValue Then
                creditorClaimRow.claim = info.ClaimReasonDocumentNumber & " от " & info.ClaimReasonDocumentDate.Value.ToShortDateString
            Else
                creditorClaimRow.claim = info.ClaimReasonDocumentNumber
            End If

            If info.DateOfClaim.HasValue Then creditorClaimRow.claim_date = info.DateOfClaim.Value

            creditorClaimRow.claim_no = claimNumbers.Number
            creditorClaimRow.number_line = claimNumbers.NumberLine
            creditorClaimRow.building_sum = info.ClaimSumPaid
            creditorClaimRow.building_rest = info.ClaimSumUnpaid

            ' The same PremiseInfo is stored twice: once as registry wording text and once as
            ' JSON.
            Dim premiseInfo As PremiseInfo = CreatePremiseInfo(info)
            creditorClaimRow.building_info = premiseInfo.ToRegistryFormulation()
            creditorClaimRow.building_premise_info = Newtonsoft.Json.JsonConvert.SerializeObject(premiseInfo)

            ' Comment lines are joined with CRLF, added only when text already exists. The house
            ' and compensation lines are always added, so the comment is never empty.
            Dim comment As New Text.StringBuilder

            If info.CostDDU > 0 Then
                comment.AppendFormat("Цена ДДУ: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.CostDDU))
            End If

            If info.ClaimSum > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Размер требования в рублях: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.ClaimSum))
            End If

            If info.MarketPrice > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Рыночная цена: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.MarketPrice))
            End If

            If info.DateOfNotificationCreditor.HasValue Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Дата уведомления дольщика: {0}", info.DateOfNotificationCreditor.Value.ToShortDateString)
            End If

            If comment.Length > 0 Then comment.Append(vbCrLf)
            comment.AppendFormat("Дом {0}сдан", IIf(info.BuildingWasPassed, "", "не "))

            If comment.Length > 0 Then comment.Append(vbCrLf)
            comment.AppendFormat("Компенсация: {0}", IIf(info.BuildingHasCompensation, "да", "нет"))

            ' The damage amount is noted here even though ImportRegistry also turns it into a
            ' separate claim.
            If info.AmountOfDamage > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Размер ущерба: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.AmountOfDamage))
            End If

            creditorClaimRow.comment = comment.ToString
            creditorClaimRow.author = CreditorClaims.WorkspaceState.CurrentUser.Id

            registryData.CreditorClaim.AddCreditorClaimRow(creditorClaimRow)

            CreditorClaimBO.Create(registryData, "", Nothing)

        Catch ex As Exception
            Throw New Exception("Ошибка при создании записи о требовании в РЖП", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the creditor entry like CreatePremiseClaim, except that a found entry is always
    ''' reloaded by ID into a fresh dataset, and the key is cached before a new entry is built. Part
    ''' 4 marks a damage claim: it changes the group ID, the numbering scope, the sum, the
    ''' commitment text and the error message.
    ''' </summary>
    Private Shared Sub CreateMonetaryClaim(ByRef info As RegistryBuildingImportInfo, ByRef creditorIds As Dictionary(Of String, Guid), ByRef creditorNumbers As Dictionary(Of String, Long), ByRef claimNumbersByGroup As Dictionary(Of Guid, ClaimNumbers), key As String, queue As Byte, part As Byte)
        Try
            Dim registryData As New CreditorRegistryDS
            Dim registryRow As CreditorRegistryDS.CreditorRegistryRow
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow
            Dim claimNumbers As ClaimNumbers

            If creditorIds.ContainsKey(key) Then
                ' Если такой кредитор уже внесен в реестр, то сохраняем только требование из строки 
                CreditorRegistryBO.GetById(creditorIds(key), registryData, Nothing)
                info.CreditorId = creditorIds(key)
            Else
                Dim existingData As CreditorRegistryDS = New CreditorRegistryDS

                ' Сначала проверяем, возможно кредитор уже имеется в реестре
                existingData = CreditorRegistryBO.GetRegistryByBuildingAndContactId(_manProcId, info.BuildingId, info.ContactId, queue, part)

                ' The lookup is by building, so an existing entry of this contact in the same
                ' queue and part is reused only for the same building.
                If existingData.CreditorRegistry.Count > 0 Then
                    ' Кредитор уже имеется
                    info.CreditorId = existingData.CreditorRegistry(0).registry_id
                    creditorIds.Add(key, info.CreditorId)
                    CreditorRegistryBO.GetById(info.CreditorId, registryData, Nothing)
                Else
                    ' В первый раз встречаем такого кредитора - заводим новую запись в реестре и создаем требование
                    info.CreditorId = Guid.NewGuid
                    creditorIds.Add(key, info.CreditorId)

                    ' Сохраняем информацию о кредиторе
                    CreateCreditorRegistryRow(registryData, info, queue, part, creditorNumbers)
                End If
            End If

            registryRow = registryData.CreditorRegistry(0)
            claimRow = CreditorClaimBO.NewCreditorClaimRow(registryData)
            claimRow.claim_id = Guid.NewGuid
            claimRow.root_id = claimRow.claim_id
            claimRow.registry_id = registryRow.registry_id

            ' Проверяем, если требование долевое, то присваиваем ему номер основного требования и номер строки
            claimNumbers = New ClaimNumbers
            Dim coOwnerFound As Boolean = False
            If info.IsCoOwner Then
                ' Damage claims use DamageClaimGroupId when it has a value and fall back to the
                ' main ClaimGroupId otherwise.
                If part = 4 AndAlso info.DamageClaimGroupId.HasValue Then
                    claimRow.claim_group_id = info.DamageClaimGroupId.Value
                Else
                    claimRow.claim_group_id = info.ClaimGroupId.Value
                End If

                If claimNumbersByGroup.ContainsKey(claimRow.claim_group_id) Then
                    ' Требование с таким кодом уже было в реестрах, то переиспользуем номера 
                    claimNumbers = claimNumbersByGroup(claimRow.claim_group_id)
                    coOwnerFound = True
                End If
            End If
            If Not coOwnerFound Then
                ' Требование с таким кодом не было в реестрах, то создаем новые номера
                claimNumbers.Number = CreditorClaimBO.GetNextNumber(_manProcId, IIf(part = 4, Guid.Empty, info.BuildingId), queue, Nothing)
                claimNumbers.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, part, IIf(part = 4, Guid.Empty, info.BuildingId), Nothing)

                ' Если требование долевое, то сохраняем номера в коллекции
                If info.IsCoOwner Then claimNumbersByGroup.Add(claimRow.claim_group_id, claimNumbers)
            End If

            ' Unlike premise claims, date_in and include here come from the claim date rather than
            ' the creditor date, and the reason carries no date.
            If info.DateOfClaim.HasValue Then
                claimRow.date_in = info.DateOfClaim.Value
                claimRow.include = True
            End If

            claimRow.reason = claimReason

            ' Основание требования - договор или справка
            If info.ClaimReasonDocumentDate.HasValue Then
                claimRow.claim = info.ClaimReasonDocumentNumber & " от " & info.ClaimReasonDocumentDate.Value.ToShortDateString
            Else
                claimRow.claim = info.ClaimReasonDocumentNumber
            End If

            If info.DateOfClaim.HasValue Then claimRow.claim_date = info.DateOfClaim.Value

            claimRow.claim_no = claimNumbers.Number
            claimRow.number_line = claimNumbers.NumberLine

            ' Damage claims take AmountOfDamage as their sum, and all other claims take ClaimSum.
            If part = 4 Then
                claimRow.claim_sum = info.AmountOfDamage
            Else
                claimRow.claim_sum = info.ClaimSum
            End If

            ' Every monetary claim is created able to vote and is stamped with the local time of
            ' creation.
            claimRow.canvote = True
            claimRow.datetime_added = Date.Now

            If part = 4 Then
                claimRow.commitment = "Убытки"
            Else
                claimRow.commitment = "Договор"
            End If

            Dim comment As New Text.StringBuilder
            Dim premiseInfo As PremiseInfo = CreatePremiseInfo(info)
            ' Residential means an enum value below PremiseTypeEnum.NonResidential, so this depends on the
            ' enum's order.
            Dim isResidential As Boolean = premiseInfo.PremiseType < PremiseTypeEnum.NonResidential

            ' The paid and unpaid sums go into the comment rather than into building columns. The
            ' wording picks the residential or non-residential form from the premise type.
            If info.ClaimSumPaid > 0 Then
                comment.AppendFormat("Сумма, уплаченная кредитором застройщику по договору, предусматривающему передачу {0} помещения и (или) стоимость переданного застройщику имущества в рублях: {1} руб.", If(isResidential, "жилого", "нежилого"), OBVEVO.Common.Util.FormatCurrency(info.ClaimSumPaid))
            End If

            If info.ClaimSumUnpaid > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Размер неисполненных обязательств участника строительства перед застройщиком по договору, предусматривающему передачу {0} помещения, в рублях: {1} руб.", If(isResidential, "жилого", "нежилого"), OBVEVO.Common.Util.FormatCurrency(info.ClaimSumUnpaid))
            End If

            If comment.Length > 0 Then comment.Append(vbCrLf)
            ' This line is always written, so every later line gets a CRLF before it.
            comment.AppendFormat("Сведения о {0} помещении: {1}", If(isResidential, "жилом", "нежилом"), premiseInfo.ToRegistryFormulation())

            If info.MarketPrice > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Рыночная цена: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.MarketPrice))
            End If

            If info.CostDDU > 0 Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Цена ДДУ: {0} руб.", OBVEVO.Common.Util.FormatCurrency(info.CostDDU))
            End If

            If info.DateOfNotificationCreditor.HasValue Then
                If comment.Length > 0 Then comment.Append(vbCrLf)
                comment.AppendFormat("Дата уведомления дольщика: {0}", info.DateOfNotificationCreditor.Value.ToShortDateString)
            End If

            If comment.Length > 0 Then comment.Append(vbCrLf)
            comment.AppendFormat("Дом {0}сдан", IIf(info.BuildingWasPassed, "", "не "))

            If comment.Length > 0 Then comment.Append(vbCrLf)
            comment.AppendFormat("Компенсация: {0}", IIf(info.BuildingHasCompensation, "да", "нет"))

            claimRow.comment = comment.ToString()
            claimRow.author = CreditorClaims.WorkspaceState.CurrentUser.Id

            registryData.CreditorClaim.AddCreditorClaimRow(claimRow)
            CreditorClaimBO.Create(registryData, "", Nothing)
        Catch ex As Exception
            ' The message includes the part and the creditor name so that a failing row can be
            ' located.
            Throw New Exception(String.Format("Ошибка при создании записи о денежном требовании, часть очереди: {0}, ФИО: {1}", part.ToString, info.CreditorName), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any non-empty claim type that does not contain "денежное" (monetary), in any letter case,
    ''' counts as a premise claim. "Денежное", Nothing and "" all give False.
    ''' </summary>
    Private Shared Function IsPremiseClaimType(claimType As String) As Boolean
        Return (Not String.IsNullOrEmpty(claimType) AndAlso Not claimType.ToLower.Contains("денежное"))
    End Function

    ''' <summary>
    ''' Converts the row's text fields into a PremiseInfo. Numbers that fail to parse and blank text
    ''' fields become Nothing rather than zero or empty text, and Part is always left as Nothing.
    ''' </summary>
    Private Shared Function CreatePremiseInfo(info As RegistryBuildingImportInfo) As PremiseInfo

        ' Преобразовываем строки в nullable-числа
        Dim rooms As System.Nullable(Of Integer) = 0
        ' Each nullable starts at 0 and is set to Nothing on a failed parse, so RoomsCount "2"
        ' gives 2 while "two" gives Nothing.
        If Not Integer.TryParse(info.RoomsCount, rooms) Then rooms = Nothing
        Dim area As System.Nullable(Of Single) = 0
        If Not Single.TryParse(info.BuildingSquare, area) Then area = Nothing
        Dim constuctPrice As System.Nullable(Of Decimal) = 0
        If Not Decimal.TryParse(info.CostDDU, constuctPrice) Then constuctPrice = Nothing
        Dim marketPrice As System.Nullable(Of Decimal) = 0
        If Not Decimal.TryParse(info.MarketPrice, marketPrice) Then marketPrice = Nothing

        ' Формируем информацию о помещении
        Return New PremiseInfo With {
            .PremiseType = PremiseTypeHelper.ParsePremiseType(info.PremiseType),
            .RoomCount = rooms,
            .Floor = If(String.IsNullOrWhiteSpace(info.BuildingLevel), Nothing, info.BuildingLevel),
            .Section = If(String.IsNullOrWhiteSpace(info.BuildingSection), Nothing, info.BuildingSection),
            .Entrance = If(String.IsNullOrWhiteSpace(info.BuildingEntrance), Nothing, info.BuildingEntrance),
            .PremiseNumber = If(String.IsNullOrWhiteSpace(info.BuildingNumber), Nothing, info.BuildingNumber),
            .Part = Nothing,
            .Area = area,
            .ContractCost = constuctPrice,
            .MarketCost = marketPrice
        }
    End Function

End Class
End Namespace
