' Converts between contact database rows, creditor registry rows and the creditor objects
' КредиторФЛ (persons) and КредиторЮЛ (all other contact types), and produces JSON for contact and
' bank search. Reading goes through BuildCreditor, which picks a builder by type_id; writing goes
' through UpdateContactRow and UpdateCreditorRegistryRow. Paired helpers such as
' BuildAddress/ApplyAddress, ContactTypeToString/ContactTypeFromString and
' GetCategoryValue/GetCategoryKey map the same columns and strings in both directions, so a change
' to one side needs the matching change on the other. The passport category list is loaded once
' into a shared field and reused by both category lookups. The settings methods build a
' SearchSettings from the license token, product version and configured servers, and two methods
' call the remote requisites client and log its failures instead of passing them on.
Imports System.Text.RegularExpressions
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Search
Imports OBVEVO.Domain.Creditor
Imports OBVEVO.Common
Imports OBVEVO.Analytics.Serialization
Imports gartaro.valvinia.rbnk
Imports log4net
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
    Public Class CreditorMapper
        ''' <summary>
        ''' Shared cache behind PassportCategories. It is filled on the first read and never reset,
        ''' so categories added later are not seen by this class.
        ''' </summary>
        Private Shared _passportCategories As List(Of KeyValue)
        Private Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(CreditorMapper))

        ''' <summary>
        ''' With no registryRow, the builders take address and bank from the contact. With a
        ''' registryRow, the builders skip both; the address is then still built from the contact,
        ''' but the bank comes from the registry row. The returned creditor always has Адрес set,
        ''' which UpdateContactRow relies on.
        ''' </summary>
        Public Shared Function BuildCreditor(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, Optional registryRow As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = Nothing) As Кредитор
            Dim useContactData As Boolean = registryRow Is Nothing
            Dim result As Кредитор = Nothing
            ' Only PERSON goes to the person builder. Every other type, including court, bank and
            ' tax, becomes a КредиторЮЛ whose Тип comes from ContactTypeToString.
            If contact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.PERSON) Then
                result = BuildPersonCreditor(contact, useContactData, useContactData)
            Else
                result = BuildCompanyCreditor(contact, useContactData, useContactData)
            End If
            If Not useContactData Then
                ' The registry's creditor_bank_* columns take the place of the contact's own bank
                ' columns for this creditor.
                result.БанковскиеАтрибуты = BuildRegistryBank(registryRow, False)
                result.Адрес = New АдресКредитора() With {
                    .Фактический = BuildAddress(contact, False),
                    .Почтовый = BuildAddress(contact, True)
                }
            End If
            Return result
        End Function

        '''<summary>Список типов документов</summary>
        Private Shared ReadOnly Property PassportCategories As List(Of KeyValue)
            Get
                ' Lazy load on first access. Both GetCategoryValue and GetCategoryKey go through
                ' this property.
                If _passportCategories Is Nothing Then
                    _passportCategories = New AccountCategoryCash().PassportCategories.Cast(Of KeyValue)().ToList()
                End If
                Return _passportCategories
            End Get
        End Property

        '''<summary>Получить тип документа для контрагента в строковом значении</summary>
        '''<param name="categoryId">ИД типа документа</param>
        '''<returns>Тип документа контрагента</returns>
        Public Shared Function GetCategoryValue(ByVal categoryId As Guid) As String
            ' Finds the category by Guid key. An unknown id gives Nothing, the same result as a
            ' null passport_id in BuildPersonCreditor.
            Dim category = PassportCategories.FirstOrDefault(Function(item) item.Key = categoryId)
            ' CStr of Nothing stays Nothing, so callers get a null string rather than an empty
            ' one.
            Return CStr(If(category Is Nothing, Nothing, category.Value))
        End Function

        '''<summary>Получить тип документа для контрагента в бинарном значении</summary>
        '''<param name="categoryValue">Тип документа контрагента</param>
        '''<returns>ИД типа документа</returns>
        Private Shared Function GetCategoryKey(ByVal categoryValue As String) As Guid
            ' Reverse of GetCategoryValue: matches on the display text. If two categories share a
            ' text, the first one wins.
            Dim category = PassportCategories.FirstOrDefault(Function(item) item.Value = categoryValue)
            Dim result As Object = If(category Is Nothing, Nothing, CObj(category.Key))
            ' Return Nothing from a Guid function yields Guid.Empty. Unknown or null text
            ' therefore becomes Guid.Empty, and ApplyPersonCreditor writes that into passport_id.
            If result Is Nothing Then
                Return Nothing
            End If
            Return CType(result, Guid)
        End Function

        ''' <summary>
        ''' Maps person columns onto КредиторФЛ. withAddress and withBank add the nested address and
        ''' the bank block.
        ''' </summary>
        Private Shared Function BuildPersonCreditor(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, Optional withAddress As Boolean = False, Optional withBank As Boolean = False) As КредиторФЛ
            ' ДатаВыдачи is always set empty here. ApplyPersonCreditor prefixes the issuer text
            ' only when ДатаВыдачи is non-empty, so an unedited round trip writes passport_given
            ' back unchanged. A null date_birth becomes an empty string, which ApplyPersonCreditor
            ' turns back into a null column.
            Dim result As КредиторФЛ = New КредиторФЛ() With {
                .ContactId = contact.contact_id,
                .КонтактныеТелефоны = contact.phone,
                .ЭлектроннаяПочта = contact.email,
                .Тип = "natural",
                .Фамилия = contact.lastname,
                .Имя = contact.firstname,
                .Отчество = contact.middlename,
                .Паспорт = New ПаспортКредитора() With {
                    .Серия = contact.passport_series,
                    .Номер = contact.passport_number,
                    .ДатаВыдачи = "",
                    .КемВыдан = New КемВыданПаспорт() With {
                        .Текст = contact.passport_given
                    }
                },
                .ТипДокументаФизЛица = If(contact.Ispassport_idNull, Nothing, GetCategoryValue(contact.passport_id)),
                .ИНН = contact.inn,
                .ОГРН = contact.ogrn,
                .ДатаРождения = If(contact.Isdate_birthNull, String.Empty, contact.date_birth.ToShortDateString())
            }
            ' Builds the factual address from the primary columns and the postal address from the
            ' "2" columns.
            If withAddress Then
                result.Адрес = New АдресКредитора() With {
                    .Фактический = BuildAddress(contact, False),
                    .Почтовый = BuildAddress(contact, True)
                }
            End If

            If withBank Then
                ' Uses BuildContactBank, which may complete missing structured bank values from
                ' the linked bank contact.
                result.БанковскиеАтрибуты = BuildContactBank(contact, True)
            End If

            Return result
        End Function

        ''' <summary>
        ''' postal=True reads the post_index2/country2/region2/city2/a_address2/id_region_postal
        ''' set, and False reads the primary set. A null text column becomes an empty string, and a
        ''' null region id becomes 0.
        ''' </summary>
        Private Shared Function BuildAddress(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, Optional postal As Boolean = False) As Address
            Dim result As Address = New Address
            If postal Then
                result.PostIndex = If(contact.Ispost_index2Null, String.Empty, contact.post_index2)
                result.Country = If(contact.Iscountry2Null, String.Empty, contact.country2)
                result.Subject = If(contact.Isregion2Null, String.Empty, contact.region2)
                result.City = If(contact.Iscity2Null, String.Empty, contact.city2)
                result.Street = If(contact.Isa_address2Null, String.Empty, contact.a_address2)
                ' RegionCode 0 stands for a missing postal region id. ApplyAddress writes it back
                ' as a value, not as null.
                result.RegionCode = If(contact.Isid_region_postalNull, 0, contact.id_region_postal)
            Else
                result.PostIndex = If(contact.Ispost_indexNull, String.Empty, contact.post_index)
                result.Country = If(contact.IscountryNull, String.Empty, contact.country)
                result.Subject = If(contact.Isregion1Null, String.Empty, contact.region1)
                result.City = If(contact.IscityNull, String.Empty, contact.city)
                result.Street = If(contact.Isa_addressNull, String.Empty, contact.a_address)
                result.RegionCode = If(contact.Isid_regionNull, 0, contact.id_region)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Writes the same column sets that BuildAddress reads, with no null handling. An empty
        ''' string or 0 is stored as is.
        ''' </summary>
        Private Shared Sub ApplyAddress(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, ByVal contactAddress As Address, Optional ByVal postal As Boolean = False)
            If (postal) Then
                contact.post_index2 = contactAddress.PostIndex
                contact.country2 = contactAddress.Country
                contact.region2 = contactAddress.Subject
                contact.city2 = contactAddress.City
                contact.a_address2 = contactAddress.Street
                contact.id_region_postal = contactAddress.RegionCode
            Else
                contact.post_index = contactAddress.PostIndex
                contact.country = contactAddress.Country
                contact.region1 = contactAddress.Subject
                contact.city = contactAddress.City
                contact.a_address = contactAddress.Street
                contact.id_region = contactAddress.RegionCode
            End If
        End Sub

        ''' <summary>
        ''' Maps a non-person contact onto КредиторЮЛ. The director's single text column is split
        ''' into surname, first name and patronymic.
        ''' </summary>
        Private Shared Function BuildCompanyCreditor(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, Optional withAddress As Boolean = False, Optional withBank As Boolean = False) As КредиторЮЛ
            ' Splits on each single whitespace character, with at most 3 parts, so the third part
            ' keeps the rest. Example: "A B C D" gives "A", "B", "C D". "A  B" (two spaces) gives
            ' "A", "" and "B", so the first name comes out empty and the middle name "B".
            Dim regex As Regex = New Regex("\s")
            Dim directorNames = regex.Split(contact.director, 3)
            Dim lastname As String = String.Empty
            Dim firstname As String = String.Empty
            Dim middlename As String = String.Empty
            ' Regex.Split returns at least one element, so the surname is always taken. Missing
            ' parts stay String.Empty.
            If directorNames.Length > 0 Then
                lastname = directorNames(0).Trim()
            End If
            If directorNames.Length > 1 Then
                firstname = directorNames(1).Trim()
            End If
            If directorNames.Length > 2 Then
                middlename = directorNames(2).Trim()
            End If
            Dim result As КредиторЮЛ = New КредиторЮЛ() With {
                .ContactId = contact.contact_id,
                .Наименование = contact.ContactFullName,
                .СокращенноеНаименование = If(contact.IsshortnameNull, String.Empty, contact.shortname),
                .Руководитель = New РуководительКредитора() With {
                    .Фамилия = lastname,
                    .Имя = firstname,
                    .Отчество = middlename
                },
                .КонтактныеТелефоны = contact.phone,
                .ЭлектроннаяПочта = contact.email,
                .Тип = ContactTypeToString(contact.type_id),
                .ИНН = contact.inn,
                .ОГРН = contact.ogrn
            }

            If withAddress Then
                result.Адрес = New АдресКредитора() With {
                    .Фактический = BuildAddress(contact, False),
                    .Почтовый = BuildAddress(contact, True)
                }
            End If

            If withBank Then
                result.БанковскиеАтрибуты = BuildContactBank(contact, True)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Any id not listed, including PERSON, maps to "natural". ContactTypeFromString relies on
        ''' these exact strings to map back.
        ''' </summary>
        Private Shared Function ContactTypeToString(ByVal contactTypeId As Guid) As String
            Dim result As String
            Select Case contactTypeId
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COURT)
                    result = "court"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COMPANY)
                    result = "company"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Press)
                    result = "press"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Other)
                    result = "other"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.BANK)
                    result = "bank"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.TAX)
                    result = "tax"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COMMISSIONER)
                    result = "commissioner"
                Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.SelfRegulatoryOrganization)
                    result = "selfControl"
                Case Else
                    result = "natural"
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Flattens a contact into ContactSearchResult for JSON. Addresses appear both as formatted
        ''' text (AddressF, СorrespondenceAddress) and as Address objects.
        ''' </summary>
        Public Shared Function BuildContactSearchResult(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, Optional ByVal extended As Boolean = False)
            Dim FullAddress As String = StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Full)
            Dim FullCorrespondenceAddress As String = StringUtils.Address(contact.post_index2, contact.region2, contact.city2, contact.a_address2, StringUtils.AddressForm.Full)
            Dim bReq As BankRequisites
            ' Unlike BuildContactBank, this does not look up the linked bank contact, so an empty
            ' BIK or correspondent account stays empty here.
            If contact.bank_is_structured Then
                bReq = New BankStructured With {
                    .Bank = New Bank With {
                        .Name = contact.bank_name,
                        .BranchName = contact.bank_branch_name,
                        .BIK = contact.bank_bik,
                        .CorrespondentAccount = contact.bank_korrschet
                    },
                .Account = contact.bank_schet
            }
            Else
                bReq = New BankNonStructured With {
                    .Text = contact.bank_requisites
                }
            End If

            Dim shortname As String = String.Empty
            If Not contact.IsshortnameNull Then
                shortname = contact.shortname
            End If

            Dim shortTitle As String = String.Empty
            ' A person's title is the composed full name. For other types it is the lastname
            ' column, which holds the organisation name; ApplyCompanyNames and
            ' ApplyCompanyCreditor store the name there.
            If contact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.PERSON) Then
                Dim lastname As String = String.Empty
                Dim firstname As String = String.Empty
                Dim middlename As String = String.Empty
                If Not contact.IslastnameNull Then
                    lastname = contact.lastname
                End If
                If Not contact.IsfirstnameNull Then
                    firstname = contact.firstname
                End If
                If Not contact.IsmiddlenameNull Then
                    middlename = contact.middlename
                End If
                shortTitle = OBVEVO.Common.StringUtils.FullName(firstname, middlename, lastname)
            Else
                Dim lname As String = String.Empty
                If Not contact.IslastnameNull Then
                    lname = contact.lastname
                End If
                shortTitle = lname
            End If

            Dim passportType As String = ""
            ' In this method a null passport_id falls back to the AccountCategoryBO.PassportID
            ' category. BuildPersonCreditor leaves the type Nothing in the same case.
            If contact.Ispassport_idNull Then
                'Значение по умолчанию для физ. лиц в базе оказалось пустым. Заполнил
                passportType = GetCategoryValue(AccountCategoryBO.PassportID)
            Else
                passportType = GetCategoryValue(contact.passport_id)
            End If
            Return New ContactSearchResult With {
                .ShortTitle = shortTitle,
                .ShortName = shortname,
                .FirstName = contact.firstname,
                .LastName = contact.lastname,
                .MiddleName = contact.middlename,
                .Director = contact.director,
                .INN = contact.inn,
                .OGRN = contact.ogrn,
                .City = contact.city,
                .AddressF = FullAddress,
                .FactAdress = BuildAddress(contact, False),
                .СorrespondenceAddress = FullCorrespondenceAddress,
                .PostAddress = BuildAddress(contact, True),
                .Bank = bReq,
                .Id = contact.contact_id,
                .Region = contact.region1,
                .Phone = contact.phone,
                .PassportType = passportType,
                .PassportSeries = contact.passport_series,
                .PassportNumber = contact.passport_number,
                .PassportGiven = contact.passport_given,
                .ContactType = ContactTypeToString(contact.type_id)
        }
        End Function

        ''' <summary>
        ''' Bank contacts keep the BIK in the firstname column and the correspondent account in
        ''' middlename; BuildContactBank reads the same columns. IsStructured is always True here.
        ''' </summary>
        Public Shared Function BuildBankSearchResult(ByVal contact As OBVEVO.Data.ContactDS.ContactRow) As BankSearchResult
            Return New BankSearchResult With {
            .Id = contact.contact_id.ToString(),
            .ShortTitle = contact.ContactFullName,
            .INN = contact.inn,
            .OGRN = contact.ogrn,
            .City = contact.city,
            .Address = OBVEVO.Common.StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Full),
            .IsStructured = True,
            .BIK = contact.firstname,
            .CorrespondentAccount = contact.middlename
        }
        End Function

        ''' <summary>
        ''' A structured bank with an empty name, BIK or correspondent account is completed from the
        ''' linked bank contact (account_contact_id), which costs one extra database read. Each
        ''' non-empty value of the linked row then replaces this contact's, filled or not, so the
        ''' three come from one bank. For the name, shortname wins over ContactFullName. Branch and
        ''' account always come from this contact's own columns. Nothing is looked up when the link
        ''' is null or Guid.Empty.
        ''' </summary>
        Private Shared Function BuildContactBank(ByVal contact As OBVEVO.Data.ContactDS.ContactRow, ByVal includeDetails As Boolean) As БанкКредитора
            Dim tmpResult As БанкКредитора
            If contact.bank_is_structured Then
                Dim tmpName As String = contact.bank_name
                Dim tmpBIK As String = contact.bank_bik
                Dim tmpKor As String = contact.bank_korrschet

                If String.IsNullOrEmpty(tmpName) OrElse String.IsNullOrEmpty(tmpBIK) OrElse String.IsNullOrEmpty(tmpKor) Then
                    If Not (contact.Isaccount_contact_idNull OrElse contact.account_contact_id = Guid.Empty) Then
                        Dim tmpDs = ContactBO.GetById(contact.account_contact_id, Nothing, Nothing)
                        ' When the linked id finds no row, the contact's own values are kept, even
                        ' if they are empty.
                        If tmpDs.Contact.Count > 0 Then
                            Dim tmpRow = tmpDs.Contact(0)
                            If tmpRow.IsshortnameNull OrElse String.IsNullOrEmpty(tmpRow.shortname) Then
                                If Not (tmpRow.IsContactFullNameNull OrElse String.IsNullOrEmpty(tmpRow.ContactFullName)) Then
                                    tmpName = tmpRow.ContactFullName
                                End If
                            Else
                                tmpName = tmpRow.shortname
                            End If
                            If Not (tmpRow.IsfirstnameNull OrElse String.IsNullOrEmpty(tmpRow.firstname)) Then
                                tmpBIK = tmpRow.firstname
                            End If
                            If Not (tmpRow.IsmiddlenameNull OrElse String.IsNullOrEmpty(tmpRow.middlename)) Then
                                tmpKor = tmpRow.middlename
                            End If
                        End If
                    End If
                End If

                ' Only reached for structured contacts, so Структурировано is True in this object.
                ' Branch and account are never completed from the linked row.
                tmpResult = New БанкКредитора() With {
                    .Структурировано = contact.bank_is_structured,
                    .Банк = New РеквизитыБанка() With {
                        .Наименование = tmpName,
                        .Отделение = contact.bank_branch_name,
                        .БИК = tmpBIK,
                        .КорреспондентскийСчёт = tmpKor
                    },
                    .РасчётныйСчёт = contact.bank_schet
                }
            Else
                tmpResult = New БанкКредитора() With {
                    .Структурировано = contact.bank_is_structured,
                    .Текст = contact.bank_requisites
                }
            End If

            Return tmpResult
        End Function

        ''' <summary>
        ''' Registry counterpart of BuildContactBank. It reads only the creditor_bank_* columns and
        ''' never completes them from another contact. UpdateCreditorRegistryRow writes the same
        ''' columns back.
        ''' </summary>
        Private Shared Function BuildRegistryBank(ByVal registryRow As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow, ByVal includeDetails As Boolean) As БанкКредитора
            Dim tmpResult As БанкКредитора
            If Not registryRow.creditor_bank_is_structured Then
                tmpResult = New БанкКредитора() With {
                    .Структурировано = registryRow.creditor_bank_is_structured,
                    .Текст = registryRow.creditor_bank_requisites
                }
            Else
                tmpResult = New БанкКредитора() With {
                    .Структурировано = registryRow.creditor_bank_is_structured,
                    .Банк = New РеквизитыБанка() With {
                        .Наименование = registryRow.creditor_bank_name,
                        .Отделение = registryRow.creditor_bank_branch_name,
                        .БИК = registryRow.creditor_bank_bik,
                        .КорреспондентскийСчёт = registryRow.creditor_bank_korrschet
                    },
                    .РасчётныйСчёт = registryRow.creditor_bank_schet
                }
            End If

            Return tmpResult
        End Function

        ''' <summary>
        ''' Splits free address text into parts with Parser. Null or empty text returns Nothing
        ''' rather than an empty Address.
        ''' </summary>
        Public Shared Function ParseAddress(ByVal addressText As String) As Address
            If (String.IsNullOrEmpty(addressText)) Then
                Return Nothing
            End If
            Dim tmpAddress As New Address() With {
                .PostIndex = Parser.GetPostIndex(addressText),
                .Country = Parser.GetCountry(addressText),
                .Subject = Parser.GetRegion(addressText)
            }

            ' The region code comes from the parsed region text. The region text is then replaced
            ' by the canonical name for that code when a code is found.
            tmpAddress.RegionCode = RegionAddressHelper.CodeByRegion(tmpAddress.Subject, True)
            tmpAddress.City = Parser.GetCity(addressText)
            With tmpAddress
                If (Not String.IsNullOrEmpty(.RegionCode)) Then
                    .Subject = RegionAddressHelper.RegionByCode(.RegionCode)
                End If
                ' If the parser recognised none of index, country, region or city, the whole input
                ' is kept as Street so the text is not lost. Otherwise Street comes from
                ' GetAddressWithCountry.
                If (String.IsNullOrEmpty(.PostIndex) AndAlso String.IsNullOrEmpty(.Country) AndAlso String.IsNullOrEmpty(.Subject) AndAlso String.IsNullOrEmpty(.City)) Then
                    .Street = addressText
                Else
                    .Street = Parser.GetAddressWithCountry(addressText)
                End If
            End With

            Return tmpAddress
        End Function


        ''' <summary>
        ''' Keys are the ContactFull property names taken with NameOf, plus "contactType". A
        ''' missing, null or empty entry becomes String.Empty through GetDictionaryValue. id and
        ''' date_reg are always empty.
        ''' </summary>
        Public Shared Function ToContactFullFromDictionary(ByVal values As Dictionary(Of String, Object)) As ContactFull
            Dim result As ContactFull = New ContactFull()
            result.id = String.Empty
            result.address = GetDictionaryValue(values, NameOf(result.address))
            result.addressf = GetDictionaryValue(values, NameOf(result.addressf))
            result.date_reg = String.Empty
            result.fio = GetDictionaryValue(values, NameOf(result.fio))

            If (String.IsNullOrEmpty(result.fio)) Then
                Dim ct As String = GetDictionaryValue(values, "contactType")

                ' The dictionary marks persons as "person", whereas ToContactFullFromSearch
                ' compares against "natural", the string ContactTypeToString produces. A missing
                ' director only raises the info alert for a known non-person type.
                If (Not String.IsNullOrEmpty(ct) AndAlso ct <> "person") Then
                    Alert.Info(Nothing, "Данные о руководителе (уполномоченном представителе) заполнить не удалось, заполните данные вручную.")
                End If
            End If
            result.inn = GetDictionaryValue(values, NameOf(result.inn))
            result.ogrn = GetDictionaryValue(values, NameOf(result.ogrn))

            ' The region entry must convert to Integer. A non-numeric string makes CType throw
            ' InvalidCastException, which is logged, and region is left unset.
            If (values.ContainsKey(NameOf(result.region)) AndAlso Not String.IsNullOrEmpty(GetDictionaryValue(values, NameOf(result.region)))) Then
                Dim regionCode As Integer = -1

                Try
                    regionCode = CType(values(NameOf(result.region)), Integer)

                    result.region = RegionAddressHelper.RegionByCode(regionCode)
                Catch ex As InvalidCastException
                    Logger.ErrorFormat("Ошибка во время приведения код региона к числу, во время сохранения организации, полученной с сервиса mimelio.ru. Код региона: {0}", GetDictionaryValue(values, NameOf(result.region)))
                End Try

            End If
            result.stitle = GetDictionaryValue(values, NameOf(result.stitle))
            result.title = GetDictionaryValue(values, NameOf(result.title))

            Return result
        End Function

        ''' <summary>
        ''' Maps the postal (correspondence) address text to address and the factual text to
        ''' addressf. Director becomes fio.
        ''' </summary>
        Public Shared Function ToContactFullFromSearch(ByVal searchResult As ContactSearchResult) As ContactFull
            Dim result As ContactFull = New ContactFull()
            result.id = String.Empty
            result.address = searchResult.СorrespondenceAddress
            result.addressf = searchResult.AddressF
            result.date_reg = String.Empty
            result.fio = searchResult.Director

            If (String.IsNullOrEmpty(result.fio)) Then
                Dim ct As String = searchResult.ContactType

                If (Not String.IsNullOrEmpty(ct) AndAlso ct <> "natural") Then
                    Alert.Info(Nothing, "Данные о руководителе (уполномоченном представителе) заполнить не удалось, заполните данные вручную.")
                End If
            End If
            result.inn = searchResult.INN
            result.ogrn = searchResult.OGRN

            ' Region here is the region1 text of the contact. A value that is not numeric is
            ' taken as the region name.
            If (Not String.IsNullOrEmpty(searchResult.Region)) Then
                Dim regionCode As Integer = -1

                Try
                    ' Example: "77" is treated as a code and passed to RegionByCode, while a
                    ' region name that does not parse as a number is copied unchanged.
                    If Integer.TryParse(searchResult.Region, regionCode) Then
                        result.region = RegionAddressHelper.RegionByCode(regionCode)
                    Else
                        result.region = searchResult.Region
                    End If
                Catch ex As InvalidCastException
                    Logger.ErrorFormat("Ошибка во время приведения код региона к числу, во время сохранения организации, полученной с сервиса mimelio.ru. Код региона: {0}", searchResult.Region)
                End Try

            End If
            result.stitle = searchResult.ShortTitle
            result.title = searchResult.Title

            Return result

        End Function

        ''' <summary>
        ''' Returns the entry as text, or String.Empty when the dictionary is Nothing, the key is
        ''' absent, or the value converts to an empty or null string. A boxed number such as 77
        ''' converts to "77" and passes.
        ''' </summary>
        Private Shared Function GetDictionaryValue(ByVal values As Dictionary(Of String, Object), ByVal propertyName As String) As String
            Dim defValue As String = String.Empty
            Dim returnValue As String

            If (Not values Is Nothing AndAlso values.ContainsKey(propertyName) AndAlso Not String.IsNullOrEmpty(CType(values(propertyName), String))) Then
                returnValue = values(propertyName).ToString()
            Else
                returnValue = defValue
            End If

            Return returnValue
        End Function

        ''' <summary>
        ''' Order matters. The type-specific fields are written first, then both addresses, phone
        ''' and email, the bank when updateBank is set, and finally ИНН/ОГРН. That last step
        ''' replaces the inn/ogrn that ApplyCompanyCreditor took from contactFull.
        ''' </summary>
        Public Shared Sub UpdateContactRow(ByRef contact As ContactDS.ContactRow, ByVal contactFull As ContactFull, ByVal creditor As Кредитор, ByVal updateBank As Boolean)
            ' IsPhysical decides the cast, so the object must really be a КредиторФЛ or КредиторЮЛ
            ' to match, or CType throws.
            If (creditor.IsPhysical) Then
                ApplyPersonCreditor(contact, CType(creditor, КредиторФЛ))
            Else
                ApplyCompanyCreditor(contact, CType(creditor, КредиторЮЛ), contactFull)
            End If

            ' Needs creditor.Адрес and both of its addresses to be non-null. Creditors from
            ' BuildCreditor always carry them.
            ApplyAddress(contact, creditor.Адрес.Фактический, False)
            ApplyAddress(contact, creditor.Адрес.Почтовый, True)

            contact.phone = creditor.КонтактныеТелефоны
            contact.email = creditor.ЭлектроннаяПочта

            If updateBank Then
                contact.bank_is_structured = creditor.БанковскиеАтрибуты.Структурировано

                ' Only the columns for the current mode are written. Switching to text leaves the
                ' old structured columns in place, and switching to structured leaves the old
                ' bank_requisites text.
                If contact.bank_is_structured Then
                    contact.bank_name = creditor.БанковскиеАтрибуты.Банк.Наименование
                    contact.bank_branch_name = creditor.БанковскиеАтрибуты.Банк.Отделение
                    contact.bank_bik = creditor.БанковскиеАтрибуты.Банк.БИК
                    contact.bank_korrschet = creditor.БанковскиеАтрибуты.Банк.КорреспондентскийСчёт
                    contact.bank_schet = creditor.БанковскиеАтрибуты.РасчётныйСчёт
                Else
                    contact.bank_requisites = creditor.БанковскиеАтрибуты.Текст
                End If
            End If

            contact.inn = creditor.ИНН
            contact.ogrn = creditor.ОГРН
        End Sub

        ''' <summary>
        ''' A Nothing creditor leaves the row untouched. Otherwise the bank block follows the same
        ''' rule as in UpdateContactRow: only the columns for the current mode are written.
        ''' </summary>
        Public Shared Sub UpdateCreditorRegistryRow(ByRef registryRow As CreditorRegistryDS.CreditorRegistryRow, ByVal creditor As Кредитор)
            If (creditor Is Nothing) Then
                Return
            End If

            registryRow.creditor_bank_is_structured = creditor.БанковскиеАтрибуты.Структурировано

            If registryRow.creditor_bank_is_structured Then
                registryRow.creditor_bank_name = creditor.БанковскиеАтрибуты.Банк.Наименование
                registryRow.creditor_bank_branch_name = creditor.БанковскиеАтрибуты.Банк.Отделение
                registryRow.creditor_bank_bik = creditor.БанковскиеАтрибуты.Банк.БИК
                registryRow.creditor_bank_korrschet = creditor.БанковскиеАтрибуты.Банк.КорреспондентскийСчёт
                registryRow.creditor_bank_schet = creditor.БанковскиеАтрибуты.РасчётныйСчёт
            Else
                registryRow.creditor_bank_requisites = creditor.БанковскиеАтрибуты.Текст
            End If
        End Sub

        ''' <summary>
        ''' The official title and short title from contactFull are used only when both are present.
        ''' Otherwise ApplyCompanyNames keeps any existing name.
        ''' </summary>
        Private Shared Sub ApplyCompanyCreditor(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторЮЛ, ByVal contactFull As ContactFull)
            contact.type_id = ContactTypeFromString(creditor.Тип)

            If (Not IsNothing(contactFull)) Then
                contact.inn = contactFull.inn
                contact.ogrn = contactFull.ogrn

                If (Not String.IsNullOrEmpty(contactFull.title) AndAlso Not String.IsNullOrEmpty(contactFull.stitle)) Then
                    contact.lastname = contactFull.title
                    contact.ContactFullName = contactFull.title
                    contact.shortname = contactFull.stitle
                Else
                    ApplyCompanyNames(contact, creditor)
                End If
            Else
                ApplyCompanyNames(contact, creditor)
            End If

            Dim lastname As String = creditor.Руководитель.Фамилия
            Dim firstname As String = creditor.Руководитель.Имя
            Dim middlename As String = creditor.Руководитель.Отчество

            ' Stored as one text field. BuildCompanyCreditor splits it again on whitespace into
            ' three parts.
            contact.director = creditor.Руководитель.FullName
        End Sub

        ''' <summary>
        ''' The full name is set only when lastname is empty, so an existing organisation name is
        ''' not overwritten. shortname is set only from a non-empty short name.
        ''' </summary>
        Private Shared Sub ApplyCompanyNames(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторЮЛ)
            If String.IsNullOrEmpty(contact.lastname) Then
                contact.lastname = creditor.Наименование
                contact.ContactFullName = creditor.Наименование
            End If
            If (Not String.IsNullOrEmpty(creditor.СокращенноеНаименование)) Then
                contact.shortname = creditor.СокращенноеНаименование
            End If
        End Sub

        ''' <summary>
        ''' Inverse of ContactTypeToString. Any unrecognised string, including "natural" and
        ''' Nothing, maps to PERSON.
        ''' </summary>
        Private Shared Function ContactTypeFromString(ByVal contactType As String) As Guid
            Dim result As Guid
            Select Case contactType
                Case "court"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COURT)
                Case "company"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COMPANY)
                Case "press"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Press)
                Case "other"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Other)
                Case "bank"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.BANK)
                Case "tax"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.TAX)
                Case "commissioner"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.COMMISSIONER)
                Case "selfControl"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.SelfRegulatoryOrganization)
                Case Else ' "natural"
                    result = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.PERSON)
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Writes a person's fields. ContactFullName is recomposed from the creditor, and
        ''' passport_id goes through GetCategoryKey, so an unknown category text is stored as
        ''' Guid.Empty.
        ''' </summary>
        Private Shared Sub ApplyPersonCreditor(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторФЛ)
            contact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.PERSON)
            contact.lastname = creditor.Фамилия
            contact.firstname = creditor.Имя
            contact.middlename = creditor.Отчество
            contact.ContactFullName = creditor.FullName
            contact.passport_id = GetCategoryKey(creditor.ТипДокументаФизЛица)
            contact.passport_series = creditor.Паспорт.Серия
            contact.passport_number = creditor.Паспорт.Номер
            ' With a non-empty issue date D and issuer text T, this stores "D T". With an empty
            ' date, it stores T alone.
            contact.passport_given = If(String.IsNullOrEmpty(creditor.Паспорт.ДатаВыдачи), creditor.Паспорт.КемВыдан.Текст, creditor.Паспорт.ДатаВыдачи + " " + creditor.Паспорт.КемВыдан.Текст)
            ' An empty birth date clears the column to DB null, mirroring BuildPersonCreditor,
            ' which reads a null date back as an empty string.
            If Not String.IsNullOrEmpty(creditor.ДатаРождения) Then
                contact.date_birth = creditor.ДатаРождения
            Else
                contact.Setdate_birthNull()
            End If
        End Sub

        ''' <summary>
        ''' Without an inn, the search is a plain text search for banks. With an inn, it searches
        ''' the branches matching the query for that inn. Each row is shaped by
        ''' BuildBankSearchResult.
        ''' </summary>
        Public Shared Function FindBankJson(ByVal query As String, Optional ByVal inn As String = Nothing) As String
            Dim banks As ContactDS = Nothing
            If String.IsNullOrEmpty(inn) Then
                banks = ContactBO.FindBankByString(query, False)
            Else
                banks = ContactBO.FindBankBranch(query, inn, Nothing)
            End If
            ' Select is evaluated lazily while Json.NET enumerates it, so each row is mapped
            ' during serialization.
            Return JsonConvert.SerializeObject(banks.Contact.Select(Function(b) BuildBankSearchResult(b)))
        End Function

        Public Shared Function FindContactJson(ByVal query As String, ByVal onlyCompanies As Boolean) As String
            Return SerializeContacts(ContactBO.FindContactByString(query, onlyCompanies))
        End Function

        ''' <summary>
        ''' Every row is mapped with the default non-extended BuildContactSearchResult, then
        ''' serialized as one JSON array.
        ''' </summary>
        Public Shared Function SerializeContacts(ByVal contacts As ContactDS) As String
            Dim searchResults As List(Of ContactSearchResult) = New List(Of ContactSearchResult)

            For Each dbContact As OBVEVO.Data.ContactDS.ContactRow In contacts.Contact
                searchResults.Add(BuildContactSearchResult(dbContact))
            Next

            Return JsonConvert.SerializeObject(searchResults)
        End Function

        Public Shared Function GetSuggestSettingsJson() As String
            Dim searchSettings As SearchSettings = BuildSearchSettings()

            ' Replaces the default company URL with the suggest endpoint. %QUERY is left in the
            ' string as a placeholder, and regionCode is sent empty.
            searchSettings.SearchUrl = String.Format("{0}/egrip/suggest?token={1}&regionCode=&search=%QUERY&ver={2}", searchSettings.MimelioServer, searchSettings.Token, searchSettings.Version)

            Return JsonConvert.SerializeObject(searchSettings)
        End Function

        Public Shared Function GetSettingsJson() As String
            Return JsonConvert.SerializeObject(BuildSearchSettings())
        End Function

        Public Shared Function GetBankSearchSettingsJson() As String
            Dim searchSettings As SearchSettings = BuildSearchSettings()
            ' Bank search uses the RbnkLink server in place of the analytics server. This URL
            ' carries no token or version.
            searchSettings.MimelioServer = Settings.Instance.RbnkLink
            searchSettings.SearchUrl = String.Format("{0}/api-ama.php?action=select.banks&query=%QUERY&options[limit]=10", searchSettings.MimelioServer)
            Return JsonConvert.SerializeObject(searchSettings)
        End Function

        Public Shared Function GetBankCompanySettingsJson() As String
            Dim searchSettings As SearchSettings = BuildSearchSettings()

            ' Same query as the default company URL except that category is fixed to bank.
            searchSettings.SearchUrl = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=bank&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=", searchSettings.MimelioServer, searchSettings.Token, searchSettings.Version)

            Return JsonConvert.SerializeObject(searchSettings)
        End Function

        Public Shared Function GetFilialSettingsJson() As String
            Dim searchSettings As SearchSettings = BuildSearchSettings()

            searchSettings.MimelioServer = Settings.Instance.RbnkLink
            ' Besides %QUERY, this template also carries an %INN placeholder for the parent bank's
            ' inn.
            searchSettings.SearchUrl = String.Format("{0}/api-ama.php?action=select.filials&query=%QUERY&options[inn]=%INN&options[limit]=10", searchSettings.MimelioServer)

            Return JsonConvert.SerializeObject(searchSettings)
        End Function

        ''' <summary>
        ''' Any exception while reading the license leaves the token empty and sets SearchAvailable
        ''' to False. The URL is still built, with an empty auth_token.
        ''' </summary>
        Public Shared Function BuildSearchSettings() As SearchSettings
            Dim token As String = String.Empty
            Dim flag As Boolean = True
            Try
                token = LicenseManager2.CurrentLicense.license_id
            Catch ex As System.Exception
                flag = False
            End Try
            Dim ALinkAnalytics = Settings.Instance.ALinkAnalytics
            Dim ver = Settings.Instance.PRODUCT_VERSION_FULL
            Dim SearchUrl As String = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=", ALinkAnalytics, token, ver)
            ' Support counts as active while the maximum support date has not passed, or at any
            ' time on a trial host.
            Dim SupportActive As Boolean = WorkspaceState.MaxSupportDate >= DateTime.Now OrElse Launcher.Host.IsTrial
            Return New SearchSettings With {
                .SearchAvailable = flag,
                .Token = token,
                .SearchUrl = SearchUrl,
                .SupportIsActive = SupportActive,
                .MimelioServer = ALinkAnalytics,
                .Version = ver
            }
        End Function

        ''' <summary>
        ''' Looks up the OKATO of the region whose Code equals regionCode, with spaces removed, then
        ''' asks the remote client whether the inn belongs to a bank. A null inn is sent as empty,
        ''' and an unmatched region sends an empty OKATO.
        ''' </summary>
        Public Shared Function GetCreditorBankRequisites(ByVal inn As String, ByVal regionCode As String) As CreditorRequisiteResponse
            Dim contractNumber As String = LicenseManager2.DefaultContractNumber
            Dim regionOkato As String = String.Empty
            inn = If(String.IsNullOrEmpty(inn), String.Empty, inn)

            If (Not String.IsNullOrEmpty(regionCode)) Then
                Dim matchedRegion As RegionInfo = RegionAddressDictionary.AllAddressRegion.FirstOrDefault(Function(region) regionCode = region.Code)

                If (Not IsNothing(matchedRegion)) Then
                    regionOkato = matchedRegion.OKATO.Replace(" ", "")
                End If
            End If

            Try
                Dim rbnkClient As Client = New Client(Settings.Instance.RbnkLink)
                Dim requisites As Результат_запроса_реквизитов_банка_кредитора = rbnkClient.Получить_реквизиты_банка_кредитора(inn, regionOkato, contractNumber, Nothing)

                ' A reply counts only when the service confirms that the inn is a bank requisite.
                ' Otherwise, or on any exception, which is logged, the method returns Nothing.
                If (Not requisites Is Nothing AndAlso requisites.Предъявленный_ИНН_является_реквизитом_банка) Then
                    Return New CreditorRequisiteResponse() With {
                        .IsBankRequistites = requisites.Предъявленный_ИНН_является_реквизитом_банка,
                        .Requisites = New CreditorBankRequisites With {
                            .BIK = requisites.Реквизиты_банка_кредитора.БИК,
                            .CorrespondentAccount = requisites.Реквизиты_банка_кредитора.Корреспондентский_счет,
                            .BankName = requisites.Реквизиты_банка_кредитора.Наименование,
                            .BranchName = requisites.Реквизиты_банка_кредитора.Наименование_филиала,
                            .CurrentAccount = If(IsNothing(requisites.Реквизиты_банка_кредитора), Nothing, requisites.Реквизиты_банка_кредитора.Расчетный_счет)
                        }
                    }
                End If
            Catch ex As Exception
                Logger.Error(String.Format("Ошибка при получении реквизитов банка кредитора. Предъявленные ИНН: {0}, ОКАТО: {1}, Номер договора: {2}.", inn, regionOkato, contractNumber), ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Sends a bank creditor's settlement account to the remote client. The double Not
        ''' conditions reduce to this: Тип is "bank", the account is non-empty, and the debtor's
        ''' region resolves to an OKATO.
        ''' </summary>
        Public Shared Sub SaveBankRequisites(ByVal creditor As Кредитор, ByVal debtor As DeptorDS.DeptorRow)
            If ((Not (Not creditor.Тип = "bank"))) Then
                If ((Not (Not String.IsNullOrEmpty(creditor.БанковскиеАтрибуты.РасчётныйСчёт)))) Then
                    Dim regionOkato As String = String.Empty
                    If debtor.Isid_regionNull() = False Then
                        ' Formats the region id as two digits so that it can match
                        ' RegionInfo.Code. Example: 5 becomes "05".
                        Dim regionCode As String = debtor.id_region.ToString("D2")
                        Dim matchedRegion As RegionInfo = RegionAddressDictionary.AllAddressRegion.FirstOrDefault(Function(region) region.Code = regionCode)
                        If ((Not (Not matchedRegion Is Nothing))) Then
                            regionOkato = matchedRegion.OKATO.Replace(" ", "")
                        End If
                    End If
                    ' Without a resolved OKATO nothing is sent, so a debtor with no region or an
                    ' unknown region skips the save.
                    If ((Not (Not String.IsNullOrEmpty(regionOkato)))) Then
                        Dim rbnkClient As Client = New Client(Settings.Instance.RbnkLink)
                        Dim contractNumber As String = LicenseManager2.DefaultContractNumber
                        Dim creditorInn As String = If(String.IsNullOrEmpty(creditor.ИНН), String.Empty, creditor.ИНН)
                        Dim debtorInn As String = If(debtor.IsinnNull() OrElse String.IsNullOrEmpty(debtor.inn), String.Empty, debtor.inn)
                        Dim bankName As String = If(String.IsNullOrEmpty(creditor.БанковскиеАтрибуты.Банк.Наименование), String.Empty, creditor.БанковскиеАтрибуты.Банк.Наименование)
                        ' Only the remote call is guarded. Its failure is logged and not rethrown,
                        ' so saving the creditor is not interrupted.
                        Try
                            rbnkClient.Сохранить_реквизиты_банка_кредитора(creditorInn, regionOkato, contractNumber, creditor.БанковскиеАтрибуты.РасчётныйСчёт, bankName, debtorInn, Nothing)
                        Catch ex As Exception
                            Logger.Error("Ошибка отправке информации о р/c на сервер.", ex)
                        End Try
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
