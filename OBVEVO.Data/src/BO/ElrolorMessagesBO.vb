Imports OBVEVO.Domain.Efrsb

Namespace BO

    ''' <summary>The EFRSB messages loaded for the debtors (ElrolorMessages).</summary>
    Public NotInheritable Class ElrolorMessagesBO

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

        Public Shared Sub DeleteMessage(ByVal messageId As Integer)
            Call New BOQuery().Run("DELETE FROM ElrolorMessages WHERE message_id = @p0", messageId)
        End Sub

    End Class

End Namespace
