Namespace MailDSTableAdapters

    ''' <summary>Reads and writes the incoming letters of procedures (MailIn rows).</summary>
    Public Class MailInTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT MailIn.* FROM MailIn"

        ''' <summary>Incoming letters that no outgoing letter answers yet.</summary>
        Private Const NotAnswered As String = "MailIn.reply_id IS NULL"

        Public Sub New()
            MyBase.New("MailIn", SelectText, "mail_id")
        End Sub

        Public Function FillById(ByVal table As MailDS.MailInDataTable, ByVal mailId As Guid) As Integer
            Return FillWhere(table, "MailIn.mail_id = @p0", mailId)
        End Function

        Public Function FillByManProcId(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 ORDER BY MailIn.receipt_date", manProcId)
        End Function

        ''' <summary>The letters received from one day to another, both included.</summary>
        Public Function FillByManProcIdForPeriod(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND MailIn.receipt_date >= @p1 AND MailIn.receipt_date < @p2 ORDER BY MailIn.receipt_date", manProcId, fromDate.Date, tillDate.Date.AddDays(1))
        End Function

        Public Function FillByIncludeReport(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal includeReport As Boolean) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND COALESCE(MailIn.include_report, FALSE) = @p1 ORDER BY MailIn.receipt_date", manProcId, includeReport)
        End Function

        Public Function FillByIncludeReportAndReplyId(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal includeReport As Boolean, ByVal replyId As Guid) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND COALESCE(MailIn.include_report, FALSE) = @p1 AND MailIn.reply_id = @p2 ORDER BY MailIn.receipt_date", manProcId, includeReport, replyId)
        End Function

        Public Function FillByIncludeOtherData(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND MailIn.include_report_other_data = TRUE ORDER BY MailIn.receipt_date", manProcId)
        End Function

        Public Function FillByManProcIdAndMailId(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal mailId As Guid) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND MailIn.mail_id = @p1", manProcId, mailId)
        End Function

        ''' <summary>The letters that answer an outgoing letter.</summary>
        Public Function FillByReplyId(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal replyId As Guid) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND MailIn.reply_id = @p1 ORDER BY MailIn.receipt_date", manProcId, replyId)
        End Function

        ''' <summary>
        ''' The letters an outgoing letter can answer: those received since a day (all without
        ''' one), only those not yet answered when asked, and the letter with the given id in any case.
        ''' </summary>
        Public Function FillForReply(ByVal table As MailDS.MailInDataTable, ByVal manProcId As Guid, ByVal sinceDate As Date?, ByVal mailId As Guid, ByVal withoutReply As Boolean) As Integer
            Return FillWhere(table, "MailIn.manproc_id = @p0 AND ((MailIn.receipt_date >= @p1 OR @p2) AND (" & If(withoutReply, NotAnswered, "TRUE") & ") OR MailIn.mail_id = @p3) ORDER BY MailIn.receipt_date",
                             manProcId, If(sinceDate, Date.MinValue).Date, Not sinceDate.HasValue, mailId)
        End Function

        Public Function CountByManProcId(ByVal manProcId As Guid) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM MailIn WHERE manproc_id = @p0", manProcId))
        End Function

        ''' <summary>
        ''' The answers to the procedure's requests: per incoming letter that answers an outgoing
        ''' one, the request's name and kind (MailOut.type_request) and who answered.
        ''' </summary>
        Public Function GetRepliesWithRequestType(ByVal manProcId As Guid) As DataTable
            Dim table As New DataTable()
            FillText(table, "SELECT MailIn.mail_id, COALESCE(MailOut.document_name, '') AS title, MailOut.type_request, MailIn.receipt_date, COALESCE(MailIn.sender, '') AS sender" &
                " FROM MailIn INNER JOIN MailOut ON MailIn.reply_id = MailOut.mail_id WHERE MailIn.manproc_id = @p0 ORDER BY MailIn.receipt_date", manProcId)
            Return table
        End Function

        Public Function UpdateColumn(ByVal mailId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE MailIn SET " & column & " = @p0 WHERE mail_id = @p1", value, mailId)
        End Function

    End Class

End Namespace
