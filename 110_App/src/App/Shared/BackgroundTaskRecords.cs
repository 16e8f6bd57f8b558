/*
 * Loads task rows from a database into TaskRecord objects, and defines the JSON-mapped
 * ExportOptions settings. TaskRecordRepository has two loads over one caller-supplied
 * IDbConnection, which it never opens or closes itself. LoadRecords and LoadTargetedRecords each
 * build an SQL query from StringTable fragments, run it, fill one TaskRecord per row and keep only
 * the first row seen for each task id. Both fill paths share ReadCommonFields, which maps columns
 * by name, then set the owned and unassigned flags by different rules: the plain load compares the
 * source id with the current user, and the targeted load checks a state column.
 */
using App.DocumentScanning;
using App.Resources;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace App.Shared
{
    /// <summary>
    /// Holds one task row. The id, source, target, title and description come from
    /// ReadCommonFields, while the two flags are computed by the repository's fill methods rather
    /// than read from a column; an unset taskId stays Guid.Empty.
    /// </summary>
    public class TaskRecord
    {
        private Guid taskId;
        private Guid? sourceId;
        private Guid? targetId;
        private string title;
        private string description;
        private bool isOwned;
        private bool isUnassigned;
        public Guid GetTaskId()
        {
            return taskId;
        }
        public void SetTaskId(Guid value)
        {
            taskId = value;
        }
        public Guid? GetSourceId()
        {
            return sourceId;
        }
        public void SetSourceId(Guid? value)
        {
            sourceId = value;
        }
        public Guid? GetTargetId()
        {
            return targetId;
        }
        public void SetTargetId(Guid? value)
        {
            targetId = value;
        }
        public string GetTitle()
        {
            return title;
        }
        public void SetTitle(string value)
        {
            title = value;
        }
        public string GetDescription()
        {
            return description;
        }
        public void SetDescription(string value)
        {
            description = value;
        }
        public bool GetIsOwned()
        {
            return isOwned;
        }
        public void SetIsOwned(bool value)
        {
            isOwned = value;
        }
        public bool GetIsUnassigned()
        {
            return isUnassigned;
        }
        public void SetIsUnassigned(bool value)
        {
            isUnassigned = value;
        }
    }
    public class TaskRecordRepository
    {
        /// <summary>
        /// Borrowed from the caller; each load creates and disposes its own command and reader on
        /// it, but not the connection.
        /// </summary>
        private IDbConnection connection;
        public TaskRecordRepository(IDbConnection dbConnection)
        {
            connection = dbConnection;
        }
        /// <summary>
        /// Reads every row of the plain query and returns one record per distinct task id. If
        /// several rows share an id, the first one read wins, so the query's ORDER BY fragment
        /// decides which row's names and flags survive. A row whose id column is null leaves the id
        /// as Guid.Empty, so all such rows fold into a single entry.
        /// </summary>
        public IEnumerable<TaskRecord> LoadRecords(string key, Guid currentUserId)
        {
            var records = new Dictionary<Guid, TaskRecord>();
            var command = CreateRecordsCommand(key);
            using (command)
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    var record = new TaskRecord();
                    this.FillRecord(record, currentUserId, reader);
                    // ContainsKey guards Add, which would throw on a repeated key.
                    if (!records.ContainsKey(record.GetTaskId()))
                    {
                        records.Add(record.GetTaskId(), record);
                    }
                }
            }
            return records.Values.ToArray();
        }
        /// <summary>
        /// The fragments are appended in SQL clause order, one per line, so reordering them breaks
        /// the statement. The key is bound as a typed string parameter rather than spliced into the
        /// text.
        /// </summary>
        private IDbCommand CreateRecordsCommand(string key)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.TaskQuerySelect());
            query.AppendLine(StringTable.TaskQueryColumns());
            query.AppendLine(StringTable.TaskQueryOwnerColumns());
            query.AppendLine(StringTable.TaskQueryFrom());
            query.AppendLine(StringTable.TaskQueryJoin());
            query.AppendLine(StringTable.TaskQueryJoinCondition());
            query.AppendLine(StringTable.TaskQueryWhere());
            query.AppendLine(StringTable.TaskQueryOrderBy());
            var command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameterName(), DbType.String, key);
            return command;
        }
        /// <summary>
        /// The two flags are mutually exclusive: owned needs a target id and unassigned needs none.
        /// Example: source U, target T, current user U gives owned; source U, target T, current
        /// user V gives neither flag; no target gives unassigned whatever the source.
        /// </summary>
        private void FillRecord(TaskRecord record, Guid currentUserId, IDataReader reader)
        {
            this.ReadCommonFields(record, reader);
            if (record.GetSourceId().HasValue &&
                record.GetTargetId().HasValue)
            {
                if (currentUserId == record.GetSourceId().Value)
                {
                    record.SetIsOwned(true);
                }
            }
            if (!record.GetTargetId().HasValue)
            {
                record.SetIsUnassigned(true);
            }
        }
        /// <summary>
        /// Same row-to-record and first-row-wins dedupe as LoadRecords, but over the targeted query
        /// and with ownership decided by FillTargetedRecord.
        /// </summary>
        public IEnumerable<TaskRecord> LoadTargetedRecords(string key, Guid currentUserId)
        {
            var command = CreateTargetedRecordsCommand(key, currentUserId);
            var records = new Dictionary<Guid, TaskRecord>();
            using (command)
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    var record = new TaskRecord();
                    this.FillTargetedRecord(record, currentUserId, reader);
                    if (!records.ContainsKey(record.GetTaskId()))
                    {
                        records.Add(record.GetTaskId(), record);
                    }
                }
            }
            return records.Values.ToArray();
        }
        /// <summary>
        /// Binds two parameters: the current user id as a Guid under the name from
        /// StringTable.CachedString754(), and the key as a string, as in the plain query.
        /// </summary>
        private IDbCommand CreateTargetedRecordsCommand(string key, Guid currentUserId)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.TaskQuerySelect());
            query.AppendLine(StringTable.TargetedQueryColumns());
            query.AppendLine(StringTable.TargetedQueryStateColumn());
            query.AppendLine(StringTable.TaskQueryFrom());
            query.AppendLine(StringTable.TargetedQueryJoin());
            query.AppendLine(StringTable.TargetedQueryJoinCondition());
            query.AppendLine(StringTable.TargetedQuerySubscriptionJoin());
            query.AppendLine(StringTable.TargetedQuerySubscriptionCondition());
            query.AppendLine(StringTable.TargetedQueryUserJoin());
            query.AppendLine(StringTable.TargetedQueryUserCondition());
            query.AppendLine(StringTable.TaskQueryWhere());
            query.AppendLine(StringTable.TaskQueryOrderBy());
            var command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString754(), DbType.Guid, currentUserId);
            DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameterName(), DbType.String, key);
            return command;
        }
        /// <summary>
        /// Ownership here depends on the state column rather than on matching the source id to the
        /// current user. A null or missing value falls back to 5, which is outside the owned set,
        /// so such rows are never owned.
        /// </summary>
        private void FillTargetedRecord(TaskRecord record, Guid currentUserId, IDataReader reader)
        {
            int defaultState = 5;
            int firstOwnedState = 1;
            int secondOwnedState = 2;
            int thirdOwnedState = 3;
            this.ReadCommonFields(record, reader);
            var state = defaultState;
            var stateValue = reader.GetValue(reader.GetOrdinal(StringTable.StateColumnName()));
            if (stateValue == null ||
                stateValue.Equals(DBNull.Value))
            {
                state = defaultState;
            }
            else
            {
                // Convert.ToInt32 accepts any numeric column type the provider returns, such as a
                // short or a decimal, rather than only an int.
                state = Convert.ToInt32(stateValue);
            }
            var ownedStates = new int[] { firstOwnedState, secondOwnedState, thirdOwnedState };
            // Example: source and target both set with state 2 gives owned; state 4, or a missing
            // target, does not.
            if (record.GetSourceId().HasValue && 
                record.GetTargetId().HasValue && 
                ownedStates.Contains(state))
            {
                record.SetIsOwned(true);
            }
            if (!record.GetTargetId().HasValue)
            {
                record.SetIsUnassigned(true);
            }
        }
        /// <summary>
        /// Walks every column by name, so the column order in the query does not matter and unknown
        /// columns are ignored. Null cells are skipped, leaving the record's defaults or the local
        /// default texts in place.
        /// </summary>
        private void ReadCommonFields(TaskRecord record, IDataReader reader)
        {
            string surname = StringTable.DefaultText();
            string firstName = StringTable.DefaultText();
            string middleName = StringTable.DefaultText();
            string title = StringTable.DefaultText();
            string name = StringTable.DefaultText();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }
                var columnName = reader.GetName(i);
                if (columnName == StringTable.IdColumnName())
                {
                    record.SetTaskId(reader.GetGuid(i));
                }
                else if (columnName == StringTable.CachedString748())
                {
                    record.SetSourceId(reader.GetGuid(i));
                }
                else if (columnName == StringTable.CachedString747())
                {
                    record.SetTargetId(reader.GetGuid(i));
                }
                else if (columnName == StringTable.SurnameColumnName())
                {
                    surname = reader.GetString(i);
                }
                else if (columnName == StringTable.FirstNameColumnName())
                {
                    firstName = reader.GetString(i);
                }
                else if (columnName == StringTable.MiddleNameColumnName())
                {
                    middleName = reader.GetString(i);
                }
                else if (columnName == StringTable.TitleColumnName())
                {
                    title = reader.GetString(i);
                }
                else if (columnName == StringTable.NameColumnName())
                {
                    name = reader.GetString(i);
                }
            }
            // The description is built only when a source id is present. It combines the surname
            // with the first letters of the first and middle names, then trims it so that absent
            // parts do not leave edge spaces. Example: first name "Ann" contributes "A", and an
            // empty middle name contributes the default text.
            if (record.GetSourceId().HasValue)
            {
                record.SetDescription(string.Format(StringTable.OwnerNameFormat(),
                    surname,
                    (firstName != null && firstName.Length > 0) ? firstName[0].ToString() : StringTable.DefaultText(),
                    (middleName != null && middleName.Length > 0) ? middleName[0].ToString() : StringTable.DefaultText()).Trim());
            }
            // Falls back to the name column when the title is null or empty.
            record.SetTitle(!string.IsNullOrEmpty(title) ? title : name);
        }
    }
    /// <summary>
    /// Serialized with Newtonsoft.Json. The JsonProperty names fix the JSON keys, so AddSignature
    /// reads and writes "addSignatureAU" rather than its property name.
    /// </summary>
    public class ExportOptions
    {
        private bool openAfterSave;
        private string pathToSave;
        private bool addSignature;
        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave
        {
            get
            {
                return openAfterSave;
            }
            set
            {
                openAfterSave = value;
            }
        }
        [JsonProperty("pathToSave")]
        public string PathToSave
        {
            get
            {
                return pathToSave;
            }
            set
            {
                pathToSave = value;
            }
        }
        [JsonProperty("addSignatureAU")]
        public bool AddSignature
        {
            get
            {
                return addSignature;
            }
            set
            {
                addSignature = value;
            }
        }
    }
}
