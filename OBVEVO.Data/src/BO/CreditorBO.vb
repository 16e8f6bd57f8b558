Imports OBVEVO.Data.ContactDSTableAdapters

Namespace BO

    ''' <summary>The creditors of a procedure as contacts, and a creditor's details as the registry shows them.</summary>
    Public NotInheritable Class CreditorBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The contacts of the procedure's registry creditors: with allCreditors every creditor
        ''' that has an entry, else only those with a claim in the registry at the date (included by
        ''' then, not excluded by then; Date.MinValue: any date).
        ''' </summary>
        Public Shared Function GetListByDeptorEx(ByVal manProcId As Guid, ByVal allCreditors As Boolean, ByVal [date] As Date) As ContactDS
            Dim condition As String = "C.contact_id IN (SELECT CR.contact_id FROM CreditorRegistry AS CR WHERE CR.manproc_id = @p0"
            Dim values As New List(Of Object) From {manProcId}
            If Not allCreditors Then
                condition &= " AND CR.registry_id IN (SELECT CC.registry_id FROM CreditorClaim AS CC WHERE CC.include = @p1 AND (CC.is_archive IS NULL OR CC.is_archive = @p2)"
                values.AddRange({True, False})
                If [date] <> Date.MinValue Then
                    condition &= " AND CC.date_in <= @p3 AND (CC.exclude_date IS NULL OR CC.exclude_date > @p4)"
                    values.AddRange({[date], [date]})
                End If
                condition &= ")"
            End If
            Dim ds As New ContactDS()
            Call New ContactTableAdapter().FillBy(ds.Contact, condition & ") ORDER BY C.lastname", values.ToArray())
            ContactBO.FillContactFullName(ds)
            Return ds
        End Function

        ''' <summary>
        ''' A registry creditor's details, six entries: 0 name, 1 requisites (INN, OGRN or the
        ''' document), 2 address, 3 postal address, 4 director, 5 bank details. What the entry keeps
        ''' of its own is taken first, else the creditor contact's.
        ''' </summary>
        Public Shared Function GetCreditorInfo(ByVal row As CreditorRegistryDS.CreditorRegistryRow) As IList(Of String)
            Dim contact As ContactDS.ContactRow = Nothing
            If Not row.Iscontact_idNull() Then contact = ContactBO.GetById(row.contact_id).Contact.FirstOrDefault()
            Dim own = Function(column As String) If(row.IsNull(column), String.Empty, Convert.ToString(row(column)).Trim())
            Dim info As New List(Of String)
            info.Add(First(own("name"), If(contact Is Nothing, own("_name"), ContactBO.GetFullName(contact))))
            info.Add(First(own("requisites"), If(contact Is Nothing, String.Empty, Requisites(contact))))
            info.Add(First(own("address"), If(contact Is Nothing, String.Empty, ContactBO.GetContactAddress(contact.contact_id))))
            info.Add(First(own("address_post"), If(contact Is Nothing, String.Empty, ContactBO.GetContactPostAddressFromRow(contact))))
            info.Add(First(own("director"), If(contact Is Nothing OrElse contact.IsdirectorNull(), String.Empty, contact.director)))
            info.Add(First(own("account"), BankDetails(row), If(contact Is Nothing, String.Empty, ContactBO.GetContactBankProps(contact.contact_id))))
            Return info
        End Function

        Private Shared Function First(ByVal ParamArray values As String()) As String
            Return If(values.FirstOrDefault(Function(v) Not String.IsNullOrWhiteSpace(v)), String.Empty)
        End Function

        ''' <summary>The creditor contact's INN, KPP and OGRN.</summary>
        Private Shared Function Requisites(ByVal contact As ContactDS.ContactRow) As String
            Dim parts As New List(Of String)
            If Not contact.IsinnNull() AndAlso contact.inn.Trim() <> "" Then parts.Add("ИНН " & contact.inn.Trim())
            If Not contact.IskppNull() AndAlso contact.kpp.Trim() <> "" Then parts.Add("КПП " & contact.kpp.Trim())
            If Not contact.IsogrnNull() AndAlso contact.ogrn.Trim() <> "" Then parts.Add("ОГРН " & contact.ogrn.Trim())
            Return String.Join(", ", parts)
        End Function

        ''' <summary>The bank details the registry entry keeps: the text, else the account, bank, branch, BIK and correspondent account.</summary>
        Private Shared Function BankDetails(ByVal row As CreditorRegistryDS.CreditorRegistryRow) As String
            Dim structured As Boolean = Not row.Iscreditor_bank_is_structuredNull() AndAlso row.creditor_bank_is_structured
            If Not structured Then Return If(row.Iscreditor_bank_requisitesNull(), String.Empty, row.creditor_bank_requisites.Trim())
            Dim parts As New List(Of String)
            If Not row.Iscreditor_bank_schetNull() AndAlso row.creditor_bank_schet <> "" Then parts.Add("р/с " & row.creditor_bank_schet)
            If Not row.Iscreditor_bank_nameNull() AndAlso row.creditor_bank_name <> "" Then parts.Add(row.creditor_bank_name)
            If Not row.Iscreditor_bank_branch_nameNull() AndAlso row.creditor_bank_branch_name <> "" Then parts.Add(row.creditor_bank_branch_name)
            If Not row.Iscreditor_bank_bikNull() AndAlso row.creditor_bank_bik <> "" Then parts.Add("БИК " & row.creditor_bank_bik)
            If Not row.Iscreditor_bank_korrschetNull() AndAlso row.creditor_bank_korrschet <> "" Then parts.Add("к/с " & row.creditor_bank_korrschet)
            Return String.Join(", ", parts)
        End Function

    End Class

End Namespace
