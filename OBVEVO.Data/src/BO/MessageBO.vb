Imports OBVEVO.Data.MessagesDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The user's message list (Messages): what the scheduler finds due in the procedures (meetings,
    ''' actions, reports, the end of procedures), what EFRSB published about their debtors, the news,
    ''' the answered analytics queries and the reminders of the database's upkeep. A message is added
    ''' once per object (once a day per object when asked), read, deleted and at last cleared away.
    ''' </summary>
    Public NotInheritable Class MessageBO

        ''' <summary>The object type the message list shows answered analytics queries under.</summary>
        Private Const AnalyticsQueryObject As Integer = 4
        ''' <summary>Read or deleted messages older than this are cleared away.</summary>
        Private Const KeepDays As Integer = 90
        ''' <summary>How many days before a report is due its reminder comes.</summary>
        Private Const ReportNoticeDays As Integer = 7
        ''' <summary>How old the last backup may be before the upkeep reminder comes.</summary>
        Private Const BackupDays As Integer = 30

        Private Sub New()
        End Sub

        Private Shared Function Adapter(ByVal connection As IDbConnection) As MessagesTableAdapter
            Return New MessagesTableAdapter() With {.Connection = connection}
        End Function

        ''' <summary>The user's messages, newest first (not those deleted).</summary>
        Public Shared Function GetAll(ByVal userId As Guid, Optional ByVal connection As IDbConnection = Nothing) As MessagesDS
            Dim result As New MessagesDS()
            Adapter(connection).FillByUser(result.Messages, userId)
            Return result
        End Function

        Public Shared Sub SetReaded(ByVal rows As MessagesDS.MessagesRow(), Optional ByVal connection As IDbConnection = Nothing)
            Dim adapter As MessagesTableAdapter = MessageBO.Adapter(connection)
            For Each row As MessagesDS.MessagesRow In rows
                adapter.Run("UPDATE Messages SET is_readed = TRUE WHERE message_id = @p0", row.message_id)
            Next
        End Sub

        Public Shared Sub SetDeletedMessageById(ByVal messageId As Guid, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(connection).Run("UPDATE Messages SET is_deleted = TRUE WHERE message_id = @p0", messageId)
        End Sub

        Public Shared Sub SetDeletedAll(ByVal userId As Guid, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(connection).Run("UPDATE Messages SET is_deleted = TRUE WHERE user_id = @p0", userId)
        End Sub

        ''' <summary>Clears away the user's read or deleted messages older than 90 days.</summary>
        Public Shared Sub DeleteOldMessages(ByVal userId As Guid, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(connection).Run("DELETE FROM Messages WHERE user_id = @p0 AND (is_readed = TRUE OR is_deleted = TRUE) AND date_created < @p1", userId, Date.Today.AddDays(-KeepDays))
        End Sub

        ''' <summary>Adds a message about an object unless the user has one (one of today, when perDay); True when added.</summary>
        Private Shared Function Add(ByVal connection As IDbConnection, ByVal userId As Guid, ByVal objectType As Integer, ByVal objectId As Guid, ByVal title As String, ByVal perDay As Boolean) As Boolean
            Dim adapter As MessagesTableAdapter = MessageBO.Adapter(connection)
            Dim existing As Object = New BOQuery(Nothing, connection).Value("SELECT MAX(date_created) FROM Messages WHERE user_id = @p0 AND object_type = @p1 AND object_id = @p2", userId, objectType, objectId)
            If existing IsNot Nothing AndAlso (Not perDay OrElse CDate(existing).Date = Date.Today) Then Return False
            adapter.Insert(userId, objectType, objectId, title)
            Return True
        End Function

        Private Shared Function Today(ByVal day As Date) As Date
            Return If(day = Date.MinValue, Date.Today, day.Date)
        End Function

        Private Shared Function DebtorName(ByVal debtors As DeptorDS, ByVal deptorId As Guid) As String
            Dim row As DeptorDS.DeptorRow = If(debtors Is Nothing, Nothing, debtors.Deptor.FirstOrDefault(Function(d) d.deptor_id = deptorId))
            Return If(row Is Nothing OrElse row.IsnameNull(), String.Empty, row.name)
        End Function

        Private Shared Function OfTypes(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal connection As IDbConnection, ParamArray types As DBCommon.ManagerProcedureType()) As Boolean
            Dim systemType As Guid = ManagerProcedureBO.DefineParentId(procedure.procedure_id, connection)
            Return types.Any(Function(t) DBCommon.GetGuid(t) = systemType)
        End Function

        ''' <summary>The meetings of the procedures not yet held that come within the next days.</summary>
        Public Shared Sub CheckNewAssembly(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal days As Integer, ByVal perDay As Boolean, ByVal connection As IDbConnection, ByVal day As Date)
            Dim d As Date = Today(day)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
                For Each meeting As AssemblyDS.AssemblyRow In AssemblyBO.GetAssembliesByManProcID(procedure.manproc_id, connection).Assembly
                    If meeting.Isassembly_dateNull() OrElse (Not meeting.IsdoneNull() AndAlso meeting.done) Then Continue For
                    If meeting.assembly_date.Date < d OrElse meeting.assembly_date.Date > d.AddDays(days) Then Continue For
                    Add(connection, userId, DBCommon.MessageObjectType.Assembly, meeting.assembly_id,
                        String.Format("Собрание {0:dd.MM.yyyy} — {1}", meeting.assembly_date, DebtorName(debtors, procedure.deptor_id)), perDay)
                Next
            Next
        End Sub

        ''' <summary>The actions of the procedures' plans not yet done that are due within the next days.</summary>
        Public Shared Sub CheckNewAction(ByVal procedures As ManagerProcedureDS, ByVal userId As Guid, ByVal days As Integer, ByVal perDay As Boolean, ByVal connection As IDbConnection, Optional ByVal day As Date = Nothing)
            Dim d As Date = Today(day)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
                For Each status As ActionStatusDS.ActionStatusRow In ActionStatusBO.GetByProcedure(procedure.manproc_id, connection).ActionStatus
                    If status.Isplanned_dateNull() OrElse (Not status.Isdone_actionNull() AndAlso status.done_action) Then Continue For
                    If status.planned_date.Date < d OrElse status.planned_date.Date > d.AddDays(days) Then Continue For
                    Dim action As ActionDS.ActionRow = ActionBO.GetById(status.action_id, connection).Action.FirstOrDefault()
                    Add(connection, userId, DBCommon.MessageObjectType.ActionDocument, status.action_id,
                        String.Format("Мероприятие «{0}» до {1:dd.MM.yyyy}", If(action Is Nothing OrElse action.IsnameNull(), "", action.name), status.planned_date), perDay)
                Next
            Next
        End Sub

        ''' <summary>The procedures whose end comes within the next days.</summary>
        Public Shared Sub CheckNewFinishProcedure(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal days As Integer, ByVal connection As IDbConnection, ByVal day As Date)
            Dim d As Date = Today(day)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
                If procedure.Isprocedure_finishNull() OrElse procedure.procedure_finish.Date < d OrElse procedure.procedure_finish.Date > d.AddDays(days) Then Continue For
                Add(connection, userId, DBCommon.MessageObjectType.Reminder, procedure.manproc_id,
                    String.Format("Окончание процедуры {0:dd.MM.yyyy} — {1}", procedure.procedure_finish, DebtorName(debtors, procedure.deptor_id)), False)
            Next
        End Sub

        ''' <summary>
        ''' The manager's report to the creditors, due every three months from the start of the
        ''' procedure (of the given types), when the next one is due within a week.
        ''' </summary>
        Private Shared Sub CheckReports(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal connection As IDbConnection, ByVal day As Date,
                                        ByVal title As String, ParamArray types As DBCommon.ManagerProcedureType())
            Dim d As Date = Today(day)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure.Where(Function(p) OfTypes(p, connection, types))
                If procedure.Isprocedure_startNull() Then Continue For
                Dim due As Date = procedure.procedure_start.Date
                While due < d
                    due = due.AddMonths(3)
                End While
                If due = procedure.procedure_start.Date OrElse due > d.AddDays(ReportNoticeDays) Then Continue For
                Add(connection, userId, DBCommon.MessageObjectType.Reminder, New Guid(procedure.manproc_id.ToString().Substring(0, 24) & due.ToString("ddMMyyyy") & "0000"),
                    String.Format("{0} до {1:dd.MM.yyyy} — {2}", title, due, DebtorName(debtors, procedure.deptor_id)), False)
            Next
        End Sub

        Public Shared Sub CheckNewReportFinManager(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal connection As IDbConnection, ByVal day As Date)
            CheckReports(procedures, debtors, userId, connection, day, "Отчёт финансового управляющего", DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.ManagerProcedureType.PropertyRealization)
        End Sub

        Public Shared Sub CheckNewReportKP(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal connection As IDbConnection, ByVal day As Date)
            CheckReports(procedures, debtors, userId, connection, day, "Отчёт конкурсного управляющего", DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        End Sub

        ''' <summary>The decrees of the court (EFRSB ArbitralDecree) published about the procedures' debtors since a day, each once.</summary>
        Private Shared Sub CheckDecrees(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal objectType As DBCommon.MessageObjectType, ByVal title As String, ByVal connection As IDbConnection, ByVal day As Date)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
                Dim decrees As New DataTable()
                Call New BOQuery(Nothing, connection).Fill(decrees, "SELECT message_guid, publish_date FROM ElrolorMessages WHERE debtor_id = @p0 AND message_type = @p1 AND publish_date >= @p2 AND message_guid IS NOT NULL",
                                                         procedure.deptor_id, "ArbitralDecree", day)
                For Each decree As DataRow In decrees.Rows
                    Add(connection, userId, objectType, DirectCast(decree("message_guid"), Guid),
                        String.Format("{0} {1:dd.MM.yyyy} — {2}", title, decree("publish_date"), DebtorName(debtors, procedure.deptor_id)), False)
                Next
            Next
        End Sub

        Public Shared Sub CheckNewProcedureImplementationFedresurse(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal connection As IDbConnection, ByVal day As Date)
            CheckDecrees(procedures, debtors, userId, DBCommon.MessageObjectType.Elrolor, "На ЕФРСБ опубликован судебный акт о введении процедуры", connection, day)
        End Sub

        Public Shared Sub CheckNewAssignedManager(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal objectType As DBCommon.MessageObjectType, ByVal connection As IDbConnection, ByVal day As Date)
            CheckDecrees(procedures, debtors, userId, objectType, "На ЕФРСБ опубликован судебный акт об утверждении управляющего", connection, day)
        End Sub

        ''' <summary>
        ''' The EFRSB trade results about the procedures' debtors published since a day that declare
        ''' the trade failed (fewer than two bids admitted), each once.
        ''' </summary>
        Public Shared Sub CheckNewMessageInvalidDeal(ByVal procedures As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal connection As IDbConnection, ByVal day As Date)
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
                Dim results As New DataTable()
                Call New BOQuery(Nothing, connection).Fill(results, "SELECT message_guid, publish_date FROM ElrolorMessages WHERE debtor_id = @p0 AND message_type = @p1 AND publish_date >= @p2 AND message_guid IS NOT NULL AND body ILIKE @p3",
                                                         procedure.deptor_id, "TradeResult", day, "%несостоявш%")
                For Each result As DataRow In results.Rows
                    Add(connection, userId, DBCommon.MessageObjectType.Elrolor, DirectCast(result("message_guid"), Guid),
                        String.Format("На ЕФРСБ опубликовано сообщение о признании торгов несостоявшимися {0:dd.MM.yyyy} — {1}", result("publish_date"), DebtorName(debtors, procedure.deptor_id)), False)
                Next
            Next
        End Sub

        ''' <summary>A citizen's sale of property without a held creditors' meeting gets the reminder of its first meeting; a held one takes it away.</summary>
        Public Shared Sub CheckFirstMeetingForRi(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal debtor As DeptorDS.DeptorRow, ByVal userId As Guid, ByVal connection As IDbConnection)
            If Not OfTypes(procedure, connection, DBCommon.ManagerProcedureType.PropertyRealization) Then Return
            Dim held As Boolean = AssemblyBO.GetFirstDoneOrIncompleteAssembly(procedure.manproc_id, AssemblyType.Creditors, connection).Assembly.Count > 0
            If held Then
                Adapter(connection).Run("DELETE FROM Messages WHERE user_id = @p0 AND object_type = @p1 AND object_id = @p2", userId, CInt(DBCommon.MessageObjectType.AssemblyNotify), procedure.manproc_id)
            Else
                Add(connection, userId, DBCommon.MessageObjectType.AssemblyNotify, procedure.manproc_id,
                    "Проведите первое собрание кредиторов — " & If(debtor Is Nothing OrElse debtor.IsnameNull(), "", debtor.name), False)
            End If
        End Sub

        ''' <summary>The news of the program the manager has no message of yet (of any edition or of the one in use).</summary>
        Public Shared Sub CheckNews(ByVal managerId As Guid, ByVal productEdition As String, ByVal connection As IDbConnection)
            Dim news As New NewsDS()
            Call New BOQuery(Nothing, connection).Fill(news.News, "SELECT N.* FROM News AS N")
            For Each row As DataRow In news.News.Rows
                Add(connection, managerId, DBCommon.MessageObjectType.News, DirectCast(row("news_id"), Guid), If(row.IsNull("title"), "Новость", CStr(row("title"))), False)
            Next
        End Sub

        ''' <summary>The user's analytics queries that were answered: a message each; the caller is told when one was added.</summary>
        Public Shared Sub CheckQuery(ByVal email As String, ByVal changed As EventHandler, ByVal sender As Object, ByVal userId As Guid, ByVal connection As IDbConnection)
            Dim added As Boolean = False
            For Each query As AnalyticsQueryDS.AnalyticsQueryRow In AnalyticsQueryBO.GetByEmail(email, connection).AnalyticsQuery
                If query.Isdate_completeNull() Then Continue For
                added = Add(connection, userId, AnalyticsQueryObject, query.analytics_query_id, "Готов ответ на запрос: " & If(query.IsnameNull(), "", query.name), False) OrElse added
            Next
            If added AndAlso changed IsNot Nothing Then changed(sender, EventArgs.Empty)
        End Sub

        ''' <summary>The reminder to back the database up when its last backup (SystemTable DATEBACKUP) is older than 30 days or missing.</summary>
        Public Shared Sub CheckMaintenanceMessages(ByVal userId As Guid, ByVal connection As IDbConnection)
            Dim text As Object = New BOQuery(Nothing, connection).Value("SELECT Value FROM SystemTable WHERE Key = @p0", "DATEBACKUP")
            Dim last As Date
            If text IsNot Nothing AndAlso Date.TryParse(CStr(text), last) AndAlso last >= Date.Today.AddDays(-BackupDays) Then Return
            Add(connection, userId, DBCommon.MessageObjectType.FileDbMaintenance, Guid.Empty, "Сделайте резервную копию базы данных", True)
        End Sub

    End Class

End Namespace
