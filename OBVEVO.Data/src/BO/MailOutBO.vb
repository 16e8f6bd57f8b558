Imports OBVEVO.Common.CS
Imports OBVEVO.Data.MailOutDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The outgoing letters of the procedures (MailOut): numbering, reading for the registers and
    ''' the reports, the links to incoming letters, mail registers and Russian Post shipments.
    ''' </summary>
    Public NotInheritable Class MailOutBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As MailOutTableAdapter
            Return New MailOutTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Read(ByVal fill As Func(Of MailOutTableAdapter, MailOutDS.MailOutDataTable, Integer), Optional ByVal connection As IDbConnection = Nothing) As MailOutDS
            Dim result As New MailOutDS()
            fill(Adapter(Nothing, connection), result.MailOut)
            Return result
        End Function

        ''' <summary>
        ''' The next number of the procedure's outgoing letters: one more than the greatest number
        ''' of its single letters (those sent by a list do not count).
        ''' </summary>
        Public Shared Function GetNextMailNumberSimply(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Return NextNumber("MailOut", "mail_number", "manproc_id = @p0 AND is_list IS NOT TRUE", transaction, manProcId)
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return GetNextMailNumberSimply(manProcId, transaction).ToString()
        End Function

        ''' <summary>How many outgoing letters the procedure has.</summary>
        Public Shared Function GetCountMail(ByVal manProcId As Guid) As Long
            Return Adapter().CountByManProcId(manProcId)
        End Function

        ''' <summary>How many outgoing letters the procedure sent in the current year.</summary>
        Public Shared Function GetCountMailInYear(ByVal manProcId As Guid, ByVal timeProvider As ITimeProvider) As Long
            Dim yearStart As New Date(timeProvider.Now.Year, 1, 1)
            Return Adapter().CountByPeriod(manProcId, yearStart, yearStart.AddYears(1))
        End Function

        ''' <summary>A new letter row of the data set (not yet added): new id, not a list, not returned.</summary>
        Public Shared Function NewMailOutRow(ByVal ds As MailOutDS) As MailOutDS.MailOutRow
            Dim row As MailOutDS.MailOutRow = ds.MailOut.NewMailOutRow()
            row.mail_id = Guid.NewGuid()
            row.is_list = False
            row.is_return = False
            row.has_pinned_file = False
            Return row
        End Function

        ''' <summary>Saves the new letters of the data set and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As MailOutDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(Adapter(transaction), ds.MailOut, "mail_id")
        End Function

        Public Shared Sub Update(ByVal ds As MailOutDS, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(transaction, connection).Update(ds.MailOut)
        End Sub

        ''' <summary>Writes the letters of an imported procedure (added, changed and deleted rows).</summary>
        Public Shared Sub UpdateAll(ByVal ds As MailOutDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.MailOut)
        End Sub

        ''' <summary>Writes the reply link and the report text of the changed letters, the columns releases 3.96 to 3.99.1 had.</summary>
        Public Shared Sub Update396_3991(ByVal ds As MailOutDS)
            Call New UpperTableAdapter("MailOut", MailOutTableAdapter.SelectText, "mail_id").UpdateColumns(ds.MailOut, "MailOut", "mail_id", "reply_id", "report_string", "include_report")
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            Dim ds As MailOutDS = GetById(mailId)
            For Each row As DataRow In ds.MailOut.Rows
                row.Delete()
            Next
            Adapter().Update(ds.MailOut)
        End Sub

        Public Shared Function GetById(ByVal mailId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillById(t, mailId))
        End Function

        Public Shared Function GetAll() As MailOutDS
            Return Read(Function(a, t) a.Fill(t))
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As MailOutDS
            Return Read(Function(a, t) a.FillByManProcId(t, manProcId), connection)
        End Function

        Public Shared Function GetByManProcIdForPeriod(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As MailOutDS
            Return Read(Function(a, t) a.FillByManProcIdForPeriod(t, manProcId, fromDate, tillDate))
        End Function

        Public Shared Function GetByManProcIdAndSendDatesPeriod(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As MailOutDS
            Return GetByManProcIdForPeriod(manProcId, fromDate, tillDate)
        End Function

        ''' <summary>The letters of a period that go (or do not go) into the report of measures.</summary>
        Public Shared Function GetByManProcIdAndDatePeriodAndIncludeReport(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date, ByVal includeReport As Boolean) As MailOutDS
            Return Read(Function(a, t) a.FillByPeriodAndIncludeReport(t, manProcId, fromDate, tillDate, includeReport))
        End Function

        ''' <summary>The letters that go into the "other data" part of the manager's report.</summary>
        Public Shared Function GetByManProcIdAndIncludeOtherData(ByVal manProcId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillByIncludeOtherData(t, manProcId))
        End Function

        ''' <summary>The letters of a mail register.</summary>
        Public Shared Function GetMailByMailRegistryID(ByVal manProcId As Guid, ByVal registryId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillByRegistryId(t, manProcId, registryId))
        End Function

        Public Shared Function GetByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillByManProcIdAndMailId(t, manProcId, mailId))
        End Function

        ''' <summary>The letters that answer the incoming letter replyId.</summary>
        Public Shared Function GetByManProcIdAndReplyId(ByVal manProcId As Guid, ByVal replyId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillByReplyId(t, manProcId, replyId))
        End Function

        ''' <summary>The letters not yet answered, and the letter mailId.</summary>
        Public Shared Function GetWithoutReplyByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, Nothing, mailId, True))
        End Function

        ''' <summary>The letters sent since a day, and the letter mailId.</summary>
        Public Shared Function GetByManProcIdAndSendDateOrMailId(ByVal manProcId As Guid, ByVal sinceDate As Date, ByVal mailId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, mailId, False))
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndSendDateOrMailId(ByVal manProcId As Guid, ByVal sinceDate As Date, ByVal mailId As Guid) As MailOutDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, mailId, True))
        End Function

        Public Shared Function GetByManProcIdAndSendDate(ByVal manProcId As Guid, ByVal sinceDate As Date) As MailOutDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, Guid.Empty, False))
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndSendDate(ByVal manProcId As Guid, ByVal sinceDate As Date) As MailOutDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, Guid.Empty, True))
        End Function

        ''' <summary>The letter made from a document (its original), Guid.Empty when there is none.</summary>
        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            Dim ds As New MailOutDS()
            Adapter().FillByOriginalDocumentId(ds.MailOut, originalDocumentId)
            Return If(ds.MailOut.Count = 0, Guid.Empty, ds.MailOut(0).mail_id)
        End Function

        ''' <summary>Puts a letter into a mail register.</summary>
        Public Shared Sub AddMailOutMailRegistry(ByVal registryId As Guid, ByVal mailId As Guid)
            Adapter().UpdateColumns("mail_id", mailId, {"mail_registry_id"}, registryId)
        End Sub

        ''' <summary>Takes all letters of the procedure out of a register.</summary>
        Public Shared Sub DeleteFromMailRegistry(ByVal registryId As Guid, ByVal manProcId As Guid)
            Call New BOQuery().Run("UPDATE MailOut SET mail_registry_id = NULL WHERE mail_registry_id = @p0 AND manproc_id = @p1", registryId, manProcId)
        End Sub

        ''' <summary>
        ''' Takes the letters deleted from the register's list out of the register (the letters
        ''' themselves stay) and accepts the list's changes.
        ''' </summary>
        Public Shared Sub RemoveFromMailRegistry(ByVal ds As MailOutDS, ByVal manProcId As Guid, ByVal registryId As Guid)
            Dim query As New BOQuery()
            For Each row As MailOutDS.MailOutRow In ds.MailOut.Select(Nothing, Nothing, DataViewRowState.Deleted)
                query.Run("UPDATE MailOut SET mail_registry_id = NULL WHERE mail_id = @p0 AND manproc_id = @p1 AND mail_registry_id = @p2",
                          row("mail_id", DataRowVersion.Original), manProcId, registryId)
            Next
            ds.MailOut.AcceptChanges()
        End Sub

        Public Shared Sub UpdateHasPinnedFile(ByVal mailId As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns("mail_id", mailId, {"has_pinned_file"}, hasPinnedFile)
        End Sub

        ''' <summary>The id of the letter's shipment at Russian Post.</summary>
        Public Shared Sub UpdateRussianPostIdByMailId(ByVal russianPostId As String, ByVal mailId As Guid)
            Adapter().UpdateColumns("mail_id", mailId, {"russian_post_id"}, russianPostId)
        End Sub

        ''' <summary>The track number and the cost (roubles) Russian Post gave the shipment.</summary>
        Public Shared Sub UpdateRussianPostInfoByRussianPostId(ByVal barcode As String, ByVal amount As Decimal, ByVal russianPostId As String)
            Adapter().UpdateColumns("russian_post_id", russianPostId, {"post_track_number", "russian_post_shipment_amount"}, barcode, amount)
        End Sub

    End Class

End Namespace
