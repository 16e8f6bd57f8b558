' Maps contact rows and creditor-registry rows to and from creditor objects (КредиторФЛ for
' persons, КредиторЮЛ for every other contact type), and builds search results, ContactFull
' records and JSON strings for search. Reading goes through CreateCreditor, which picks the person
' or legal builder by type_id and fills addresses and bank details from the contact row or from
' the registry row. Writing goes back through UpdateContactFromCreditor and
' UpdateCreditorBankFromCreditor. GetContactTypeName and GetContactTypeId, CreateAddress and
' ApplyAddress, and GetCategoryValue and GetCategoryKey are paired so that values survive a
' read-then-write round trip. A lazily filled shared list of passport categories is the only state
' kept between calls, and the remaining methods build search settings or call the rbnk Client for
' creditor bank requisites, logging its failures instead of throwing.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.ContactDS
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Search
Imports OBVEVO.Domain.Address
Imports OBVEVO.CreditorRegistry.Models
Imports gartaro.valvinia.rbnk
Imports OBVEVO.Data.DeptorDS
Imports OBVEVO.Common.StringUtils
Imports System.Text.RegularExpressions
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Domain.Creditor
Imports log4net

Namespace CreditorClaims
    Public Class ContactMapper

        ''' <summary>
        ''' Shared logger for the whole class; FindCreditorRequisites, SaveCreditorBankAccount and
        ''' the region-code conversions in CreateContactFullFromDictionary and ToContactFull write
        ''' their errors here instead of throwing them.
        ''' </summary>
        Private Shared Log As ILog = LogManager.GetLogger(GetType(ContactMapper))

        ''' <summary>
        ''' Backing store for PassportCategories; stays Nothing until the first lookup and is then
        ''' reused by every later call.
        ''' </summary>
        Private Shared _passportCategories As List(Of KeyValue)

        ''' <summary>
        ''' Builds a creditor from a contact and, when given, its registry row. Without a registry
        ''' row withoutRegistry is True and is passed as both ArbitrationMode and withBank, so the
        ''' builder fills addresses and bank details from the contact row itself. With a registry
        ''' row the builder skips both; bank details then come from the registry row and addresses
        ''' from the contact row, so the result always carries both Адрес and БанковскиеАтрибуты.
        ''' </summary>
        Public Shared Function CreateCreditor(организация As ContactRow, Optional rek As CreditorRegistryRow = Nothing) As Кредитор
            Dim withoutRegistry As Boolean = rek Is Nothing
            Dim creditor As Кредитор = Nothing
            ' Only the Person contact type yields a КредиторФЛ; every other type_id, including
            ' unknown ones, goes to the legal builder.
            If организация.type_id = DbCommon.GetGuid(DbCommon.ContactType.Person) Then
                creditor = CreateNaturalCreditor(организация, withoutRegistry, withoutRegistry)
            Else
                creditor = CreateLegalCreditor(организация, withoutRegistry, withoutRegistry)
            End If
            If Not withoutRegistry Then
                creditor.БанковскиеАтрибуты = CreateRegistryBankAccount(rek, False)
                creditor.Адрес = New АдресКредитора() With {.Фактический = CreateAddress(организация, False),
                                                            .Почтовый = CreateAddress(организация, True)}
            End If
            Return creditor
        End Function

        ''' <summary>
        ''' Loads the passport categories from AccountCategoryCash on first access and keeps them as
        ''' a list; categories added after that first load are not picked up by this cache.
        ''' </summary>
        Private Shared ReadOnly Property PassportCategories() As List(Of KeyValue)
            Get
                If _passportCategories Is Nothing Then
                    _passportCategories = New AccountCategoryCash().PassportCategories.Cast(Of KeyValue)().ToList()
                End If
                Return _passportCategories
            End Get
        End Property

        ''' <summary>
        ''' Looks up the display value for a category id by linear search; an unknown id gives
        ''' Nothing rather than an error. CreateNaturalCreditor and CreateContactSearchResult use it
        ''' to turn passport_id into text, and GetCategoryKey does the reverse lookup.
        ''' </summary>
        Public Shared Function GetCategoryValue(categoryId As Guid) As String
            Dim passportCategory = PassportCategories.FirstOrDefault(
                Function(n As KeyValue) n.Key = categoryId)
            ' CObj gives both branches of If the type Object so the Nothing branch is valid; CStr
            ' then yields Nothing for a missing category.
            Return CStr(If(passportCategory Is Nothing, Nothing, CObj(passportCategory.Value)))
        End Function

        ''' <summary>
        ''' Reverse of GetCategoryValue: returns the key of the first category whose value equals
        ''' the text. When nothing matches, Return Nothing in a Guid function yields Guid.Empty,
        ''' which UpdateNaturalContact then stores as passport_id.
        ''' </summary>
        Private Shared Function GetCategoryKey(categoryValue As String) As Guid
            Dim passportCategory = PassportCategories.FirstOrDefault(
                Function(n As KeyValue) n.Value = categoryValue)
            ' The key is boxed so a missing category can be told apart from a found key before it
            ' is unboxed to Guid.
            Dim Id As Object = If(passportCategory Is Nothing, Nothing, CObj(passportCategory.Key))
            If (Id Is Nothing) Then
                Return Nothing
            End If

            Return CType(Id, Guid)
        End Function

        ''' <summary>
        ''' Builds a КредиторФЛ from a person contact. Names, passport fields, phone, email, ИНН and
        ''' ОГРН are copied as they are; ДатаВыдачи is always empty, and the whole passport_given
        ''' text goes into КемВыдан.Текст, matching how UpdateNaturalContact joins date and issuer
        ''' into that one column. ArbitrationMode adds both addresses and withBank adds bank details
        ''' from the contact row.
        ''' </summary>
        Private Shared Function CreateNaturalCreditor(организация As ContactRow, Optional ArbitrationMode As Boolean = False, Optional withBank As Boolean = False) As КредиторФЛ
            ' ДатаРождения is written with ToShortDateString under the current culture, or empty
            ' when the column is null; UpdateNaturalContact parses it back with CDate, so both
            ' ends need the same culture settings. ТипДокументаФизЛица stays Nothing when
            ' passport_id is null.
            Dim creditor = New КредиторФЛ() With {.ContactId = организация.contact_id,
                                                  .КонтактныеТелефоны = организация.phone,
                                                  .ЭлектроннаяПочта = организация.email,
                                                  .Тип = ("natural"),
                                                  .Фамилия = организация.lastname,
                                                  .Имя = организация.firstname,
                                                  .Отчество = организация.middlename,
                                                  .Паспорт = New ПаспортКредитора() With {.Серия = организация.passport_series,
                                                                                          .Номер = организация.passport_number,
                                                                                          .ДатаВыдачи = (""),
                                                                                          .КемВыдан = New КемВыданПаспорт() With {.Текст = организация.passport_given}},
                                                  .ТипДокументаФизЛица = If(организация.Ispassport_idNull, Nothing, GetCategoryValue(организация.passport_id)),
                                                  .ИНН = организация.inn,
                                                  .ОГРН = организация.ogrn,
                                                  .ДатаРождения = If(организация.Isdate_birthNull, String.Empty, организация.date_birth.ToShortDateString())}

            ' The actual address comes from the primary address columns and the postal one from
            ' the columns ending in 2, through CreateAddress.
            If (ArbitrationMode) Then
                creditor.Адрес = New АдресКредитора() With {.Фактический = CreateAddress(организация, False),
                                                            .Почтовый = CreateAddress(организация, True)}
            End If
            If withBank Then
                creditor.БанковскиеАтрибуты = CreateContactBankAccount(организация, True)
            End If

            Return creditor
        End Function

        ''' <summary>
        ''' Builds an Address from one of two column sets: the flag selects the postal columns
        ''' (post_index2, country2, region2, city2, a_address2, id_region_postal), otherwise the
        ''' primary ones. Null text columns become empty strings and a null region id becomes "0",
        ''' so ApplyAddress can convert RegionCode back with CInt.
        ''' </summary>
        Private Shared Function CreateAddress(организация As ContactRow, Optional объявленияэтоПочтовый As Boolean = False) As Address
            Dim Адрес = New Address()
            If (объявленияэтоПочтовый) Then
                Адрес.PostIndex = If(организация.Ispost_index2Null, String.Empty, организация.post_index2)
                Адрес.Country = If(организация.Iscountry2Null, String.Empty, организация.country2)
                Адрес.Subject = If(организация.Isregion2Null, String.Empty, организация.region2)
                Адрес.City = If(организация.Iscity2Null, String.Empty, организация.city2)
                Адрес.Street = If(организация.Isa_address2Null, String.Empty, организация.a_address2)
                Адрес.RegionCode = CStr(If(организация.Isid_region_postalNull, 0, организация.id_region_postal))
            Else
                Адрес.PostIndex = If(организация.Ispost_indexNull, String.Empty, организация.post_index)
                Адрес.Country = If(организация.IscountryNull, String.Empty, организация.country)
                Адрес.Subject = If(организация.Isregion1Null, String.Empty, организация.region1)
                Адрес.City = If(организация.IscityNull, String.Empty, организация.city)
                Адрес.Street = If(организация.Isa_addressNull, String.Empty, организация.a_address)
                Адрес.RegionCode = CStr(If(организация.Isid_regionNull, 0, организация.id_region))
            End If
            Return Адрес
        End Function

        ''' <summary>
        ''' Writes an Address back into the same column set CreateAddress reads, chosen by the same
        ''' flag. Every field is assigned, so empty strings replace earlier values; RegionCode goes
        ''' through CInt, so "0" from CreateAddress stores 0, while a non-numeric code such as an
        ''' empty string throws InvalidCastException.
        ''' </summary>
        Private Shared Sub ApplyAddress(ContactRowОбраза As ContactRow, адрес As Address, Optional объявленияэтоПочтовый As Boolean = False)
            If (объявленияэтоПочтовый) Then
                ContactRowОбраза.post_index2 = адрес.PostIndex
                ContactRowОбраза.country2 = адрес.Country
                ContactRowОбраза.region2 = адрес.Subject
                ContactRowОбраза.city2 = адрес.City
                ContactRowОбраза.a_address2 = адрес.Street
                ContactRowОбраза.id_region_postal = CInt(адрес.RegionCode)
            Else
                ContactRowОбраза.post_index = адрес.PostIndex
                ContactRowОбраза.country = адрес.Country
                ContactRowОбраза.region1 = адрес.Subject
                ContactRowОбраза.city = адрес.City
                ContactRowОбраза.a_address = адрес.Street
                ContactRowОбраза.id_region = CInt(адрес.RegionCode)
            End If
        End Sub

        ''' <summary>
        ''' Builds a КредиторЮЛ from any non-person contact. The director column is split into
        ''' surname, given name and patronymic, Тип comes from GetContactTypeName, and Наименование
        ''' is ContactFullName with shortname as the short name (empty when null). ArbitrationMode
        ''' and withBank add addresses and bank details from the row, as in CreateNaturalCreditor.
        ''' </summary>
        Private Shared Function CreateLegalCreditor(ContactRowОбраза As ContactRow, Optional ArbitrationMode As Boolean = False, Optional withBank As Boolean = False) As КредиторЮЛ

            ' Splits on single whitespace characters with a limit of three parts, so everything
            ' after the second separator stays in the third part: "A B C D" gives "A", "B" and "C
            ' D". Consecutive spaces give an empty part: "A  B" gives "A", "" and "B".
            Dim space_pattern = New Regex("\s")
            Dim Data = space_pattern.Split(ContactRowОбраза.director, 3)

            Dim director_F As String = String.Empty
            Dim director_I As String = String.Empty
            Dim director_O As String = String.Empty
            ' A director with no whitespace fills only the surname and the missing parts stay
            ' empty. Trim matters only for the third part, which can keep inner whitespace at its
            ' ends: "A B  C" gives " C", trimmed to "C".
            If (Data.Length > 0) Then
                director_F = Data(0).Trim()
            End If
            If (Data.Length > 1) Then
                director_I = Data(1).Trim()
            End If
            If (Data.Length > 2) Then
                director_O = Data(2).Trim()
            End If

            Dim creditor = New КредиторЮЛ() With {.ContactId = ContactRowОбраза.contact_id,
                                                  .Наименование = ContactRowОбраза.ContactFullName,
                                                  .СокращенноеНаименование = If(ContactRowОбраза.IsshortnameNull, String.Empty, ContactRowОбраза.shortname),
                                                  .Руководитель = New РуководительКредитора() With {.Фамилия = director_F,
                                                                                                    .Имя = director_I,
                                                                                                    .Отчество = director_O},
                                                  .КонтактныеТелефоны = ContactRowОбраза.phone,
                                                  .ЭлектроннаяПочта = ContactRowОбраза.email,
                                                  .Тип = (GetContactTypeName(ContactRowОбраза.type_id)),
                                                  .ИНН = ContactRowОбраза.inn,
                                                  .ОГРН = ContactRowОбраза.ogrn}
            If (ArbitrationMode) Then
                creditor.Адрес = New АдресКредитора() With {.Фактический = CreateAddress(ContactRowОбраза, False),
                                                            .Почтовый = CreateAddress(ContactRowОбраза, True)}
            End If
            If withBank Then
                creditor.БанковскиеАтрибуты = CreateContactBankAccount(ContactRowОбраза, True)
            End If
            Return creditor
        End Function

        ''' <summary>
        ''' Maps a contact type id to the type name used in creditor objects and search results.
        ''' Each known type is compared in turn; Person and any unrecognised id both end in
        ''' "natural". GetContactTypeId is the inverse and maps any unknown name back to Person.
        ''' </summary>
        Private Shared Function GetContactTypeName(Type_system_id_name As Guid) As String
            If (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.court)) Then
                Return ("court")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.company)) Then
                Return ("company")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.press)) Then
                Return ("press")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.other)) Then
                Return ("other")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.bank)) Then
                Return ("bank")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.tax)) Then
                Return ("tax")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.commissioner)) Then
                Return ("commissioner")
            ElseIf (Type_system_id_name = DbCommon.GetGuid(DbCommon.ContactType.SelfRegulatoryOrganization)) Then
                Return ("selfControl")
            Else
                Return ("natural")
            End If
        End Function

        ''' <summary>
        ''' Builds the search result for one contact, which ToContactFull can later turn into a
        ''' ContactFull. It carries both one-line formatted addresses from StringUtils.Address and
        ''' the structured addresses from CreateAddress, the bank details in structured or free-text
        ''' form, and the type name from GetContactTypeName.
        ''' </summary>
        Public Shared Function CreateContactSearchResult(организация As ContactRow, Optional extended As Boolean = False)
            ' AddressF uses the primary columns and СorrespondenceAddress the postal columns
            ' ending in 2; ToContactFull maps them to addressf and address.
            Dim AddressF = StringUtils.Address(организация.post_index,
                                               организация.region1,
                                               организация.city,
                                               организация.a_address,
                                               AddressForm.Full)

            Dim СorrespondenceAddress = StringUtils.Address(организация.post_index2,
                                                            организация.region2,
                                                            организация.city2,
                                                            организация.a_address2,
                                                            AddressForm.Full)

            ' bank_is_structured selects the shape: BankStructured with name, branch, BIK,
            ' correspondent account and account, or BankNonStructured with the free text in
            ' bank_requisites. No fallback to a linked bank contact is applied here, unlike in
            ' CreateContactBankAccount.
            Dim Bank As BankRequisites
            If (организация.bank_is_structured) Then
                Bank = New BankStructured() With {
                                                .Bank = New Bank() With {
                                                         .Name = организация.bank_name,
                                                         .BranchName = организация.bank_branch_name,
                                                         .BIK = организация.bank_bik,
                                                         .CorrespondentAccount = организация.bank_korrschet},
                                                .Account = организация.bank_schet
                                                }
            Else
                Bank = New BankNonStructured() With {
                    .Text = организация.bank_requisites
                }
            End If

            Dim ShortName As String = String.Empty
            If (Not организация.IsshortnameNull) Then
                ShortName = организация.shortname
            End If
            Dim ShortTitle = String.Empty
            Dim first_name As String
            Dim last_name As String
            Dim middle_name As String
            ' For a person the short title is composed by FullName from the three name parts, with
            ' null parts as empty strings. Other contact types keep their name in lastname
            ' (UpdateLegalContact and UpdateLegalContactNames write it there), so lastname alone
            ' becomes the short title.
            If (организация.type_id = DbCommon.GetGuid(DbCommon.ContactType.Person)) Then
                first_name = String.Empty
                last_name = String.Empty
                middle_name = String.Empty
                If (Not организация.IslastnameNull) Then last_name = организация.lastname
                If (Not организация.IsfirstnameNull) Then first_name = организация.firstname
                If (Not организация.IsmiddlenameNull) Then middle_name = организация.middlename
                ShortTitle = FullName(first_name, middle_name, last_name)
            Else
                Dim SortName As String = String.Empty
                If (Not организация.IslastnameNull) Then SortName = организация.lastname
                ShortTitle = SortName
            End If
            ' A null passport_id falls back to the category of AccountCategoryBO.PassportID,
            ' whereas CreateNaturalCreditor leaves the document type Nothing in that case.
            Dim PassportType = ""
            If (организация.Ispassport_idNull) Then
                PassportType = GetCategoryValue(AccountCategoryBO.PassportID)
            Else
                PassportType = GetCategoryValue(организация.passport_id)
            End If

            ' Region is the raw region1 text; ToContactFull later looks it up as a region code
            ' when it parses as an integer and keeps it as text otherwise.
            Dim Address As ContactSearchResult = New ContactSearchResult() With {.ShortTitle = ShortTitle,
                                                                                 .ShortName = ShortName,
                                                                                 .FirstName = организация.firstname,
                                                                                 .LastName = организация.lastname,
                                                                                 .MiddleName = организация.middlename,
                                                                                 .Director = организация.director,
                                                                                 .INN = организация.inn,
                                                                                 .OGRN = организация.ogrn,
                                                                                 .City = организация.city,
                                                                                 .AddressF = AddressF,
                                                                                 .FactAdress = CreateAddress(организация, False),
                                                                                 .СorrespondenceAddress = СorrespondenceAddress,
                                                                                 .PostAddress = CreateAddress(организация, True),
                                                                                 .Bank = Bank,
                                                                                 .Id = организация.contact_id,
                                                                                 .Region = организация.region1,
                                                                                 .Phone = организация.phone,
                                                                                 .PassportType = PassportType,
                                                                                 .PassportSeries = организация.passport_series,
                                                                                 .PassportNumber = организация.passport_number,
                                                                                 .PassportGiven = организация.passport_given,
                                                                                 .ContactType = GetContactTypeName(организация.type_id)
                                                                                }
            Return Address

        End Function

        ''' <summary>
        ''' Builds a bank search result from a bank contact. Bank contacts keep the BIK in firstname
        ''' and the correspondent account in middlename, the same columns CreateContactBankAccount
        ''' reads from a linked bank contact; IsStructured is always True and the address is
        ''' formatted from the primary columns.
        ''' </summary>
        Public Shared Function CreateBankSearchResult(организация As ContactRow) As BankSearchResult
            Dim Bank = New BankSearchResult() With {.Id = организация.contact_id.ToString(),
                                                    .ShortTitle = организация.ContactFullName,
                                                    .INN = организация.inn,
                                                    .OGRN = организация.ogrn,
                                                    .City = организация.city,
                                                    .Address = StringUtils.Address(организация.post_index,
                                                                                   организация.region1,
                                                                                   организация.city,
                                                                                   организация.a_address,
                                                                                   AddressForm.Full),
                                                    .IsStructured = True,
                                                    .BIK = организация.firstname,
                                                    .CorrespondentAccount = организация.middlename
                                                   }
            Return Bank
        End Function

        ''' <summary>
        ''' Builds the creditor's bank details from the contact row. In structured form, if bank
        ''' name, BIK or correspondent account is empty and account_contact_id points to a contact,
        ''' those three values are refilled from that linked contact; branch name and account number
        ''' always come from the row itself. In free-text form only bank_requisites is copied.
        ''' </summary>
        Private Shared Function CreateContactBankAccount(организация As ContactRow, ЭФРСБНастройка As Boolean) As БанкКредитора
            Dim Bank As БанкКредитора
            If (организация.bank_is_structured) Then
                Dim bank_name As String = организация.bank_name
                Dim bank_bik As String = организация.bank_bik
                Dim bank_korrschet As String = организация.bank_korrschet

                ' The fallback starts when any one of the three is empty, and then each is
                ' overwritten by the linked contact's value whenever that value is non-empty, even
                ' if the row's own value was set. Example: a row with a name but an empty BIK,
                ' linked to a contact with shortname, firstname and middlename filled, takes all
                ' three from the linked contact.
                If String.IsNullOrEmpty(bank_name) OrElse String.IsNullOrEmpty(bank_bik) OrElse String.IsNullOrEmpty(bank_korrschet) Then
                    If (Not организация.Isaccount_contact_idNull() AndAlso организация.account_contact_id <> Guid.Empty) Then
                        ' Loads the linked contact by id; an empty result leaves the row's own
                        ' values in place.
                        Dim organizacia_a = BO.ContactBO.GetById(организация.account_contact_id, Nothing)
                        If organizacia_a.Contact.Count > 0 Then
                            Dim organizacia_contact = organizacia_a.Contact(0)
                            ' The linked contact's shortname is preferred as bank name;
                            ' ContactFullName is used only when shortname is null or empty, and
                            ' when both are empty bank_name keeps the row's value.
                            If organizacia_contact.IsshortnameNull() OrElse String.IsNullOrEmpty(organizacia_contact.shortname) Then
                                If Not organizacia_contact.IsContactFullNameNull() AndAlso Not String.IsNullOrEmpty(organizacia_contact.ContactFullName) Then
                                    bank_name = organizacia_contact.ContactFullName
                                End If
                            Else
                                bank_name = organizacia_contact.shortname
                            End If

                            ' As in CreateBankSearchResult, a bank contact's firstname holds the
                            ' BIK and its middlename the correspondent account.
                            If Not organizacia_contact.IsfirstnameNull() AndAlso Not String.IsNullOrEmpty(organizacia_contact.firstname) Then
                                bank_bik = organizacia_contact.firstname
                            End If

                            If Not organizacia_contact.IsmiddlenameNull() AndAlso Not String.IsNullOrEmpty(organizacia_contact.middlename) Then
                                bank_korrschet = organizacia_contact.middlename
                            End If
                        End If

                    End If
                End If

                Bank = New БанкКредитора() With {.Структурировано = организация.bank_is_structured,
                                                 .Банк = New РеквизитыБанка() With {.Наименование = bank_name,
                                                                                    .Отделение = организация.bank_branch_name,
                                                                                    .БИК = bank_bik,
                                                                                    .КорреспондентскийСчёт = bank_korrschet},
                                                 .РасчётныйСчёт = организация.bank_schet}
            Else
                Bank = New БанкКредитора() With {.Структурировано = организация.bank_is_structured,
                                                 .Текст = организация.bank_requisites}
            End If
            Return Bank
        End Function

        ''' <summary>
        ''' Builds the creditor's bank details from the registry row's creditor_bank_* columns,
        ''' structured or free text according to creditor_bank_is_structured. There is no fallback
        ''' to a linked contact here; UpdateCreditorBankFromCreditor writes the same columns back.
        ''' </summary>
        Private Shared Function CreateRegistryBankAccount(реестр As CreditorRegistryRow, ЭФРСБНастройка As Boolean) As БанкКредитора
            Dim Bank As БанкКредитора
            If (реестр.creditor_bank_is_structured) Then
                Bank = New БанкКредитора() With {.Структурировано = реестр.creditor_bank_is_structured,
                                                 .Банк = New РеквизитыБанка() With {.Наименование = реестр.creditor_bank_name,
                                                                                    .Отделение = реестр.creditor_bank_branch_name,
                                                                                    .БИК = реестр.creditor_bank_bik,
                                                                                    .КорреспондентскийСчёт = реестр.creditor_bank_korrschet},
                                                 .РасчётныйСчёт = реестр.creditor_bank_schet}
            Else
                Bank = New БанкКредитора() With {.Структурировано = реестр.creditor_bank_is_structured,
                                                 .Текст = реестр.creditor_bank_requisites}
            End If
            Return Bank
        End Function

        ''' <summary>
        ''' Splits a one-line address into an Address using the Parser helpers; null or empty input
        ''' gives Nothing. The region text found by GetRegion is turned into a code with
        ''' CodeByRegion, and when a code is found Subject is replaced by the name RegionByCode
        ''' returns for that code.
        ''' </summary>
        Public Shared Function ParseAddress(адрес As String) As OBVEVO.Domain.Address.Address
            If String.IsNullOrEmpty(адрес) Then
                Return Nothing
            End If
            Dim Address As OBVEVO.Domain.Address.Address = New OBVEVO.Domain.Address.Address() With {.PostIndex = Parser.GetPostIndex(адрес),
                                                                                                       .Country = OBVEVO.Common.Parser.GetCountry(адрес),
                                                                                                       .Subject = OBVEVO.Common.Parser.GetRegion(адрес)
                                                                                                      }
            Address.RegionCode = RegionAddressHelper.CodeByRegion(Address.Subject, True)
            Address.City = Parser.GetCity(адрес)
            ' RegionCode is converted with CInt here, so any non-empty code that CodeByRegion
            ' returns has to be numeric.
            If Not String.IsNullOrEmpty(Address.RegionCode) Then
                Address.Subject = RegionAddressHelper.RegionByCode(CInt(Address.RegionCode))
            End If
            ' Street falls back to the whole input only when post index, country, region and city
            ' are all empty, so text the parser cannot split is still kept; otherwise Street is
            ' what GetAddressWithCountry returns.
            If String.IsNullOrEmpty(Address.PostIndex) AndAlso String.IsNullOrEmpty(Address.Country) AndAlso String.IsNullOrEmpty(Address.Subject) AndAlso String.IsNullOrEmpty(Address.City) Then
                Address.Street = адрес
            Else
                Address.Street = Parser.GetAddressWithCountry(адрес)
            End If
            Return Address
        End Function

        ''' <summary>
        ''' Builds a ContactFull from a dictionary of JSON values. Every value is read through
        ''' GetDictionaryValue, so missing, null or empty keys become empty strings, and id and
        ''' date_reg are always empty. When fio is empty and a contact type other than "person" is
        ''' given, the user is told to fill in the head's data by hand.
        ''' </summary>
        Public Shared Function CreateContactFullFromDictionary(ContactFromJson As Dictionary(Of String, Object)) As ContactFull
            Dim ContactFull = New ContactFull()
            ContactFull.id = String.Empty
            ContactFull.address = GetDictionaryValue(ContactFromJson, ("address"))
            ContactFull.addressf = GetDictionaryValue(ContactFromJson, ("addressf"))
            ContactFull.date_reg = String.Empty
            ContactFull.fio = GetDictionaryValue(ContactFromJson, ("fio"))
            If (String.IsNullOrEmpty(ContactFull.fio)) Then

                Dim ContactType As String = GetDictionaryValue(ContactFromJson, ("contactType"))

                If Not String.IsNullOrEmpty(ContactType) AndAlso ContactType <> "person" Then
                    Alert.Info(Nothing, "Данные о руководителе (уполномоченном представителе) заполнить не удалось, заполните данные вручную.")
                End If
            End If
            ContactFull.inn = GetDictionaryValue(ContactFromJson, "inn")
            ContactFull.ogrn = GetDictionaryValue(ContactFromJson, "ogrn")
            ' region is optional; when present it is converted with CInt and replaced by the
            ' region name from RegionByCode. A value CInt cannot convert throws
            ' InvalidCastException, which is logged and leaves ContactFull.region unset; only that
            ' exception type is caught.
            If ContactFromJson.ContainsKey("region") AndAlso Not String.IsNullOrEmpty(GetDictionaryValue(ContactFromJson, "region")) Then
                Dim region = -1
                Try
                    region = CInt(ContactFromJson("region"))
                    ContactFull.region = RegionAddressHelper.RegionByCode(region)
                Catch ex As InvalidCastException
                    Log.ErrorFormat("Ошибка во время приведения код региона к числу, во время сохранения организации, полученной с сервиса companies.example. Код региона: {0}", GetDictionaryValue(ContactFromJson, "region"))
                End Try
            End If
            ContactFull.stitle = GetDictionaryValue(ContactFromJson, ("stitle"))
            ContactFull.title = GetDictionaryValue(ContactFromJson, ("title"))

            Return ContactFull
        End Function

        ''' <summary>
        ''' Builds a ContactFull from a search result, the same shape
        ''' CreateContactFullFromDictionary builds from JSON. СorrespondenceAddress (postal columns)
        ''' becomes address, AddressF (primary columns) becomes addressf, and Director becomes fio.
        ''' Type names here come from GetContactTypeName, so the type that needs no warning is
        ''' "natural" rather than "person".
        ''' </summary>
        Public Shared Function ToContactFull(ContactFromJson As ContactSearchResult) As ContactFull
            Dim ContactFull = New ContactFull()
            ContactFull.id = String.Empty
            ContactFull.address = ContactFromJson.СorrespondenceAddress
            ContactFull.addressf = ContactFromJson.AddressF
            ContactFull.date_reg = String.Empty
            ContactFull.fio = ContactFromJson.Director
            If (String.IsNullOrEmpty(ContactFull.fio)) Then

                Dim ContactType As String = ContactFromJson.ContactType

                If Not String.IsNullOrEmpty(ContactType) AndAlso ContactType <> "natural" Then
                    Alert.Info(Nothing, "Данные о руководителе (уполномоченном представителе) заполнить не удалось, заполните данные вручную.")
                End If
            End If
            ContactFull.inn = ContactFromJson.INN
            ContactFull.ogrn = ContactFromJson.OGRN
            ' An empty Region leaves ContactFull.region unset.
            If Not String.IsNullOrEmpty(ContactFromJson.Region) Then
                Dim region = -1
                Try
                    ' Region holds the contact's region1 text: a numeric region code is looked up,
                    ' other text is taken as the region name.
                    If Integer.TryParse(ContactFromJson.Region, region) Then
                        ContactFull.region = RegionAddressHelper.RegionByCode(region)
                    Else
                        ContactFull.region = ContactFromJson.Region
                    End If
                Catch ex As InvalidCastException
                    Log.ErrorFormat("Ошибка во время приведения код региона к числу, во время сохранения организации, полученной с сервиса companies.example. Код региона: {0}", ContactFromJson.Region)
                End Try
            End If
            ' stitle is the ShortTitle from CreateContactSearchResult: the composed full name for
            ' persons, lastname for other types.
            ContactFull.stitle = ContactFromJson.ShortTitle
            ContactFull.title = ContactFromJson.Title

            Return ContactFull
        End Function

        ''' <summary>
        ''' Returns the value under Name as a string, or an empty string when the dictionary is
        ''' Nothing, the key is absent, or the value is Nothing or converts to an empty string.
        ''' Callers can therefore test the result with IsNullOrEmpty instead of checking the key
        ''' first.
        ''' </summary>
        Private Shared Function GetDictionaryValue(ContactFromJson As Dictionary(Of String, Object), Name As String) As String
            Dim empty = String.Empty
            Dim result As String
            If ContactFromJson IsNot Nothing AndAlso ContactFromJson.ContainsKey(Name) AndAlso
               Not String.IsNullOrEmpty(CStr(ContactFromJson(Name))) Then

                result = ContactFromJson(Name).ToString()
            Else
                result = empty
            End If
            Return result
        End Function

        ''' <summary>
        ''' Writes a creditor back into a contact row. The type-specific part goes first,
        ''' UpdateNaturalContact or UpdateLegalContact, the latter also getting the ContactFull;
        ''' DirectCast throws if IsPhysical disagrees with the creditor's class. Then both
        ''' addresses, phone and email are written, bank details only when ЭФРСБНастройка is set,
        ''' and ИНН and ОГРН last, so the creditor's values replace any taken from the ContactFull.
        ''' Адрес with both of its addresses must be set.
        ''' </summary>
        Public Shared Sub UpdateContactFromCreditor(ByRef организация As ContactRow, ЭФРСБОрганизации As ContactFull, кредитор As Кредитор, ЭФРСБНастройка As Boolean)
            If (кредитор.IsPhysical) Then
                UpdateNaturalContact(организация, DirectCast(кредитор, КредиторФЛ))
            Else
                UpdateLegalContact(организация, DirectCast(кредитор, КредиторЮЛ), ЭФРСБОрганизации)
            End If
            ApplyAddress(организация, кредитор.Адрес.Фактический, False)
            ApplyAddress(организация, кредитор.Адрес.Почтовый, True)
            организация.phone = кредитор.КонтактныеТелефоны
            организация.email = кредитор.ЭлектроннаяПочта
            If (ЭФРСБНастройка) Then
                организация.bank_is_structured = кредитор.БанковскиеАтрибуты.Структурировано
                ' Only the columns of the chosen form are written: switching to free text leaves
                ' the old structured columns in the row, and switching to structured leaves
                ' bank_requisites.
                If (организация.bank_is_structured) Then
                    организация.bank_name = кредитор.БанковскиеАтрибуты.Банк.Наименование
                    организация.bank_branch_name = кредитор.БанковскиеАтрибуты.Банк.Отделение
                    организация.bank_bik = кредитор.БанковскиеАтрибуты.Банк.БИК
                    организация.bank_korrschet = кредитор.БанковскиеАтрибуты.Банк.КорреспондентскийСчёт
                    организация.bank_schet = кредитор.БанковскиеАтрибуты.РасчётныйСчёт
                Else
                    организация.bank_requisites = кредитор.БанковскиеАтрибуты.Текст
                End If
            End If
            организация.inn = кредитор.ИНН
            организация.ogrn = кредитор.ОГРН
        End Sub

        ''' <summary>
        ''' Writes the creditor's bank details into the registry row's creditor_bank_* columns, the
        ''' reverse of CreateRegistryBankAccount. As in UpdateContactFromCreditor, only the columns
        ''' of the chosen form are written and the others keep their earlier values.
        ''' </summary>
        Public Shared Sub UpdateCreditorBankFromCreditor(ByRef реестр As CreditorRegistryRow, кредитор As Кредитор)
            реестр.creditor_bank_is_structured = кредитор.БанковскиеАтрибуты.Структурировано
            If (реестр.creditor_bank_is_structured) Then
                реестр.creditor_bank_name = кредитор.БанковскиеАтрибуты.Банк.Наименование
                реестр.creditor_bank_branch_name = кредитор.БанковскиеАтрибуты.Банк.Отделение
                реестр.creditor_bank_bik = кредитор.БанковскиеАтрибуты.Банк.БИК
                реестр.creditor_bank_korrschet = кредитор.БанковскиеАтрибуты.Банк.КорреспондентскийСчёт
                реестр.creditor_bank_schet = кредитор.БанковскиеАтрибуты.РасчётныйСчёт
            Else
                реестр.creditor_bank_requisites = кредитор.БанковскиеАтрибуты.Текст
            End If
        End Sub

        ''' <summary>
        ''' Sets type_id from the creditor's type name, then the names. With a ContactFull given,
        ''' its inn and ogrn are copied, and its title and stitle replace lastname, ContactFullName
        ''' and shortname only when both are non-empty; in every other case the names come from
        ''' UpdateLegalContactNames. The director column gets Руководитель.FullName.
        ''' </summary>
        Private Shared Sub UpdateLegalContact(ByRef организация As ContactRow, кредитор As КредиторЮЛ, ЭФРСБОрганисации As ContactFull)
            организация.type_id = GetContactTypeId(кредитор.Тип)

            If (Not IsNothing(ЭФРСБОрганисации)) Then
                организация.inn = ЭФРСБОрганисации.inn
                организация.ogrn = ЭФРСБОрганисации.ogrn
                If (Not String.IsNullOrEmpty(ЭФРСБОрганисации.title) AndAlso Not String.IsNullOrEmpty(ЭФРСБОрганисации.stitle)) Then
                    организация.lastname = ЭФРСБОрганисации.title
                    организация.ContactFullName = ЭФРСБОрганисации.title
                    организация.shortname = ЭФРСБОрганисации.stitle
                Else
                    UpdateLegalContactNames(организация, кредитор)
                End If
            Else
                UpdateLegalContactNames(организация, кредитор)
            End If
            Dim last_name As String = кредитор.Руководитель.Фамилия
            Dim first_name As String = кредитор.Руководитель.Имя
            Dim middle_name As String = кредитор.Руководитель.Отчество

            организация.director = кредитор.Руководитель.FullName
        End Sub

        ''' <summary>
        ''' Fills lastname and ContactFullName from Наименование only when lastname is empty, so an
        ''' existing name is kept; shortname is replaced only by a non-empty short name.
        ''' </summary>
        Private Shared Sub UpdateLegalContactNames(ByRef организация As ContactRow, кредитор As КредиторЮЛ)
            If (String.IsNullOrEmpty(организация.lastname)) Then
                организация.lastname = кредитор.Наименование
                организация.ContactFullName = кредитор.Наименование
            End If
            If (Not String.IsNullOrEmpty(кредитор.СокращенноеНаименование)) Then организация.shortname = кредитор.СокращенноеНаименование
        End Sub

        ''' <summary>
        ''' Inverse of GetContactTypeName. Any name not listed, including "natural", Nothing and an
        ''' empty string, maps to the Person type.
        ''' </summary>
        Private Shared Function GetContactTypeId(typeName As String) As Guid
            Select Case (typeName)
                Case "court"
                    Return DbCommon.GetGuid(DbCommon.ContactType.court)
                Case "company"
                    Return DbCommon.GetGuid(DbCommon.ContactType.company)
                Case "press"
                    Return DbCommon.GetGuid(DbCommon.ContactType.press)
                Case "other"
                    Return DbCommon.GetGuid(DbCommon.ContactType.other)
                Case "bank"
                    Return DbCommon.GetGuid(DbCommon.ContactType.bank)
                Case "tax"
                    Return DbCommon.GetGuid(DbCommon.ContactType.tax)
                Case "commissioner"
                    Return DbCommon.GetGuid(DbCommon.ContactType.commissioner)
                Case "selfControl"
                    Return DbCommon.GetGuid(DbCommon.ContactType.SelfRegulatoryOrganization)
                Case Else
                    Return DbCommon.GetGuid(DbCommon.ContactType.Person)
            End Select
        End Function

        ''' <summary>
        ''' Writes a person creditor into the row: type Person, name parts, ContactFullName from
        ''' FullName, passport fields and birth date. passport_id becomes Guid.Empty when the
        ''' document type text matches no category. passport_given joins ДатаВыдачи and
        ''' КемВыдан.Текст with a space when a date is given, so "D" and "T" give "D T"; with the
        ''' empty ДатаВыдачи set by CreateNaturalCreditor the issuer text goes back unchanged.
        ''' </summary>
        Private Shared Sub UpdateNaturalContact(ByRef организация As ContactRow, кредитор As КредиторФЛ)
            организация.type_id = DbCommon.GetGuid(DbCommon.ContactType.Person)
            организация.lastname = кредитор.Фамилия
            организация.firstname = кредитор.Имя
            организация.middlename = кредитор.Отчество
            организация.ContactFullName = кредитор.FullName
            организация.passport_id = GetCategoryKey(кредитор.ТипДокументаФизЛица)
            организация.passport_series = кредитор.Паспорт.Серия
            организация.passport_number = кредитор.Паспорт.Номер
            организация.passport_given = If(String.IsNullOrEmpty(кредитор.Паспорт.ДатаВыдачи), кредитор.Паспорт.КемВыдан.Текст, кредитор.Паспорт.ДатаВыдачи & " " & кредитор.Паспорт.КемВыдан.Текст)
            ' An empty birth date clears the column; otherwise CDate parses the text under the
            ' current culture and throws InvalidCastException when it is not a date.
            If (String.IsNullOrEmpty(кредитор.ДатаРождения)) Then
                организация.Setdate_birthNull()
            Else
                организация.date_birth = CDate(кредитор.ДатаРождения)
            End If
        End Sub

        ''' <summary>
        ''' Searches bank contacts by text, or branches of the bank with the given INN, and returns
        ''' the matches as a JSON array of BankSearchResult.
        ''' </summary>
        Public Shared Function FindBankJson(querystring As String, Optional bankInn As String = Nothing) As String

            Dim ds As ContactDS = Nothing

            ' With bankInn given, the branch search is used, otherwise the plain bank search.
            If String.IsNullOrEmpty(bankInn) Then
                ds = BO.ContactBO.FindBankByString(querystring, False)
            Else
                ds = BO.ContactBO.FindBankBranch(querystring, bankInn, Nothing)
            End If

            ' The projection is lazy; JsonConvert runs CreateBankSearchResult for each row while
            ' serialising.
            Dim s = ds.Contact.[Select](Function(n As ContactRow) CreateBankSearchResult(n))

            Return JsonConvert.SerializeObject(s)
        End Function

        ''' <summary>
        ''' Searches contacts by text, optionally limited to companies, and returns them as JSON
        ''' through SerializeContacts.
        ''' </summary>
        Public Shared Function FindContactJson(querystring As String, onlyCompanies As Boolean) As String
            Dim ds = ContactBO.FindContactByString(querystring, onlyCompanies)
            Return SerializeContacts(ds)
        End Function

        ''' <summary>
        ''' Turns every contact row into a ContactSearchResult in row order and serialises the list;
        ''' an empty table gives an empty JSON array.
        ''' </summary>
        Public Shared Function SerializeContacts(ds As OBVEVO.Data.ContactDS) As String

            Dim list As New List(Of ContactSearchResult)
            For Each item In ds.Contact
                list.Add(CreateContactSearchResult(item))
            Next
            Return JsonConvert.SerializeObject(list)
        End Function

        ''' <summary>
        ''' Returns the common search settings with SearchUrl replaced by the suggest endpoint on
        ''' the same server. %QUERY stays literal in the URL; nothing here substitutes it.
        ''' </summary>
        Public Shared Function GetSuggestSettingsJson() As String
            Dim settings As SearchSettings = CreateSearchSettings()
            settings.SearchUrl = String.Format("{0}/egrip/suggest?token={1}&regionCode=&search=%QUERY&ver={2}", settings.MimelioServer, settings.Token, settings.Version)
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary>
        ''' Returns CreateSearchSettings unchanged as JSON, with its company search URL whose
        ''' category option is empty.
        ''' </summary>
        Public Shared Function GetSearchSettingsJson() As String
            Return JsonConvert.SerializeObject(CreateSearchSettings())
        End Function

        ''' <summary>
        ''' Switches the server to the RbnkLink setting and the URL to its bank select action with a
        ''' limit of 10; token and version remain in the settings object but are not put into this
        ''' URL.
        ''' </summary>
        Public Shared Function GetBankSearchSettingsJson() As String
            Dim settings As SearchSettings = CreateSearchSettings()
            settings.MimelioServer = OBVEVO.Common.Settings.Instance.RbnkLink
            settings.SearchUrl = String.Format("{0}/api-ama.php?action=select.banks&query=%QUERY&options[limit]=10", settings.MimelioServer)
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary>
        ''' Same URL shape that CreateSearchSettings builds, except that options[category] is set to
        ''' bank.
        ''' </summary>
        Public Shared Function GetCompanySearchSettingsJson() As String
            Dim settings As SearchSettings = CreateSearchSettings()
            settings.SearchUrl = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=bank&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=", settings.MimelioServer, settings.Token, settings.Version)
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary>
        ''' Branch search on the RbnkLink server; besides %QUERY the URL carries a literal %INN
        ''' placeholder, and neither is substituted here.
        ''' </summary>
        Public Shared Function GetFilialSearchSettingsJson() As String
            Dim settings As SearchSettings = CreateSearchSettings()
            settings.MimelioServer = OBVEVO.Common.Settings.Instance.RbnkLink
            settings.SearchUrl = String.Format("{0}/api-ama.php?action=select.filials&query=%QUERY&options[inn]=%INN&options[limit]=10", settings.MimelioServer)
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary>
        ''' Builds the settings shared by all the search JSON methods: server from ALinkAnalytics,
        ''' version from PRODUCT_VERSION_FULL, token from the current license, and a default company
        ''' search URL. Any exception while reading the license leaves the token empty and marks
        ''' search unavailable, yet the URL is still built with the empty token. SupportIsActive is
        ''' True while the support end date has not passed or when the host is a trial.
        ''' </summary>
        Public Shared Function CreateSearchSettings() As SearchSettings

            Dim token As String = String.Empty
            Dim SearchAvailable = True
            Try
                token = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                SearchAvailable = False
            End Try
            Dim MimelioServer = OBVEVO.Common.Settings.Instance.ALinkAnalytics
            Dim ver = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
            Dim SearchUrl = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=",
                                          MimelioServer, token, ver)

            Dim SupportIsActive = WorkspaceState.MaxSupportDate >= Now OrElse Launcher.Host.IsTrial
            Return New SearchSettings() With {
                                            .SearchAvailable = SearchAvailable,
                                            .Token = token,
                                            .SearchUrl = SearchUrl,
                                            .SupportIsActive = SupportIsActive,
                                            .MimelioServer = MimelioServer,
                                            .Version = ver
                                            }
        End Function

        ''' <summary>
        ''' Asks the rbnk Client for a creditor's bank requisites and returns them, or Nothing.
        ''' favorite_region is matched exactly against each region's Code; when found, that region's
        ''' OKATO with spaces removed is sent, otherwise an empty OKATO. The contract number is
        ''' LicenseManager2.DefaultContractNumber.
        ''' </summary>
        Public Shared Function FindCreditorRequisites(Sum As String, favorite_region As String) As OBVEVO.Domain.Creditor.CreditorRequisiteResponse
            Dim NumberDogovor As String = LicenseManager2.DefaultContractNumber
            Dim OKATO As String = String.Empty

            ' A null Sum is sent as an empty string.
            Sum = If(String.IsNullOrEmpty(Sum), String.Empty, Sum)

            If (Not String.IsNullOrEmpty(favorite_region)) Then
                Dim region = OBVEVO.Data.RegionAddressDictionary.AllAddressRegion.FirstOrDefault(Function(n) favorite_region = n.Code)
                If (Not region Is Nothing) Then
                    OKATO = region.OKATO.Replace(" ", "")
                End If
            End If

            Try
                Dim Requisite As Результат_запроса_реквизитов_банка_кредитора = New gartaro.valvinia.rbnk.Client(OBVEVO.Common.Settings.Instance.RbnkLink).Получить_реквизиты_банка_кредитора(Sum, OKATO, NumberDogovor, Nothing)

                ' Nothing is returned when the service gives no answer or its
                ' Предъявленный_ИНН_является_реквизитом_банка flag is False, so any non-Nothing
                ' result has IsBankRequistites True.
                If (Requisite Is Nothing OrElse Requisite.Предъявленный_ИНН_является_реквизитом_банка = False) Then Return Nothing

                ' Each requisite field is Nothing when the response carries no
                ' Реквизиты_банка_кредитора object.
                Return New CreditorRequisiteResponse() With {
                                                            .IsBankRequistites = Requisite.Предъявленный_ИНН_является_реквизитом_банка,
                                                            .Requisites = New CreditorBankRequisites() With {
                                                                                                            .BIK = If(IsNothing(Requisite.Реквизиты_банка_кредитора), Nothing, Requisite.Реквизиты_банка_кредитора.БИК),
                                                                                                            .CorrespondentAccount = If(IsNothing(Requisite.Реквизиты_банка_кредитора), Nothing, Requisite.Реквизиты_банка_кредитора.Корреспондентский_счет),
                                                                                                            .BankName = If(IsNothing(Requisite.Реквизиты_банка_кредитора), Nothing, Requisite.Реквизиты_банка_кредитора.Наименование),
                                                                                                            .BranchName = If(IsNothing(Requisite.Реквизиты_банка_кредитора), Nothing, Requisite.Реквизиты_банка_кредитора.Наименование_филиала),
                                                                                                            .CurrentAccount = If(IsNothing(Requisite.Реквизиты_банка_кредитора), Nothing, Requisite.Реквизиты_банка_кредитора.Расчетный_счет)
                                                                                                            }
                                                            }
            Catch ex As Exception
                ' Any failure of the call or the mapping is logged with the values sent and turns
                ' into Nothing, so no exception reaches the caller from inside this block.
                Log.Error(String.Format("Ошибка при получении реквизитов банка кредитора. Предъявленные ИНН: {0}, ОКАТО: {1}, Номер договора: {2}.", Sum, OKATO, NumberDogovor), ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Sends a bank creditor's account to the rbnk service. It runs only for creditors of type
        ''' "bank" with a non-empty РасчётныйСчёт, and only when the debtor's region is found in the
        ''' region list; otherwise nothing is sent. Empty ИНН values and bank name are sent as empty
        ''' strings.
        ''' </summary>
        Public Shared Sub SaveCreditorBankAccount(creditor As Кредитор, debtor As DeptorRow)
            If (creditor.Тип = "bank" AndAlso Not String.IsNullOrEmpty(creditor.БанковскиеАтрибуты.РасчётныйСчёт)) Then
                'Получаем ОКАТО регион должника
                Dim regionId As String = String.Empty
                If Not debtor.Isid_regionNull() Then
                    ' id_region is padded to two digits to match the Code format of the region
                    ' list: 5 becomes "05".
                    Dim regionCode As String = debtor.id_region.ToString("D2")
                    Dim region = OBVEVO.Data.RegionAddressDictionary.AllAddressRegion.FirstOrDefault(Function(n) n.Code = regionCode)
                    If (Not region Is Nothing) Then
                        regionId = region.OKATO.Replace(" ", "")
                    End If
                End If

                ' Without a region OKATO nothing is sent.
                If Not String.IsNullOrEmpty(regionId) Then
                    Dim client As New gartaro.valvinia.rbnk.Client(OBVEVO.Common.Settings.Instance.RbnkLink)
                    Dim nomerDogovora As String = LicenseManager2.DefaultContractNumber
                    Dim inn = If(String.IsNullOrEmpty(creditor.ИНН), String.Empty, creditor.ИНН)
                    Dim ИННДолжника = If(debtor.IsinnNull OrElse String.IsNullOrEmpty(debtor.inn), String.Empty, debtor.inn)
                    Dim bankName = If(String.IsNullOrEmpty(creditor.БанковскиеАтрибуты.Банк.Наименование), String.Empty, creditor.БанковскиеАтрибуты.Банк.Наименование)

                    Try
                        'rbnk
                        client.Сохранить_реквизиты_банка_кредитора(inn, regionId, nomerDogovora, creditor.БанковскиеАтрибуты.РасчётныйСчёт, bankName, ИННДолжника, Nothing)
                    Catch ex As Exception
                        ' A failed send is only logged; the caller is not told.
                        Log.Error("Ошибка отправке информации о р/c на сервер.", ex)
                    End Try
                End If
            End If
        End Sub

    End Class
End Namespace
