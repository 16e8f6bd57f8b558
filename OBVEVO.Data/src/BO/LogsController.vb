Imports OBVEVO.Domain.Logs

''' <summary>
''' Writes the journal of the users' actions (Logs): entries made at once (RecordNewLogInfo, the
''' generation of a document) and entries gathered for edited rows and saved together
''' (AddLogsToRow, SaveLogsToDB); reads an entry back as a LogInfo.
''' </summary>
Public Class LogsController

    Private ReadOnly _logs As LogsDS

    Public Sub New()
        Me.New(New LogsDS())
    End Sub

    ''' <summary>A controller gathering its entries into the given journal rows (logs.Logs), which the caller can count.</summary>
    Public Sub New(ByVal logs As LogsDS)
        _logs = logs
    End Sub

    ''' <summary>
    ''' Notes an action on a row (its table and the value of its first Guid column) for SaveLogsToDB;
    ''' creditorClaims or builderClaims name the section, the creditors' or the dwellings' registry.
    ''' </summary>
    Public Sub AddLogsToRow(ByVal row As DataRow, ByVal action As String, ByVal description As String, ByVal userId As Guid, ByVal manProcId As Guid, Optional ByVal creditorClaims As Boolean = False, Optional ByVal builderClaims As Boolean = False)
        Dim key As DataColumn = If(row.Table.PrimaryKey.FirstOrDefault(), row.Table.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) c.DataType Is GetType(Guid)))
        Dim recordId As Guid = If(key Is Nothing OrElse row.IsNull(key), Guid.Empty, CType(row(key), Guid))
        Dim section As String = If(creditorClaims, SectionType.CreditorClaims.GetDatabaseValue(), If(builderClaims, SectionType.BuilderCreditorClaims.GetDatabaseValue(), String.Empty))
        AddLogsToRow(row.Table.TableName, section, recordId, description, action, userId, manProcId)
    End Sub

    ''' <summary>Notes an action (actEvent) in a section on a record of a table, with its description, for SaveLogsToDB.</summary>
    Public Sub AddLogsToRow(ByVal tableName As String, ByVal nameSection As String, ByVal recordId As Guid, ByVal description As String, ByVal actEvent As String, ByVal userId As Guid, ByVal manProcId As Guid)
        Dim entry As LogsDS.LogsRow = _logs.Logs.NewLogsRow()
        entry.logs_id = Guid.NewGuid()
        entry.manproc_id = manProcId
        entry.author = userId
        entry.act_event = If(actEvent, String.Empty).Trim()
        entry.name_section = If(nameSection, String.Empty)
        entry.description = If(description, String.Empty)
        entry.name_table = tableName
        entry.id_record = recordId
        entry.date_change = Date.Now
        _logs.Logs.AddLogsRow(entry)
    End Sub

    ''' <summary>Writes the entries gathered by AddLogsToRow and not yet written (in the transaction given).</summary>
    Public Sub SaveLogsToDB(Optional ByVal transaction As IDbTransaction = Nothing)
        For Each entry As LogsDS.LogsRow In _logs.Logs.Where(Function(r) r.RowState = DataRowState.Added).ToList()
            Write(transaction, entry.manproc_id, entry.author, entry.act_event, entry.name_section, entry.description, entry.name_table, entry.id_record, Guid.Empty, entry.date_change, Nothing)
            entry.AcceptChanges()
        Next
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
