Imports OBVEVO.Domain.Logs

''' <summary>
''' Writes the journal of the users' actions (Logs): entries made at once (RecordNewLogInfo, the
''' generation of a document) and entries gathered for edited rows and saved together
''' (AddLogsToRow, SaveLogsToDB); reads an entry back as a LogInfo.
''' </summary>
Public Class LogsController

    Private ReadOnly _pending As New List(Of Tuple(Of String, LogInfo))

    ''' <summary>Notes an action on a row (its table and the value of its first Guid column) for SaveLogsToDB.</summary>
    Public Sub AddLogsToRow(ByVal row As DataRow, ByVal action As String, ByVal description As String, ByVal userId As Guid, ByVal manProcId As Guid)
        Dim key As DataColumn = If(row.Table.PrimaryKey.FirstOrDefault(), row.Table.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) c.DataType Is GetType(Guid)))
        Dim recordId As Guid = If(key Is Nothing OrElse row.IsNull(key), Guid.Empty, CType(row(key), Guid))
        _pending.Add(Tuple.Create(If(action, String.Empty).Trim(), New LogInfo() With {
            .ManProcId = manProcId, .UserId = userId, .RecordId = recordId, .RecordDate = Date.Now,
            .Description = If(description, String.Empty), .TableName = row.Table.TableName}))
    End Sub

    ''' <summary>Writes the entries gathered by AddLogsToRow (in the transaction given) and forgets them.</summary>
    Public Sub SaveLogsToDB(ByVal transaction As IDbTransaction)
        For Each entry As Tuple(Of String, LogInfo) In _pending
            Dim info As LogInfo = entry.Item2
            Write(transaction, info.ManProcId, info.UserId, entry.Item1, String.Empty, info.Description, info.TableName, info.RecordId, Guid.Empty, info.RecordDate, Nothing)
        Next
        _pending.Clear()
    End Sub

    ''' <summary>Adds an entry: what was done (actEvent) in which section, described, to which record, with which document and file.</summary>
    Public Shared Sub RecordNewLogInfo(ByVal manProcId As Guid, ByVal userId As Guid, ByVal actEvent As String, ByVal nameSection As String, ByVal description As String, ByVal tableName As String, ByVal recordId As Guid, Optional ByVal documentId As Guid = Nothing, Optional ByVal recordDate As Date = Nothing, Optional ByVal filePath As String = Nothing)
        Write(Nothing, manProcId, userId, actEvent, nameSection, description, tableName, recordId, documentId, recordDate, filePath)
    End Sub

    Public Shared Sub RecordNewLogInfo(ByVal manProcId As Guid, ByVal userId As Guid, ByVal action As ActionType, ByVal section As SectionType, ByVal description As String, ByVal tableName As String, ByVal recordId As Guid, Optional ByVal documentId As Guid = Nothing, Optional ByVal recordDate As Date = Nothing, Optional ByVal filePath As String = Nothing)
        Write(Nothing, manProcId, userId, action.GetDatabaseValue(), section.GetDatabaseValue(), description, tableName, recordId, documentId, recordDate, filePath)
    End Sub

    ''' <summary>Adds the entry of a document made (or opened) for a procedure: its name and where it was saved.</summary>
    Public Shared Sub AddInfoToLogAboutGenerationDocument(ByVal manProcId As Guid, ByVal userId As Guid?, ByVal documentName As String, ByVal filePath As String,
                                                          Optional ByVal documentId As Guid? = Nothing, Optional ByVal action As ActionType = ActionType.GenerateDocument,
                                                          Optional ByVal section As SectionType = SectionType.Documents, Optional ByVal tableName As String = "Document")
        Write(Nothing, manProcId, userId.GetValueOrDefault(), action.GetDatabaseValue(), section.GetDatabaseValue(), documentName, tableName,
              documentId.GetValueOrDefault(), documentId.GetValueOrDefault(), Date.Now, filePath)
    End Sub

    Private Shared Sub Write(ByVal transaction As IDbTransaction, ByVal manProcId As Guid, ByVal userId As Guid, ByVal actEvent As String, ByVal nameSection As String, ByVal description As String,
                             ByVal tableName As String, ByVal recordId As Guid, ByVal documentId As Guid, ByVal recordDate As Date, ByVal filePath As String)
        Call New BO.BOQuery(transaction).Run(
            "INSERT INTO Logs (logs_id, manproc_id, author, act_event, name_section, description, name_table, id_record, document_id, date_change, file_path) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)",
            Guid.NewGuid(), Id(manProcId), Id(userId), DBCommon.DBValue(actEvent), DBCommon.DBValue(nameSection), DBCommon.DBValue(description),
            DBCommon.DBValue(tableName), Id(recordId), Id(documentId), If(recordDate.Year <= 1900, Date.Now, recordDate), DBCommon.DBValue(filePath))
    End Sub

    Private Shared Function Id(ByVal value As Guid) As Object
        Return If(value = Guid.Empty, DBNull.Value, CObj(value))
    End Function

    ''' <summary>An entry of the journal as a LogInfo (the action and section from their stored names).</summary>
    Public Shared Function GetLogInfo(ByVal row As LogsDS.LogsRow) As LogInfo
        Dim text As Func(Of String, String) = Function(column) If(row.IsNull(column), String.Empty, Convert.ToString(row(column)))
        Dim id As Func(Of String, Guid) = Function(column) If(row.IsNull(column), Guid.Empty, CType(row(column), Guid))
        Return New LogInfo() With {
            .LogId = id("logs_id"), .ManProcId = id("manproc_id"), .UserId = id("author"), .RecordId = id("id_record"),
            .RecordDate = If(row.Isdate_changeNull(), Date.MinValue, row.date_change),
            .ActionType = [Enum].GetValues(GetType(ActionType)).Cast(Of ActionType)().FirstOrDefault(Function(a) a.GetDatabaseValue() = text("act_event")),
            .SectionType = [Enum].GetValues(GetType(SectionType)).Cast(Of SectionType)().FirstOrDefault(Function(s) s.GetDatabaseValue() = text("name_section")),
            .Description = text("description"), .TableName = text("name_table"), .FilePath = text("file_path")}
    End Function

End Class
