Imports OBVEVO.Data.ContactDSTableAdapters

Namespace BO

    ''' <summary>The contacts (Contact rows): reading, finding by name or INN, creating, saving, deleting.</summary>
    Public NotInheritable Class ContactBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal contactId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ContactDS
            Dim result As New ContactDS()
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction, .Connection = connection}
            adapter.FillById(result.Contact, contactId)
            Return result
        End Function

        ''' <summary>All contacts, or those the condition written by the caller finds.</summary>
        Public Shared Function GetAll(Optional ByVal filter As String = "", Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction}
            adapter.FillByFilter(result.Contact, filter)
            Return result
        End Function

        ''' <summary>The contacts named so (short or full name), other than the given one.</summary>
        Public Shared Function ExistsByName(ByVal name As String, Optional ByVal exceptId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction}
            adapter.FillByName(result.Contact, name, exceptId)
            Return result
        End Function

        ''' <summary>The contacts with this INN, other than the given one.</summary>
        Public Shared Function ExistsByINN(ByVal inn As String, Optional ByVal exceptId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As ContactDS
            Dim result As New ContactDS()
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction}
            adapter.FillByInn(result.Contact, inn, exceptId)
            Return result
        End Function

        ''' <summary>A new contact row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewContactRow(ByVal ds As ContactDS) As ContactDS.ContactRow
            Dim row As ContactDS.ContactRow = ds.Contact.NewContactRow()
            row.contact_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the new contacts of the data set and returns the id of the first one.</summary>
        Public Shared Function Create(ByVal ds As ContactDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ContactDS.ContactRow = ds.Contact(0)
            If row.RowState = DataRowState.Detached Then ds.Contact.AddContactRow(row)
            If row.contact_id = Guid.Empty Then row.contact_id = Guid.NewGuid()
            If row.IsContactFullNameNull() Then row.ContactFullName = ContactTableAdapter.FullName(row)
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction}
            adapter.Update(ds.Contact)
            Return row.contact_id
        End Function

        ''' <summary>
        ''' Writes the changed contacts of the data set. The edited row and the procedure it was
        ''' edited in are what the callers hand on; the row is one of the data set's rows.
        ''' </summary>
        Public Shared Sub Update(ByVal ds As ContactDS, Optional ByVal row As ContactDS.ContactRow = Nothing, Optional ByVal manProcId As Guid = Nothing, Optional ByVal transaction As IDbTransaction = Nothing)
            If row IsNot Nothing AndAlso row.RowState <> DataRowState.Deleted Then row.ContactFullName = ContactTableAdapter.FullName(row)
            Dim adapter As New ContactTableAdapter() With {.Transaction = transaction}
            adapter.Update(ds.Contact)
        End Sub

        Public Shared Sub Delete(ByVal contactId As Guid)
            Dim ds As ContactDS = GetById(contactId)
            For Each row As ContactDS.ContactRow In ds.Contact.ToList()
                row.Delete()
            Next
            Dim adapter As New ContactTableAdapter()
            adapter.Update(ds.Contact)
        End Sub

        ''' <summary>The name a contact row is shown by (see ContactFullName).</summary>
        Public Shared Function GetFullName(ByVal row As ContactDS.ContactRow) As String
            Return ContactTableAdapter.FullName(row)
        End Function

    End Class

End Namespace
