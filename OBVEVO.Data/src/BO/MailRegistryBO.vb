Imports OBVEVO.Data.MailRegistryDSTableAdapters

Namespace BO.Mail

    ''' <summary>
    ''' The registers of outgoing mail handed to the post (MailRegistry): numbering, the count of
    ''' letters a register holds, and the batch Russian Post made of it.
    ''' </summary>
    Public NotInheritable Class MailRegistryBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As MailRegistryTableAdapter
            Return New MailRegistryTableAdapter() With {.Transaction = transaction}
        End Function

        ''' <summary>The next number of the procedure's registers: one more than the greatest.</summary>
        Public Shared Function GetNextRegistryNumber(ByVal manProcId As Guid) As Long
            Return NextNumber("MailRegistry", "registry_number", "manproc_id = @p0", Nothing, manProcId)
        End Function

        ''' <summary>A new register row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewMailRegistryRow(ByVal ds As MailRegistryDS) As MailRegistryDS.MailRegistryRow
            Dim row As MailRegistryDS.MailRegistryRow = ds.MailRegistry.NewMailRegistryRow()
            row.registry_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Function Create(ByVal ds As MailRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(Adapter(transaction), ds.MailRegistry, "registry_id")
        End Function

        ''' <summary>Inserts the added registries with the columns release 3.96 had.</summary>
        Public Shared Sub Create396(ByVal ds As MailRegistryDS)
            Dim adapter As New UpperTableAdapter("MailRegistry", MailRegistryTableAdapter.SelectText, "registry_id")
            For Each row As MailRegistryDS.MailRegistryRow In ds.MailRegistry.Select(Nothing, Nothing, DataViewRowState.Added)
                adapter.Run("INSERT INTO MailRegistry (registry_id, manproc_id, registry_name, registry_number, send_date, mail_count, notes, author) " &
                            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                            row.registry_id, row.manproc_id, row("registry_name"), row("registry_number"), row("send_date"),
                            row("mail_count"), row("notes"), If(row.Table.Columns.Contains("author"), row("author"), Nothing))
                row.AcceptChanges()
            Next
        End Sub

        Public Shared Sub Update(ByVal ds As MailRegistryDS)
            Adapter().Update(ds.MailRegistry)
        End Sub

        ''' <summary>Writes the registers of an imported or moved procedure (added, changed and deleted rows).</summary>
        Public Shared Sub UpdateAll(ByVal ds As MailRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.MailRegistry)
        End Sub

        Public Shared Sub Delete(ByVal registryId As Guid, ByVal manProcId As Guid)
            Adapter().DeleteById(registryId, manProcId)
        End Sub

        Public Shared Function GetById(ByVal manProcId As Guid, ByVal registryId As Guid) As MailRegistryDS
            Dim result As New MailRegistryDS()
            Adapter().FillById(result.MailRegistry, manProcId, registryId)
            Return result
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As MailRegistryDS
            Dim result As New MailRegistryDS()
            FillFiltered(Adapter(), result.MailRegistry, MailRegistryTableAdapter.SelectText, filterWhere, filterParams, "MailRegistry.manproc_id = @p0", manProcId)
            Return result
        End Function

        ''' <summary>The number of letters the register holds, as it keeps it (0 when unset).</summary>
        Public Shared Function GetMailCountByRegistryId(ByVal manProcId As Guid, ByVal registryId As Guid) As Integer
            Dim count As Object = Adapter().GetMailCount(manProcId, registryId)
            Return If(count Is Nothing, 0, Convert.ToInt32(count))
        End Function

        Public Shared Sub UpdateMailCountByRegistryId(ByVal manProcId As Guid, ByVal registryId As Guid, ByVal count As Integer)
            Adapter().UpdateColumns(registryId, {"mail_count"}, count)
        End Sub

        ''' <summary>The id of the batch Russian Post made of the register.</summary>
        Public Shared Sub UpdateRussianPostIdByRegistryId(ByVal russianPostId As String, ByVal registryId As Guid)
            Adapter().UpdateColumns(registryId, {"russian_post_id"}, russianPostId)
        End Sub

        ''' <summary>The cost (roubles) and description of the register's batch and the post office it goes to.</summary>
        Public Shared Sub UpdateRussianPostInfoByRegistryId(ByVal amount As Decimal, ByVal batchName As String, ByVal postofficeCode As String, ByVal postofficeAddress As String, ByVal registryId As Guid)
            Adapter().UpdateColumns(registryId, {"russian_post_batch_amount", "russian_post_batch_name", "postoffice_code", "postoffice_address"}, amount, batchName, postofficeCode, postofficeAddress)
        End Sub

    End Class

End Namespace
