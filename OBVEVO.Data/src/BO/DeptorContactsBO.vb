Imports OBVEVO.Data.DeptorContactsDSTableAdapters

Namespace BO

    ''' <summary>The bindings of contacts to debtors (DeptorContacts rows): whose contacts a contact is among.</summary>
    Public NotInheritable Class DeptorContactsBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As DeptorContactsDS
            Dim result As New DeptorContactsDS()
            Call New DeptorContactsTableAdapter().FillBy(result.DeptorContacts, condition, values)
            Return result
        End Function

        ''' <summary>All bindings, with the debtor's name.</summary>
        Public Shared Function GetAll() As DeptorContactsDS
            Return Find("ORDER BY D.name")
        End Function

        ''' <summary>The debtors a contact is bound to, with their names.</summary>
        Public Shared Function GetByContactId(ByVal contactId As Guid) As DeptorContactsDS
            Return Find("DC.contact_id = @p0 ORDER BY D.name", contactId)
        End Function

        ''' <summary>Binds the contact to the debtor, unless it is bound already.</summary>
        Public Shared Sub Insert(ByVal deptorId As Guid, ByVal contactId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim query As New BOQuery(transaction)
            If Convert.ToInt64(query.Value("SELECT COUNT(*) FROM DeptorContacts WHERE deptor_id = @p0 AND contact_id = @p1", deptorId, contactId)) > 0 Then Return
            query.Run("INSERT INTO DeptorContacts (deptor_id, contact_id) VALUES (@p0, @p1)", deptorId, contactId)
        End Sub

        ''' <summary>Binds each of the contacts (their ids) to the debtor, in one transaction.</summary>
        Public Shared Sub Insert(ByVal deptorId As Guid, ByVal contactIds As ArrayList)
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               For Each contactId As Object In contactIds
                                                   Insert(deptorId, DirectCast(contactId, Guid), tr)
                                               Next
                                           End Sub)
        End Sub

        Public Shared Sub Delete(ByVal deptorId As Guid, ByVal contactId As Guid)
            Call New BOQuery().Run("DELETE FROM DeptorContacts WHERE deptor_id = @p0 AND contact_id = @p1", deptorId, contactId)
        End Sub

        ''' <summary>Binds the new contact to every debtor the old one is bound to.</summary>
        Public Shared Sub CloneBindingsToContact(ByVal newContactId As Guid, ByVal oldContactId As Guid)
            Dim debtors As List(Of Guid) = GetByContactId(oldContactId).DeptorContacts.Select(Function(r) r.deptor_id).Distinct().ToList()
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               For Each deptorId As Guid In debtors
                                                   Insert(deptorId, newContactId, tr)
                                               Next
                                           End Sub)
        End Sub

    End Class

End Namespace
