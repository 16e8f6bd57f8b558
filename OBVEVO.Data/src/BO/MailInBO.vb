Imports OBVEVO.Data.MailDSTableAdapters
Imports OBVEVO.Domain.FA.PhysBanruptcyDoc

Namespace BO.Mail

    ''' <summary>
    ''' The incoming letters of the procedures (MailIn): numbering, reading for the register and
    ''' the reports, and the links to the outgoing letters they answer.
    ''' </summary>
    Public NotInheritable Class MailInBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As MailInTableAdapter
            Return New MailInTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Read(ByVal fill As Func(Of MailInTableAdapter, MailDS.MailInDataTable, Integer), Optional ByVal connection As IDbConnection = Nothing) As MailDS
            Dim result As New MailDS()
            fill(Adapter(Nothing, connection), result.MailIn)
            Return result
        End Function

        ''' <summary>The next number of the procedure's incoming letters: one more than the greatest.</summary>
        Public Shared Function GetNextMailInNumber(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return NextNumber("MailIn", "mail_number", "manproc_id = @p0", transaction, manProcId).ToString()
        End Function

        Public Shared Function GetCountMailIn(ByVal manProcId As Guid) As Integer
            Return Adapter().CountByManProcId(manProcId)
        End Function

        ''' <summary>A new letter row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewMailInRow(ByVal ds As MailDS) As MailDS.MailInRow
            Dim row As MailDS.MailInRow = ds.MailIn.NewMailInRow()
            row.mail_id = Guid.NewGuid()
            row.has_pinned_file = False
            Return row
        End Function

        ''' <summary>Saves the new letters of the data set and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As MailDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(Adapter(transaction), ds.MailIn, "mail_id")
        End Function

        Public Shared Sub Update(ByVal ds As MailDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.MailIn)
        End Sub

        ''' <summary>Writes the reply link, the reply number and the report text of the changed letters, the columns release 3.96 had.</summary>
        Public Shared Sub Update396(ByVal ds As MailDS)
            Call New UpperTableAdapter("MailIn", MailInTableAdapter.SelectText, "mail_id").UpdateColumns(ds.MailIn, "MailIn", "mail_id", "reply_id", "number_reply", "report_string")
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            Dim ds As MailDS = GetById(mailId)
            For Each row As DataRow In ds.MailIn.Rows
                row.Delete()
            Next
            Adapter().Update(ds.MailIn)
        End Sub

        Public Shared Sub UpdateHasPinnedFile(ByVal mailId As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn(mailId, "has_pinned_file", hasPinnedFile)
        End Sub

        ''' <summary>Takes the link to a deleted outgoing letter off the letters that answered it.</summary>
        Public Shared Sub ClearReplyByMailOutId(ByVal manProcId As Guid, ByVal mailOutId As Guid)
            Call New BO.BOQuery().Run("UPDATE MailIn SET reply_id = NULL WHERE manproc_id = @p0 AND reply_id = @p1", manProcId, mailOutId)
        End Sub

        Public Shared Function GetById(ByVal mailId As Guid) As MailDS
            Return Read(Function(a, t) a.FillById(t, mailId))
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As MailDS
            Return Read(Function(a, t) a.FillByManProcId(t, manProcId), connection)
        End Function

        Public Shared Function GetByManProcIdForPeriod(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As MailDS
            Return Read(Function(a, t) a.FillByManProcIdForPeriod(t, manProcId, fromDate, tillDate))
        End Function

        ''' <summary>The letters that go (or do not go) into the report of measures.</summary>
        Public Shared Function GetByManProcIdAndIncludeReport(ByVal manProcId As Guid, ByVal includeReport As Boolean) As MailDS
            Return Read(Function(a, t) a.FillByIncludeReport(t, manProcId, includeReport))
        End Function

        ''' <summary>The answers to one outgoing letter that go (or do not go) into the report of measures.</summary>
        Public Shared Function GetByManProcIDIncludeReportAndReplyId(ByVal manProcId As Guid, ByVal includeReport As Boolean, ByVal replyId As Guid) As MailDS
            Return Read(Function(a, t) a.FillByIncludeReportAndReplyId(t, manProcId, includeReport, replyId))
        End Function

        Public Shared Function GetByManProcIdAndIncludeOtherData(ByVal manProcId As Guid) As MailDS
            Return Read(Function(a, t) a.FillByIncludeOtherData(t, manProcId))
        End Function

        Public Shared Function GetByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailDS
            Return Read(Function(a, t) a.FillByManProcIdAndMailId(t, manProcId, mailId))
        End Function

        ''' <summary>The letters that answer the outgoing letter replyId.</summary>
        Public Shared Function GetByManProcIdAndReplyId(ByVal manProcId As Guid, ByVal replyId As Guid, Optional ByVal connection As IDbConnection = Nothing) As MailDS
            Return Read(Function(a, t) a.FillByReplyId(t, manProcId, replyId), connection)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, Nothing, mailId, True))
        End Function

        Public Shared Function GetByManProcIdAndReceiptDateOrMailId(ByVal manProcId As Guid, ByVal sinceDate As Date, ByVal mailId As Guid) As MailDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, mailId, False))
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndReceiptDateOrMailId(ByVal manProcId As Guid, ByVal sinceDate As Date, ByVal mailId As Guid) As MailDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, mailId, True))
        End Function

        Public Shared Function GetByManProcIdAndReceiptDate(ByVal manProcId As Guid, ByVal sinceDate As Date) As MailDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, Guid.Empty, False))
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndReceiptDate(ByVal manProcId As Guid, ByVal sinceDate As Date) As MailDS
            Return Read(Function(a, t) a.FillForReply(t, manProcId, sinceDate, Guid.Empty, True))
        End Function

        ''' <summary>The procedure's incoming letters that the user's filter finds.</summary>
        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As MailDS
            Dim result As New MailDS()
            FillFiltered(Adapter(), result.MailIn, MailInTableAdapter.SelectText, filterWhere, filterParams, "MailIn.manproc_id = @p0", manProcId)
            Return result
        End Function

        ''' <summary>
        ''' Writes into each letter's _reply the outgoing letter it answers, as the register shows
        ''' it: "№ 15. Запрос от 01.03.2015" ("_" for a letter without a send date).
        ''' </summary>
        Public Shared Sub SetReplyForMailIn(ByVal manProcId As Guid, ByVal ds As MailDS)
            Dim outgoing As Dictionary(Of Guid, MailOutDS.MailOutRow) = MailOutBO.GetByManProcId(manProcId).MailOut.ToDictionary(Function(r) r.mail_id)
            For Each row As MailDS.MailInRow In ds.MailIn
                Dim reply As MailOutDS.MailOutRow = Nothing
                If row.Isreply_idNull() OrElse Not outgoing.TryGetValue(row.reply_id, reply) Then Continue For
                row._reply = String.Format("№ {0}. {1} ", If(reply.Ismail_numberNull(), "", reply.mail_number), If(reply.Isdocument_nameNull(), "", reply.document_name)) &
                    If(reply.Issend_dateNull(), "_", "от " & reply.send_date.ToShortDateString())
            Next
        End Sub

        ''' <summary>The answers to the procedure's requests: the request's name and kind, and who answered.</summary>
        Public Shared Function GetWithReplyWithRequestType(ByVal manProcId As Guid) As List(Of RequestItemModel)
            Return Adapter().GetRepliesWithRequestType(manProcId).Rows.Cast(Of DataRow)().Select(Function(r) New RequestItemModel() With {
                .Title = CStr(r("title")), .RequestType = If(r.IsNull("type_request"), 0, Convert.ToInt32(r("type_request"))), .Sender = CStr(r("sender"))}).ToList()
        End Function

    End Class

End Namespace
