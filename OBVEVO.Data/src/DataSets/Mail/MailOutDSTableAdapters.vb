Namespace MailOutDSTableAdapters

    ''' <summary>Reads and writes the outgoing letters of procedures (MailOut rows).</summary>
    Public Class MailOutTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT MailOut.* FROM MailOut"

        ''' <summary>Outgoing letters that no incoming letter answers yet.</summary>
        Private Const NotAnswered As String = "MailOut.reply_id IS NULL"

        Public Sub New()
            MyBase.New("MailOut", SelectText, "mail_id")
        End Sub

        Public Function Fill(ByVal table As MailOutDS.MailOutDataTable) As Integer
            Return FillWhere(table, "ORDER BY MailOut.send_date")
        End Function

        Public Function FillById(ByVal table As MailOutDS.MailOutDataTable, ByVal mailId As Guid) As Integer
            Return FillWhere(table, "MailOut.mail_id = @p0", mailId)
        End Function

        Public Function FillByManProcId(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 ORDER BY MailOut.send_date", manProcId)
        End Function

        ''' <summary>The letters sent from one day to another, both included.</summary>
        Public Function FillByManProcIdForPeriod(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.send_date >= @p1 AND MailOut.send_date < @p2 ORDER BY MailOut.send_date", manProcId, fromDate.Date, tillDate.Date.AddDays(1))
        End Function

        ''' <summary>The letters sent in a period whose "include in the report" flag is as given.</summary>
        Public Function FillByPeriodAndIncludeReport(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date, ByVal includeReport As Boolean) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.send_date >= @p1 AND MailOut.send_date < @p2 AND COALESCE(MailOut.include_report, FALSE) = @p3 ORDER BY MailOut.send_date",
                             manProcId, fromDate.Date, tillDate.Date.AddDays(1), includeReport)
        End Function

        Public Function FillByIncludeOtherData(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.include_report_other_data = TRUE ORDER BY MailOut.send_date", manProcId)
        End Function

        Public Function FillByRegistryId(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal registryId As Guid) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.mail_registry_id = @p1 ORDER BY MailOut.send_date", manProcId, registryId)
        End Function

        Public Function FillByManProcIdAndMailId(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal mailId As Guid) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.mail_id = @p1", manProcId, mailId)
        End Function

        ''' <summary>The letters that answer an incoming letter.</summary>
        Public Function FillByReplyId(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal replyId As Guid) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND MailOut.reply_id = @p1 ORDER BY MailOut.send_date", manProcId, replyId)
        End Function

        ''' <summary>
        ''' The letters an incoming letter can answer: those sent since a day (all without one),
        ''' only those not yet answered when asked, and the letter with the given id in any case.
        ''' </summary>
        Public Function FillForReply(ByVal table As MailOutDS.MailOutDataTable, ByVal manProcId As Guid, ByVal sinceDate As Date?, ByVal mailId As Guid, ByVal withoutReply As Boolean) As Integer
            Return FillWhere(table, "MailOut.manproc_id = @p0 AND ((MailOut.send_date >= @p1 OR @p2) AND (" & If(withoutReply, NotAnswered, "TRUE") & ") OR MailOut.mail_id = @p3) ORDER BY MailOut.send_date",
                             manProcId, If(sinceDate, Date.MinValue).Date, Not sinceDate.HasValue, mailId)
        End Function

        Public Function FillByOriginalDocumentId(ByVal table As MailOutDS.MailOutDataTable, ByVal originalDocumentId As Guid) As Integer
            Return FillWhere(table, "MailOut.original_document_id = @p0", originalDocumentId)
        End Function

        Public Function CountByManProcId(ByVal manProcId As Guid) As Long
            Return Convert.ToInt64(Scalar("SELECT COUNT(*) FROM MailOut WHERE manproc_id = @p0", manProcId))
        End Function

        Public Function CountByPeriod(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As Long
            Return Convert.ToInt64(Scalar("SELECT COUNT(*) FROM MailOut WHERE manproc_id = @p0 AND send_date >= @p1 AND send_date < @p2", manProcId, fromDate, tillDate))
        End Function

        ''' <summary>Sets columns of one letter, or of all letters of a register (by the key column).</summary>
        Public Function UpdateColumns(ByVal keyColumn As String, ByVal key As Object, ByVal columns As String(), ByVal ParamArray values As Object()) As Integer
            Dim sets As String = String.Join(", ", columns.Select(Function(c, i) c & " = @p" & i))
            Return Execute("UPDATE MailOut SET " & sets & " WHERE " & keyColumn & " = @p" & columns.Length, values.Concat({key}).ToArray())
        End Function

    End Class

End Namespace
