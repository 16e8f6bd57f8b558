Imports OBVEVO.Domain.Efrsb

Namespace BO

    ''' <summary>The EFRSB messages loaded for the debtors (ElrolorMessages).</summary>
    Partial Public NotInheritable Class ElrolorMessagesBO

        Private Sub New()
        End Sub

        ''' <summary>A debtor's messages of a kind (all kinds for an empty one), latest first.</summary>
        Public Shared Function GetAllElrolorMessagesByDebtorIdAndType(ByVal debtorId As Guid, ByVal messageType As String) As List(Of FedresursMessageRecord)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table, "SELECT * FROM ElrolorMessages WHERE debtor_id = @p0 AND (@p1 = '' OR message_type = @p1) ORDER BY publish_date DESC", debtorId, If(messageType, String.Empty))
            Dim v As Func(Of DataRow, String, Object) = Function(r, c) If(r.IsNull(c), Nothing, r(c))
            Return table.Rows.Cast(Of DataRow)().Select(Function(r) New FedresursMessageRecord() With {
                .MessageId = CInt(If(v(r, "message_id"), 0)), .DebtorId = debtorId, .Revision = CInt(If(v(r, "revision"), 0)), .Body = CStr(v(r, "body")),
                .PublishDate = CDate(If(v(r, "publish_date"), Date.MinValue)), .MessageType = CStr(v(r, "message_type")), .MessageNumber = CStr(v(r, "message_number")),
                .MessageGuid = If(v(r, "message_guid") Is Nothing, Nothing, v(r, "message_guid").ToString()),
                .MessageArbitralDecreeType = CShort(If(v(r, "arbitral_decree_type"), -1S)), .DecisionType = CStr(v(r, "decision_type"))}).ToList()
        End Function

        ''' <summary>A debtor's messages of every kind, latest first.</summary>
        Public Shared Function GetAllElrolorMessagesByDebtorId(ByVal debtorId As Guid) As List(Of FedresursMessageRecord)
            Return GetAllElrolorMessagesByDebtorIdAndType(debtorId, String.Empty)
        End Function

        ''' <summary>Keeps a message loaded for the debtor (its id is given by the table).</summary>
        Public Shared Sub AddMessage(ByVal debtorId As Guid, ByVal message As FedresursMessageRecord)
            Dim messageGuid As Object = DBNull.Value
            Dim parsed As Guid
            If Guid.TryParse(message.MessageGuid, parsed) Then messageGuid = parsed
            Call New BOQuery().Run("INSERT INTO ElrolorMessages (debtor_id, revision, body, publish_date, message_type, message_number, message_guid, arbitral_decree_type, decision_type) " &
                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                                   debtorId, message.Revision, DBCommon.DBValue(message.Body), message.PublishDate, DBCommon.DBValue(message.MessageType), DBCommon.DBValue(message.MessageNumber),
                                   messageGuid, message.MessageArbitralDecreeType, DBCommon.DBValue(message.DecisionType))
        End Sub

        Public Shared Sub DeleteMessage(ByVal messageId As Integer)
            Call New BOQuery().Run("DELETE FROM ElrolorMessages WHERE message_id = @p0", messageId)
        End Sub

    End Class

End Namespace
