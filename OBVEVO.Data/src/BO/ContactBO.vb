Imports System.Text
Imports System.Text.RegularExpressions
Imports OBVEVO.Data.ContactDSTableAdapters
Imports ContactRow = OBVEVO.Data.ContactDS.ContactRow

Namespace BO

    ''' <summary>
    ''' The contacts (Contact rows): reading, finding by name, INN, OGRN, BIK or passport, naming and
    ''' addressing, creating (also from a manager, a debtor or a team member), saving, deleting. A
    ''' person is named by last, first and middle name; an organization's full name is kept in
    ''' lastname and its short one in shortname.
    ''' </summary>
    Public NotInheritable Class ContactBO

        Private Shared ReadOnly PersonTypeId As Guid = DBCommon.GetGuid(DBCommon.ContactType.Person)
        Private Shared ReadOnly BankTypeId As Guid = DBCommon.GetGuid(DBCommon.ContactType.Bank)
        Private Shared ReadOnly SroTypeId As Guid = DBCommon.GetGuid(DBCommon.ContactType.SelfRegulatoryOrganization)

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ContactTableAdapter
            Return New ContactTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        ''' <summary>The contacts the condition finds, in a new data set.</summary>
        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As ContactDS
            Dim result As New ContactDS()
            Adapter().FillBy(result.Contact, condition, values)
            Return result
        End Function

        ''' <summary>A LIKE pattern that finds the text anywhere, in any letter case.</summary>
        Private Shared Function Containing(ByVal text As String) As String
            Return "%" & If(text, String.Empty).Trim().ToLower() & "%"
        End Function

        Private Const NameText As String = "LOWER(COALESCE(C.lastname, '') || ' ' || COALESCE(C.firstname, '') || ' ' || COALESCE(C.middlename, '') || ' ' || COALESCE(C.shortname, ''))"

#Region "Reading"

        Public Shared Function GetById(ByVal contactId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ContactDS
            Dim result As New ContactDS()
            Adapter(transaction, connection).FillById(result.Contact, contactId)
            Return result
        End Function

        ''' <summary>All contacts, or those the condition written by the caller finds.</summary>
        Public Shared Function GetAll(Optional ByVal filter As String = "", Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Adapter(transaction).FillByFilter(result.Contact, filter)
            Return result
        End Function

        ''' <summary>The contacts of a kind (contact type), other than the given one.</summary>
        Public Shared Function GetByTypeId(ByVal typeId As Guid, Optional ByVal exceptId As Guid = Nothing) As ContactDS
            Return Find("C.type_id = @p0 AND C.contact_id <> @p1 ORDER BY C.lastname", typeId, exceptId)
        End Function

        ''' <summary>The contacts that are not persons, other than the given one.</summary>
        Public Shared Function GetNotPhysical(ByVal exceptId As Guid) As ContactDS
            Return Find("(C.type_id IS NULL OR C.type_id <> @p0) AND C.contact_id <> @p1 ORDER BY C.lastname", PersonTypeId, exceptId)
        End Function

        ''' <summary>The contacts of a kind named so (short or full name); Nothing when there is none.</summary>
        Public Shared Function GetContactByNameByType(ByVal name As String, ByVal type As DBCommon.ContactType) As ContactDS
            Dim result As ContactDS = Find("C.type_id = @p0 AND (LOWER(C.lastname) = @p1 OR LOWER(C.shortname) = @p2)", DBCommon.GetGuid(type), name.Trim().ToLower(), name.Trim().ToLower())
            Return If(result.Contact.Count = 0, Nothing, result)
        End Function

        ''' <summary>The contacts whose name or INN holds the text (onlyCompanies: not persons).</summary>
        Public Shared Function FindContactByString(ByVal text As String, ByVal onlyCompanies As Boolean) As ContactDS
            Return Find("(" & NameText & " LIKE @p0 OR C.inn LIKE @p1)" & If(onlyCompanies, " AND (C.type_id IS NULL OR C.type_id <> @p2)", "") & " ORDER BY C.lastname",
                Containing(text), If(text, String.Empty).Trim() & "%", PersonTypeId)
        End Function

        Public Shared Function FindContactByName(ByVal name As String, ByVal limit As Integer) As ContactDS
            Return Limited(Find(NameText & " LIKE @p0 ORDER BY C.lastname", Containing(name)), limit)
        End Function

        Public Shared Function FindContactByNameAndType(ByVal name As String, ByVal typeId As Guid, ByVal limit As Integer) As ContactDS
            Return Limited(Find(NameText & " LIKE @p0 AND C.type_id = @p1 ORDER BY C.lastname", Containing(name), typeId), limit)
        End Function

        Public Shared Function FindContactByNameAndNotPerson(ByVal name As String, ByVal limit As Integer) As ContactDS
            Return Limited(Find(NameText & " LIKE @p0 AND (C.type_id IS NULL OR C.type_id <> @p1) ORDER BY C.lastname", Containing(name), PersonTypeId), limit)
        End Function

        Private Shared Function Limited(ByVal ds As ContactDS, ByVal limit As Integer) As ContactDS
            For Each row As ContactRow In ds.Contact.Skip(limit).ToList()
                ds.Contact.RemoveContactRow(row)
            Next
            Return ds
        End Function

        ''' <summary>The banks named so (exact: the whole name), or whose name, BIK or INN holds the text.</summary>
        Public Shared Function FindBankByString(ByVal text As String, Optional ByVal exact As Boolean = False) As ContactDS
            If exact Then Return Find("C.type_id = @p0 AND (LOWER(C.lastname) = @p1 OR LOWER(C.shortname) = @p2) ORDER BY C.lastname", BankTypeId, text.Trim().ToLower(), text.Trim().ToLower())
            Return Find("C.type_id = @p0 AND (" & NameText & " LIKE @p1 OR C.bank_bik LIKE @p2 OR C.inn LIKE @p3) ORDER BY C.lastname", BankTypeId, Containing(text), text.Trim() & "%", text.Trim() & "%")
        End Function

        ''' <summary>The branches of the bank with the INN (banks of that INN) whose name holds the text, other than the given one.</summary>
        Public Shared Function FindBankBranch(ByVal text As String, ByVal inn As String, ByVal exceptId As Guid) As ContactDS
            Return Find("C.type_id = @p0 AND C.inn = @p1 AND C.contact_id <> @p2 AND (" & NameText & " LIKE @p3 OR COALESCE(C.bank_branch_name, '') LIKE @p4) ORDER BY C.lastname",
                BankTypeId, inn, exceptId, Containing(text), "%" & If(text, String.Empty).Trim() & "%")
        End Function

        Public Shared Function GetByBIK(ByVal bik As String) As ContactDS
            Return Find("C.bank_bik = @p0 ORDER BY C.lastname", bik)
        End Function

        Public Shared Function ExistsByBIK(ByVal bik As String, ByVal exceptId As Guid) As Boolean
            Return Find("C.bank_bik = @p0 AND C.contact_id <> @p1", bik, exceptId).Contact.Count > 0
        End Function

        ''' <summary>The contacts named so (short or full name), other than the given one.</summary>
        Public Shared Function ExistsByName(ByVal name As String, Optional ByVal exceptId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Adapter(transaction).FillByName(result.Contact, name, exceptId)
            Return result
        End Function

        ''' <summary>The contacts with this short name, other than the given one.</summary>
        Public Shared Function ExistsByShortName(ByVal shortName As String, Optional ByVal exceptId As Guid = Nothing) As ContactDS
            Return Find("C.shortname = @p0 AND C.contact_id <> @p1", shortName, exceptId)
        End Function

        ''' <summary>The contacts with this INN, other than the given one.</summary>
        Public Shared Function ExistsByINN(ByVal inn As String, Optional ByVal exceptId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Adapter(transaction).FillByInn(result.Contact, inn, exceptId)
            Return result
        End Function

        Public Shared Function ExistsByOgrn(ByVal ogrn As String, Optional ByVal exceptId As Guid = Nothing) As ContactDS
            Return Find("C.ogrn = @p0 AND C.contact_id <> @p1", ogrn, exceptId)
        End Function

        ''' <summary>The contacts with this INN and OGRN (an empty one of the two is not compared).</summary>
        Public Shared Function ExistsByINNOGRN(ByVal inn As String, ByVal ogrn As String) As ContactDS
            Return Find("(@p0 = '' OR C.inn = @p1) AND (@p2 = '' OR C.ogrn = @p3) AND NOT (@p4 = '' AND @p5 = '')", If(inn, ""), inn, If(ogrn, ""), ogrn, If(inn, ""), If(ogrn, ""))
        End Function

        ''' <summary>The contacts named so with this INN (any INN when it is empty), other than the given one.</summary>
        Public Shared Function ExistsByNameINN(ByVal name As String, ByVal inn As String, Optional ByVal exceptId As Guid = Nothing) As ContactDS
            Dim byName As ContactDS = ExistsByName(name, exceptId)
            If Not String.IsNullOrEmpty(inn) Then
                For Each row As ContactRow In byName.Contact.Where(Function(c) Not c.IsinnNull() AndAlso c.inn <> String.Empty AndAlso c.inn <> inn).ToList()
                    byName.Contact.RemoveContactRow(row)
                Next
            End If
            Return byName
        End Function

        Public Shared Function GetContactByInn(ByVal inn As String) As ContactDS
            Return Find("C.inn = @p0 ORDER BY C.lastname", inn)
        End Function

        Public Shared Function GetContactByPassport(ByVal series As String, ByVal number As String) As ContactDS
            Return Find("C.passport_series = @p0 AND C.passport_number = @p1", series, number)
        End Function

        ''' <summary>The self-regulating organizations named so (short or full name).</summary>
        Public Shared Function GetSROByName(ByVal name As String) As ContactDS.ContactDataTable
            If String.IsNullOrEmpty(name) Then Return New ContactDS().Contact
            Return Find("C.type_id = @p0 AND (LOWER(C.lastname) = @p1 OR LOWER(C.shortname) = @p2)", SroTypeId, name.Trim().ToLower(), name.Trim().ToLower()).Contact
        End Function

        ''' <summary>The self-regulating organizations with this INN.</summary>
        Public Shared Function GetManagerSROByINN(ByVal inn As String) As ContactDS.ContactDataTable
            If String.IsNullOrEmpty(inn) Then Return New ContactDS().Contact
            Return Find("C.type_id = @p0 AND C.inn = @p1", SroTypeId, inn).Contact
        End Function

        ''' <summary>The contacts bound to the debtor (DeptorContacts) that the caller's condition (with its values as @p1, @p2 …) finds.</summary>
        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, ByVal condition As String, ByVal ParamArray values As Object()) As ContactDS
            Return Find("C.contact_id IN (SELECT DC.contact_id FROM DeptorContacts AS DC WHERE DC.deptor_id = @p0)" &
                If(String.IsNullOrWhiteSpace(condition), "", " AND (" & condition & ")") & " ORDER BY C.lastname", {CObj(deptorId)}.Concat(values).ToArray())
        End Function

        ''' <summary>The banks of the debtor's accounts.</summary>
        Public Shared Function GetContactByAccountContactID(ByVal deptorId As Guid) As ContactDS
            Return Find("C.contact_id IN (SELECT DA.account_contact_id FROM DeptorAccount AS DA WHERE DA.deptor_id = @p0) ORDER BY C.lastname", deptorId)
        End Function

        ''' <summary>The banks bound to the debtor in which it has no account.</summary>
        Public Shared Function GetBankWithoutAccount(ByVal deptorId As Guid) As ContactDS
            Return Find("C.type_id = @p0 AND C.contact_id IN (SELECT DC.contact_id FROM DeptorContacts AS DC WHERE DC.deptor_id = @p1) " &
                "AND C.contact_id NOT IN (SELECT DA.account_contact_id FROM DeptorAccount AS DA WHERE DA.deptor_id = @p2 AND DA.account_contact_id IS NOT NULL) ORDER BY C.lastname", BankTypeId, deptorId, deptorId)
        End Function

        ''' <summary>The creditors (contacts of registry entries) of the debtor's procedures.</summary>
        Public Shared Sub GetCreditorsByDeptorID(ByVal ds As ContactDS, ByVal deptorId As Guid)
            Adapter().FillBy(ds.Contact, "C.contact_id IN (SELECT CR.contact_id FROM CreditorRegistry AS CR INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = CR.manproc_id WHERE MP.deptor_id = @p0) ORDER BY C.lastname", deptorId)
        End Sub

        ''' <summary>The creditors of a building (participants of its construction).</summary>
        Public Shared Function GetCreditorsByBuildingId(ByVal buildingId As Guid) As ContactDS
            Return Find("C.contact_id IN (SELECT CR.contact_id FROM CreditorRegistry AS CR WHERE CR.building_id = @p0) ORDER BY C.lastname", buildingId)
        End Function

        ''' <summary>
        ''' The contacts of the contact book the user's filter finds; attach marks those bound to the
        ''' debtor. Returns the data set it filled.
        ''' </summary>
        Public Shared Function GetByFilter(ByVal ds As ContactDS, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal filterWhere As String, ByVal filterParams As ArrayList, ByVal calculateNames As Boolean) As ContactDS
            Dim condition As String = BaseFilterParams.Condition(New BaseFilterParams(Nothing) With {.FilterWhere = If(filterWhere, String.Empty)}, "Contact", "C", "ContactType", "CT")
            Dim text As String = "SELECT C.*, CT.name AS ContactTypeName FROM Contact AS C LEFT JOIN ContactType AS CT ON CT.type_id = C.type_id" &
                If(String.IsNullOrWhiteSpace(condition), "", " WHERE " & condition) & " ORDER BY C.lastname"
            BaseFilterParams.Fill(ds.Contact, text, filterParams, Nothing, Nothing)
            Dim bound As New HashSet(Of Guid)
            Dim links As New DeptorContactsDS()
            Call New BOQuery().Fill(links.DeptorContacts, "SELECT DC.contact_id, DC.deptor_id FROM DeptorContacts AS DC WHERE DC.deptor_id = @p0", deptorId)
            For Each link As DeptorContactsDS.DeptorContactsRow In links.DeptorContacts
                bound.Add(link.contact_id)
            Next
            For Each row As ContactRow In ds.Contact
                row.attach = bound.Contains(row.contact_id)
                If calculateNames OrElse row.IsContactFullNameNull() Then row.ContactFullName = GetFullName(row)
            Next
            ds.Contact.AcceptChanges()
            Return ds
        End Function

        ''' <summary>Fills the name every contact of the data set is shown by.</summary>
        Public Shared Sub FillContactFullName(ByVal ds As ContactDS)
            For Each row As ContactRow In ds.Contact
                If row.RowState <> DataRowState.Deleted Then row.ContactFullName = GetFullName(row)
            Next
            ds.Contact.AcceptChanges()
        End Sub

#End Region

#Region "Names and addresses"

        ''' <summary>The name a contact row is shown by (see ContactFullName).</summary>
        Public Shared Function GetFullName(ByVal row As ContactRow) As String
            Return ContactTableAdapter.FullName(row)
        End Function

        ''' <summary>The name a contact is read by: its full name, with "ИНН" for an organization.</summary>
        Public Shared Function GetReadableName(ByVal row As ContactRow) As String
            Dim name As String = GetContactName(row, False, True)
            If IsPerson(row) OrElse row.IsinnNull() OrElse row.inn = String.Empty Then Return name
            Return name & " (ИНН " & row.inn & ")"
        End Function

        ''' <summary>
        ''' A contact's name: an organization by its short name when asked and it has one, else by its
        ''' full name; a person by the full name or as "Фамилия И.О.".
        ''' </summary>
        Public Shared Function GetContactName(ByVal contactId As Guid, ByVal useShortName As Boolean, ByVal fullPersonName As Boolean) As String
            Dim row As ContactRow = GetById(contactId).Contact.FirstOrDefault()
            Return If(row Is Nothing, String.Empty, GetContactName(row, useShortName, fullPersonName))
        End Function

        Public Shared Function GetContactName(ByVal row As ContactRow, ByVal useShortName As Boolean, ByVal fullPersonName As Boolean) As String
            If row Is Nothing Then Return String.Empty
            If IsPerson(row) Then
                Dim last As String = If(row.IslastnameNull(), "", row.lastname.Trim())
                Dim first As String = If(row.IsfirstnameNull(), "", row.firstname.Trim())
                Dim middle As String = If(row.IsmiddlenameNull(), "", row.middlename.Trim())
                If fullPersonName Then Return String.Join(" ", {last, first, middle}.Where(Function(p) p <> ""))
                Return (last & " " & String.Concat({first, middle}.Where(Function(p) p <> "").Select(Function(p) p(0) & "."))).Trim()
            End If
            If useShortName AndAlso Not row.IsshortnameNull() AndAlso row.shortname.Trim() <> "" Then Return row.shortname.Trim()
            Return If(row.IslastnameNull(), If(row.IsshortnameNull(), "", row.shortname), row.lastname.Trim())
        End Function

        Private Shared Function IsPerson(ByVal row As ContactRow) As Boolean
            Return Not row.Istype_idNull() AndAlso row.type_id = PersonTypeId
        End Function

        ''' <summary>A name without quotes of any kind and with single spaces, to compare names by.</summary>
        Public Shared Function GetNormalizeContactName(ByVal name As String) As String
            If name Is Nothing Then Return String.Empty
            Return Regex.Replace(Regex.Replace(name, "[""'«»“”„]", " "), "\s+", " ").Trim()
        End Function

        Private Shared Function JoinAddress(ByVal ParamArray parts As String()) As String
            Return String.Join(", ", parts.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).Select(Function(p) p.Trim()))
        End Function

        ''' <summary>A contact's address (index, region, town, street).</summary>
        Public Shared Function GetContactAddress(ByVal contactId As Guid) As String
            Dim row As ContactRow = GetById(contactId).Contact.FirstOrDefault()
            If row Is Nothing Then Return String.Empty
            Return JoinAddress(If(row.Ispost_indexNull(), "", row.post_index), If(row.Isregion1Null(), "", row.region1), If(row.IscityNull(), "", row.city), If(row.Isa_addressNull(), "", row.a_address))
        End Function

        ''' <summary>A contact's postal address, else its address.</summary>
        Public Shared Function GetContactPostAddress(ByVal contactId As Guid) As String
            Dim row As ContactRow = GetById(contactId).Contact.FirstOrDefault()
            Return If(row Is Nothing, String.Empty, GetContactPostAddressFromRow(row))
        End Function

        Public Shared Function GetContactPostAddressFromRow(ByVal row As ContactRow) As String
            Dim post As String = JoinAddress(If(row.Ispost_index2Null(), "", row.post_index2), If(row.Isregion2Null(), "", row.region2), If(row.Iscity2Null(), "", row.city2), If(row.Isa_address2Null(), "", row.a_address2))
            If post <> String.Empty Then Return post
            Return JoinAddress(If(row.Ispost_indexNull(), "", row.post_index), If(row.Isregion1Null(), "", row.region1), If(row.IscityNull(), "", row.city), If(row.Isa_addressNull(), "", row.a_address))
        End Function

        ''' <summary>A contact's bank details: the requisites text, else the account, bank, BIK and correspondent account.</summary>
        Public Shared Function GetContactBankProps(ByVal contactId As Guid) As String
            Dim row As ContactRow = GetById(contactId).Contact.FirstOrDefault()
            If row Is Nothing Then Return String.Empty
            If Not row.Isbank_requisitesNull() AndAlso row.bank_requisites.Trim() <> String.Empty AndAlso (row.Isbank_is_structuredNull() OrElse Not row.bank_is_structured) Then Return row.bank_requisites.Trim()
            Dim parts As New List(Of String)
            If Not row.Isbank_schetNull() AndAlso row.bank_schet <> "" Then parts.Add("р/с " & row.bank_schet)
            If Not row.Isbank_nameNull() AndAlso row.bank_name <> "" Then parts.Add(row.bank_name)
            If Not row.Isbank_bikNull() AndAlso row.bank_bik <> "" Then parts.Add("БИК " & row.bank_bik)
            If Not row.Isbank_korrschetNull() AndAlso row.bank_korrschet <> "" Then parts.Add("к/с " & row.bank_korrschet)
            Return String.Join(", ", parts)
        End Function

        ''' <summary>A field of a contact (by the column's name) as text; empty when it has none.</summary>
        Public Shared Function GetContactParam(ByVal contactId As Guid, ByVal column As String) As String
            Dim row As ContactRow = GetById(contactId).Contact.FirstOrDefault()
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return String.Empty
            Return Convert.ToString(row(column))
        End Function

#End Region

#Region "Creating and saving"

        ''' <summary>A new contact row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewContactRow(ByVal ds As ContactDS) As ContactRow
            Dim row As ContactRow = ds.Contact.NewContactRow()
            row.contact_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the new contacts of the data set and returns the id of the first one.</summary>
        Public Shared Function Create(ByVal ds As ContactDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactRow = ds.Contact(0)
            If row.RowState = DataRowState.Detached Then ds.Contact.AddContactRow(row)
            If row.contact_id = Guid.Empty Then row.contact_id = Guid.NewGuid()
            If row.IsContactFullNameNull() Then row.ContactFullName = ContactTableAdapter.FullName(row)
            Adapter(transaction).Update(ds.Contact)
            Return row.contact_id
        End Function

        ''' <summary>
        ''' Writes the changed contacts of the data set. The edited row and the procedure it was
        ''' edited in are what the callers hand on; the row is one of the data set's rows.
        ''' </summary>
        Public Shared Sub Update(ByVal ds As ContactDS, Optional ByVal row As ContactRow = Nothing, Optional ByVal manProcId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing)
            If row IsNot Nothing AndAlso row.RowState <> DataRowState.Deleted Then row.ContactFullName = ContactTableAdapter.FullName(row)
            Adapter(transaction).Update(ds.Contact)
        End Sub

        ''' <summary>Writes every change of the contacts of the data set (new ones included).</summary>
        Public Shared Sub UpdateAll(ByVal ds As ContactDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.Contact)
        End Sub

        Private Shared Function SaveNew(ByVal row As ContactRow, ByVal transaction As IDbTransaction) As Guid
            row.ContactFullName = GetFullName(row)
            row.Table.Rows.Add(row)
            Adapter(transaction).Update(DirectCast(row.Table, ContactDS.ContactDataTable))
            Return row.contact_id
        End Function

        ''' <summary>A person contact made of an arbitration manager (name, INN, home address, phone, e-mail).</summary>
        Public Shared Function CreateContactOnBasisManager(ByVal manager As ManagerDS.ManagerRow, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactRow = NewContactRow(New ContactDS())
            row.type_id = PersonTypeId
            If Not manager.IslastnameNull() Then row.lastname = manager.lastname
            If Not manager.IsfirstnameNull() Then row.firstname = manager.firstname
            If Not manager.IsmiddlenameNull() Then row.middlename = manager.middlename
            If Not manager.IsinnNull() Then row.inn = manager.inn
            If Not manager.IssexNull() Then row.sex = manager.sex
            If Not manager.Ish_indexNull() Then row.post_index = manager.h_index
            If Not manager.Ish_regionNull() Then row.region1 = manager.h_region
            If Not manager.Ish_cityNull() Then row.city = manager.h_city
            If Not manager.Ish_addressNull() Then row.a_address = manager.h_address
            If Not manager.Isa_indexNull() Then row.post_index2 = manager.a_index
            If Not manager.Isa_regionNull() Then row.region2 = manager.a_region
            If Not manager.Isa_cityNull() Then row.city2 = manager.a_city
            If Not manager.Isa_addressNull() Then row.a_address2 = manager.a_address
            If Not manager.IsphoneNull() Then row.phone = manager.phone
            If Not manager.IscelphoneNull() Then row.celphone = manager.celphone
            If Not manager.IsemailNull() Then row.email = manager.email
            If Not manager.Ispassport_seriesNull() Then row.passport_series = manager.passport_series
            If Not manager.Ispassport_numberNull() Then row.passport_number = manager.passport_number
            If Not manager.Ispassport_givenNull() Then row.passport_given = manager.passport_given
            Return SaveNew(row, transaction)
        End Function

        ''' <summary>A person contact made of a team member of the procedure (an organization when the member is one).</summary>
        Public Shared Function CreateContactOnManagerProcedureTeam(ByVal member As ManagerProcedureTeamDS.ManagerProcedureTeamRow, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactRow = NewContactRow(New ContactDS())
            If Not member.Isis_organizationNull() AndAlso member.is_organization Then
                row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                row.lastname = If(member.IsfullnameNull(), "", member.fullname)
            Else
                row.type_id = PersonTypeId
                If Not member.IslastnameNull() Then row.lastname = member.lastname
                If Not member.IsfirstnameNull() Then row.firstname = member.firstname
                If Not member.IsmiddlenameNull() Then row.middlename = member.middlename
            End If
            If Not member.IsinnNull() Then row.inn = member.inn
            Return SaveNew(row, transaction)
        End Function

        ''' <summary>A contact made of a debtor: a person for a citizen, else an organization with its short name.</summary>
        Public Shared Function CreateContactOnDeptor(ByVal deptor As DeptorDS.DeptorRow, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactRow = NewContactRow(New ContactDS())
            If DeptorBO.IsPhysical(deptor) Then
                row.type_id = PersonTypeId
                If Not deptor.Islast_nameNull() Then row.lastname = deptor.last_name
                If Not deptor.Isfirst_nameNull() Then row.firstname = deptor.first_name
                If Not deptor.Ismiddle_nameNull() Then row.middlename = deptor.middle_name
                If Not deptor.IssexNull() Then row.sex = deptor.sex
                If Not deptor.Ispassport_seriesNull() Then row.passport_series = deptor.passport_series
                If Not deptor.Ispassport_numberNull() Then row.passport_number = deptor.passport_number
                If Not deptor.Ispassport_givenNull() Then row.passport_given = deptor.passport_given
            Else
                row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                row.lastname = If(deptor.IsfullnameNull(), If(deptor.IsnameNull(), "", deptor.name), deptor.fullname)
                If Not deptor.IsnameNull() Then row.shortname = deptor.name
                If Not deptor.IsogrnNull() Then row.ogrn = deptor.ogrn
                If Not deptor.IskppNull() Then row.kpp = deptor.kpp
            End If
            If Not deptor.IsinnNull() Then row.inn = deptor.inn
            If Not deptor.Ispost_indexNull() Then row.post_index = deptor.post_index
            If Not deptor.Isregion1Null() Then row.region1 = deptor.region1
            If Not deptor.IscityNull() Then row.city = deptor.city
            If Not deptor.Isa_addressNull() Then row.a_address = deptor.a_address
            If Not deptor.IsphoneNull() Then row.phone = deptor.phone
            If Not deptor.IsemailNull() Then row.email = deptor.email
            Return SaveNew(row, transaction)
        End Function

        ''' <summary>A person contact made of the director (head) of a debtor organization.</summary>
        Public Shared Function CreateContactOnDirectorDeptor(ByVal deptor As DeptorDS.DeptorRow, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactRow = NewContactRow(New ContactDS())
            row.type_id = PersonTypeId
            If Not deptor.Ismanager_lastnameNull() Then row.lastname = deptor.manager_lastname
            If Not deptor.Ismanager_firstnameNull() Then row.firstname = deptor.manager_firstname
            If Not deptor.Ismanager_middlenameNull() Then row.middlename = deptor.manager_middlename
            If Not deptor.Ispost_indexNull() Then row.post_index = deptor.post_index
            If Not deptor.Isregion1Null() Then row.region1 = deptor.region1
            If Not deptor.IscityNull() Then row.city = deptor.city
            If Not deptor.Isa_addressNull() Then row.a_address = deptor.a_address
            Return SaveNew(row, transaction)
        End Function

#End Region

#Region "Deleting"

        Public Shared Sub Delete(ByVal contactId As Guid)
            Dim ds As ContactDS = GetById(contactId)
            For Each row As ContactRow In ds.Contact.ToList()
                row.Delete()
            Next
            Adapter().Update(ds.Contact)
        End Sub

        ''' <summary>
        ''' Whether a contact is still in use (and so may not be deleted): the usages are listed in
        ''' the model by the procedures (debtor and procedure) they are in. True when there is any.
        ''' </summary>
        Public Shared Function CantDelete(ByVal contactId As Guid, ByVal model As Model.CantDeleteInfoModel, Optional ByVal allUsages As Boolean = True) As Boolean
            Dim byProcedure As String = "SELECT D.name || ' (' || COALESCE(PL.shortname, '') || ')' FROM (ManagerProcedure AS MP LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) " &
                "LEFT JOIN ProcedureList AS PL ON PL.procedure_id = MP.procedure_id WHERE "
            Dim byDebtor As String = "SELECT D.name FROM Deptor AS D WHERE "
            model.ProcedureLinks.AddRange(Names(byDebtor & "D.deptor_id IN (SELECT DC.deptor_id FROM DeptorContacts AS DC WHERE DC.contact_id = @p0)", contactId))
            model.CreditorRegistry.AddRange(Names(byProcedure & "MP.manproc_id IN (SELECT CR.manproc_id FROM CreditorRegistry AS CR WHERE CR.contact_id = @p0 AND NOT (CR.queue >= 11 AND CR.queue <= 15) AND CR.queue <> 100)", contactId))
            model.CurrentClaim.AddRange(Names(byProcedure & "MP.manproc_id IN (SELECT CR.manproc_id FROM CreditorRegistry AS CR WHERE CR.contact_id = @p0 AND CR.queue >= 11 AND CR.queue <= 15)", contactId))
            model.LivingQuarters.AddRange(Names(byProcedure & "MP.manproc_id IN (SELECT CR.manproc_id FROM CreditorRegistry AS CR WHERE CR.contact_id = @p0 AND CR.queue = 100)", contactId))
            model.Debitors.AddRange(Names(byProcedure & "MP.manproc_id IN (SELECT DD.manproc_id FROM DeptorsDebt AS DD WHERE DD.debitor_contact_id = @p0)", contactId))
            model.Declarants.AddRange(Names(byProcedure & "MP.declarant_id = @p0", contactId))
            model.Newspapers.AddRange(Names(byProcedure & "MP.newspaper_contact_id = @p0", contactId))
            model.LawCourts.AddRange(Names(byProcedure & "MP.contact_id = @p0", contactId))
            model.RegistryOwners.AddRange(Names(byProcedure & "MP.owner_contact_id = @p0", contactId))
            model.RosReestr.AddRange(Names(byProcedure & "MP.rosreestr_id = @p0", contactId))
            model.Workers.AddRange(Names(byDebtor & "D.deptor_id IN (SELECT W.deptor_id FROM Worker AS W WHERE W.contact_id = @p0)", contactId))
            model.DeptorAccount.AddRange(Names(byDebtor & "D.deptor_id IN (SELECT DA.deptor_id FROM DeptorAccount AS DA WHERE DA.account_contact_id = @p0)", contactId))
            model.Ifns.AddRange(Names(byDebtor & "D.ifns_id = @p0", contactId))
            model.Mails.AddRange(Names(byProcedure & "MP.manproc_id IN (SELECT MI.manproc_id FROM MailIn AS MI WHERE MI.contact_id = @p0 UNION SELECT MO.manproc_id FROM MailOut AS MO WHERE MO.contact_id = @p1)", contactId, contactId))
            Return model.HasUsages
        End Function

        Private Shared Function Names(ByVal text As String, ByVal ParamArray values As Object()) As List(Of String)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table, text, values)
            Return table.Rows.Cast(Of DataRow)().Where(Function(r) Not r.IsNull(0)).Select(Function(r) CStr(r(0))).Distinct().ToList()
        End Function

#End Region

    End Class

End Namespace
