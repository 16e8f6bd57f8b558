Namespace ContactDSTableAdapters

    ''' <summary>
    ''' Reads Contact rows with the name of their type (ContactTypeName) and the name the lists
    ''' show (ContactFullName: a person's last, first and middle name, else the short name or,
    ''' without one, the full name kept in lastname), and writes the contact rows.
    ''' </summary>
    Public Class ContactTableAdapter
        Inherits TableAdapterBase

        Private Shared ReadOnly PersonTypeId As Guid = DBCommon.GetGuid(DBCommon.ContactType.Person)

        Public Sub New()
            MyBase.New("Contact", "SELECT C.*, CT.name AS ContactTypeName FROM Contact AS C LEFT JOIN ContactType AS CT ON CT.type_id = C.type_id", "contact_id")
        End Sub

        Public Function FillById(ByVal table As ContactDS.ContactDataTable, ByVal contactId As Guid) As Integer
            Return FillWhere(table, "C.contact_id = @p0", contactId)
        End Function

        ''' <summary>The contacts a condition written by the caller finds (all of them for an empty one).</summary>
        Public Function FillByFilter(ByVal table As ContactDS.ContactDataTable, ByVal filter As String) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(filter), "ORDER BY C.lastname", filter & " ORDER BY C.lastname"))
        End Function

        ''' <summary>Contacts whose short or full name is the given one, except the given contact.</summary>
        Public Function FillByName(ByVal table As ContactDS.ContactDataTable, ByVal name As String, ByVal exceptId As Guid) As Integer
            Return FillWhere(table, "(C.shortname = @p0 OR C.lastname = @p1) AND C.contact_id <> @p2", name, name, exceptId)
        End Function

        Public Function FillByInn(ByVal table As ContactDS.ContactDataTable, ByVal inn As String, ByVal exceptId As Guid) As Integer
            Return FillWhere(table, "C.inn = @p0 AND C.contact_id <> @p1", inn, exceptId)
        End Function

        ''' <summary>The contacts the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As ContactDS.ContactDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

        Protected Overrides Sub OnFilled(ByVal table As DataTable)
            For Each row As ContactDS.ContactRow In table.Rows
                If row.RowState <> DataRowState.Unchanged OrElse Not row.IsContactFullNameNull() Then Continue For
                row.ContactFullName = FullName(row)
                row.AcceptChanges()
            Next
        End Sub

        Friend Shared Function FullName(ByVal row As ContactDS.ContactRow) As String
            If Not row.Istype_idNull() AndAlso row.type_id = PersonTypeId Then
                Return String.Join(" ", {If(row.IslastnameNull(), "", row.lastname), If(row.IsfirstnameNull(), "", row.firstname), If(row.IsmiddlenameNull(), "", row.middlename)}.Where(Function(p) p.Trim() <> "").Select(Function(p) p.Trim()))
            End If
            If Not row.IsshortnameNull() AndAlso row.shortname.Trim() <> "" Then Return row.shortname
            Return If(row.IslastnameNull(), "", row.lastname)
        End Function

    End Class

End Namespace
