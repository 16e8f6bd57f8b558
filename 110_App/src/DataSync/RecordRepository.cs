/*
 * Static data-access helpers read and write the Records table of a ReportDataSet through a
 * WorkerAdapter bound to the shared DbConnectionManager.Connection. The write methods open a
 * ReadCommitted transaction or take the caller's one, attach it to the adapter commands, run Fill,
 * Update or ExecuteNonQuery, commit, and wrap any failure in a DataAccessException. Most loaders
 * pass the filled dataset to ApplyPeriods, which loads procedures and sets LinkedName on included
 * rows whose IncludedDate falls inside a procedure period. BuildXmlReport joins
 * LoadByIdOnConnection, the procedure's start and end dates and CreateRecordNode into one XML
 * string.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using Microsoft.VisualBasic.CompilerServices;
using GARTARO.DBHelpers.Controllers;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;

namespace DataSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordRepository
    {
        private static readonly log4net.ILog _log = LogFactory.GetLogger();

        /// <summary>
        /// Every member is static, so an instance exists only for callers that create one, such as
        /// COM clients of the ComVisible class.
        /// </summary>
        public RecordRepository()
        {
        }

        //Получить новую строку таблицы
        public static ReportDataSet.RecordRow NewRecord(ReportDataSet f)
        {
            // NewRecordRow returns a detached row. The caller must add it to f.Records before the
            // insert methods can see it as an Added change.
            var dr = f.Records.NewRecordRow();
            dr.Id = Guid.NewGuid();
            return dr;
        }

        //Получить список колонок таблицы
        public static DataColumn[] GetColumns(ReportDataSet f)
        {
            // Returns null for a null dataset. Otherwise the Id, name, registration, inclusion and
            // comment columns are what InsertWithGeneratedCommand and
            // UpdateModifiedWithGeneratedCommand pass to CommandController.
            return f is null ? null : new DataColumn[] { f.Records.IdColumn, f.Records.LastNameColumn, f.Records.FirstNameColumn, f.Records.MiddleNameColumn, f.Records.RegistrationNumberColumn, f.Records.RegistrationDateColumn, f.Records.IncludedDateColumn, f.Records.CommentColumn, f.Records.IsIncludedColumn };
        }

        //Вставить данные в БД из объекта
        public static Guid InsertRecord(ReportDataSet f, IDbTransaction trans = null)
        {
            var service = new WorkerAdapter(ref DbConnectionManager.Connection);

            try
            {
                // A null trans means this method owns the transaction, so it commits or rolls back
                // here. A caller-supplied transaction is left for the caller to finish.
                if (trans is null)
                    service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                else service.Transaction = trans;

                // Enlisting the insert command puts the written rows under the same transaction
                // that is committed or rolled back below.
                service.DataAdapter.InsertCommand.Transaction = service.Transaction;
                // GetChanges returns a copy that holds only the Added rows, so UpdateTable never
                // touches Unchanged, Modified or Deleted rows.
                var InsertedRows = (ReportDataSet.RecordDataTable)f.Records.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(service.DataAdapter, InsertedRows);
                // The copy, not f.Records, went through UpdateTable, so f.Records still holds the
                // rows as Added and a fresh GetChanges finds them. Only the first Id is returned:
                // with two added rows, both are written but only the first one's Id comes back.
                var row = (ReportDataSet.RecordRow)f.Records.GetChanges(DataRowState.Added).Rows[0];

                if (trans is null)
                    service.Transaction.Commit();

                return row.Id;
            }
            catch (Exception ex)
            {
                // Only a transaction opened here is rolled back. Whatever happens to a caller's
                // transaction stays with the caller.
                if (trans is null)
                    service.Transaction?.Rollback();

                throw new DataAccessException(StringTable.InsertErrorMessage(), ex);
            }
        }

        //Вставить данные в БД из объекта
        public static Guid InsertWithGeneratedCommand(ReportDataSet f, IDbTransaction trans = null)
        {
            var service = new WorkerAdapter(ref DbConnectionManager.Connection);

            try
            {
                if (trans is null)
                    service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                else service.Transaction = trans;

                // The adapter's insert command is replaced by one generated for the table name and
                // the GetColumns list, built on the shared connection.
                service.DataAdapter.InsertCommand = CommandController.GetInsertCommand(DbConnectionManager.Connection, f.Records.TableName, GetColumns(f));
                service.DataAdapter.InsertCommand.Transaction = service.Transaction;
                var InsertedRows = (ReportDataSet.RecordDataTable)f.Records.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(service.DataAdapter, InsertedRows);
                var row = (ReportDataSet.RecordRow)f.Records.GetChanges(DataRowState.Added).Rows[0];

                if (trans is null)
                    service.Transaction.Commit();

                return row.Id;
            }
            catch (Exception ex)
            {
                if (trans is null)
                    service.Transaction?.Rollback();

                throw new DataAccessException(StringTable.InsertErrorMessage(), ex);
            }
        }

        /// <summary>
        /// Reads the Id field of every row that matches the owner id and returns the values as
        /// strings. An owner with no rows gives an empty list.
        /// </summary>
        public static IEnumerable<string> LoadStrings(Guid ownerId)
        {
            var sql = StringTable.SelectByOwnerSql();

            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = sql;
                    DbAdapterHelper.AddValueParameter(command, StringTable.OwnerIdParameter(), ownerId);

                    using (var rdr = command.ExecuteReader())
                    {
                        // The list is filled completely before it is returned, so the reader and
                        // the command can be disposed as the using blocks exit.
                        var result = new List<string>();
                        while (rdr.Read())
                            result.Add(Conversions.ToString(rdr[StringTable.IdField()]));

                        return result;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadListErrorMessage(), ex);
            }
        }

        //Вставить добавленные строки в БД
        public static void InsertAddedRows(ReportDataSet f, IDbTransaction trans = null)
        {
            var service = new WorkerAdapter(ref DbConnectionManager.Connection);

            try
            {
                DataTable InsertedRows = f.Records.GetChanges(DataRowState.Added);
                // Returns before any transaction is opened when nothing was added, so an empty
                // change set costs no database round trip.
                if (InsertedRows is null || InsertedRows.Rows.Count == 0)
                    return;

                if (trans != null)
                    service.Transaction = trans;
                else service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                service.DataAdapter.InsertCommand.Transaction = service.Transaction;
                var InsertedDS = (ReportDataSet.RecordDataTable)f.Records.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(service.DataAdapter, InsertedDS);

                if (trans is null)
                    service.Transaction.Commit();
            }
            catch (Exception ex)
            {
                // Unlike InsertRecord, this rollback runs whether the transaction was opened here
                // or passed in by the caller.
                service.Transaction.Rollback();
                throw new DataAccessException(StringTable.InsertRowsErrorMessage(), ex);
            }
        }

        //Сохранить изменённые строки в БД
        public static void UpdateModified(ReportDataSet f)
        {
            // Declared outside the try so the catch block can reach its transaction.
            WorkerAdapter service = null;
            try
            {
                service = new WorkerAdapter(ref DbConnectionManager.Connection);
                service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                service.DataAdapter.UpdateCommand.Transaction = service.Transaction;
                // Only the Modified rows are sent, as a copy. The rows in f keep their Modified
                // state after a successful save.
                service.DataAdapter.Update(f.GetChanges(DataRowState.Modified));
                service.Transaction.Commit();
            }
            catch (Exception ex)
            {
                service.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateErrorMessage(), ex);
            }
        }

        //Сохранить изменённые строки в БД
        public static void UpdateModifiedWithGeneratedCommand(ReportDataSet f)
        {
            WorkerAdapter service = null;
            try
            {
                service = new WorkerAdapter(ref DbConnectionManager.Connection);
                service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The update command is generated for the GetColumns list, with Id as the only key
                // column that identifies the row to change.
                service.DataAdapter.UpdateCommand = CommandController.GetUpdateCommand(DbConnectionManager.Connection, f.Records.TableName, GetColumns(f), new DataColumn[] { f.Records.IdColumn });
                service.DataAdapter.UpdateCommand.Transaction = service.Transaction;
                service.DataAdapter.Update(f.GetChanges(DataRowState.Modified));
                service.Transaction.Commit();
            }
            catch (Exception ex)
            {
                service.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateErrorMessage(), ex);
            }
        }

        //Сохранить данные в БД
        public static void UpdateAll(ReportDataSet f)
        {
            WorkerAdapter service = null;
            try
            {
                service = new WorkerAdapter(ref DbConnectionManager.Connection);
                service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // All three commands are enlisted because Update(f) sends each row by its state:
                // Added rows are inserted, Modified rows updated and Deleted rows deleted.
                service.DataAdapter.InsertCommand.Transaction = service.Transaction;
                service.DataAdapter.UpdateCommand.Transaction = service.Transaction;
                service.DataAdapter.DeleteCommand.Transaction = service.Transaction;
                // The whole dataset is passed rather than a copy, so the adapter resolves the row
                // states in f itself.
                service.DataAdapter.Update(f);
                service.Transaction.Commit();
            }
            catch (Exception ex)
            {
                service.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveErrorMessage(), ex);
            }
        }

        //Получить данные из БД
        //Если "Имя записи" пустое то фильтрации не происходит
        public static ReportDataSet LoadAll(string nameRecord = "")
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                // SecondaryCommand serves as the select for this loader.
                service.DataAdapter.SelectCommand = service.SecondaryCommand;
                // A null or empty name leaves the command text as it is, so every row is loaded.
                // Any other value appends StringTable.NameFilterSql() and StringTable.mv() to the
                // command text and binds the name parameter.
                if (!string.IsNullOrEmpty(nameRecord))
                {
                    service.DataAdapter.SelectCommand.CommandText = service.DataAdapter.SelectCommand.CommandText + StringTable.NameFilterSql() + StringTable.mv();
                    DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.NameParameter(), nameRecord);
                }
                service.DataAdapter.Fill(Prototype);

                // Periods are applied with an empty Guid and the shared connection.
                return ApplyPeriods(Prototype, default(Guid), null);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadAllErrorMessage(), ex);
            }
        }

        //Получить данные из БД по идентификатору
        public static ReportDataSet LoadById(Guid id, ReportDataSet ds = null)
        {
            // Writes a warning with the class name on every call, including the indirect calls
            // made through GetName and UpdateDatesForIds.
            _log.WarnFormat(StringTable.ObsoleteMethodWarning(), nameof(RecordRepository));
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                // A passed-in dataset is filled in place and keeps its earlier rows.
                // UpdateDatesForIds relies on this to collect the rows of several ids in one
                // dataset.
                var Prototype = ds ?? new ReportDataSet();

                // The select command is taken through the AdapterBase view of the service and
                // bound to the record id parameter.
                service.DataAdapter.SelectCommand = ((AdapterBase)service).SelectCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.RecordIdParameter(), RecordHelper.ToDbValue(id));
                service.DataAdapter.Fill(Prototype);

                return ApplyPeriods(Prototype, default(Guid), null);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadByIdErrorMessage(), ex);
            }
        }

        //Получить данные из БД по идентификатору
        public static ReportDataSet LoadByIdOnConnection(Guid id, IDbConnection connection = null)
        {
            try
            {
                // A null connection falls back to the shared one. The same connection is then
                // passed to ApplyPeriods, so procedures and linked names load on it too.
                if (connection is null)
                    connection = DbConnectionManager.Connection;
                var service = new WorkerAdapter(ref connection);
                var Prototype = new ReportDataSet();

                service.DataAdapter.SelectCommand = service.SelectCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                service.DataAdapter.Fill(Prototype);

                return ApplyPeriods(Prototype, id, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        /// <summary>
        /// Возвращает данные из БД по идентификатору за период процедуры
        /// </summary>
        public static ReportDataSet LoadByIdAndPeriod(Guid id, ManagerProcedureDataSet.ManagerProcedureRow period = null)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                DateTime startDate, endDate;
                // Start is DateValue13, or DateValue1 when Column36 is null. End is DateValue8, or
                // DateValue2 when Column15 is null. BuildXmlReport selects both dates the same
                // way.
                if (period.IsColumn36Null())
                    startDate = period.DateValue1;
                else
                    startDate = period.DateValue13;

                if (period.IsColumn15Null())
                    endDate = period.DateValue2;
                else
                    endDate = period.DateValue8;

                // The service's InsertCommand serves as the select, bound to the id, start date
                // and end date parameters.
                service.DataAdapter.SelectCommand = service.InsertCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(startDate));
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(endDate));
                service.DataAdapter.Fill(Prototype);

                return ApplyPeriods(Prototype, id, null);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        public static ReportDataSet LoadActiveById(Guid id)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                service.DataAdapter.SelectCommand = service.SelectByDeptorIDAndIsMemberAssemblyCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                // The membership parameter is fixed at true.
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IsMemberParameter(), RecordHelper.ToDbValue(true));
                service.DataAdapter.Fill(Prototype);

                return ApplyPeriods(Prototype, id, null);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        public static ReportDataSet LoadByIdSimple(Guid id)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                // The service's UpdateCommand serves as the select, with only the id parameter.
                service.DataAdapter.SelectCommand = service.UpdateCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                service.DataAdapter.Fill(Prototype);

                return ApplyPeriods(Prototype, id, null);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        /// <summary>
        /// Tries every row, keeps going past failures, and returns true when at least one delete
        /// succeeded. For three rows where only the middle one fails, the other two are deleted and
        /// the result is true. Each element of c must be a RecordRow, or the foreach cast throws.
        /// </summary>
        public static bool TryDeleteAll(IList c, bool flag)
        {
            var flag1 = false;
            foreach (ReportDataSet.RecordRow dr in c)
            {
                if (TryDelete(dr, flag))
                    flag1 = true;
            }
            return flag1;
        }

        /// <summary>
        /// Each DeleteById runs in its own transaction, so a later failure never undoes an earlier
        /// delete.
        /// </summary>
        private static bool TryDelete(ReportDataSet.RecordRow dr, bool flag)
        {
            try
            {
                DeleteById(dr.Id);
                return true;
            }
            catch (Exception)
            {
                // The exception is swallowed and the Visual Basic error state is reset, so the
                // caller sees only the false result.
                ProjectData.ClearProjectError();
            }

            return false;
        }

        //Удалить данные в БД по идентификатору
        public static void DeleteById(Guid id)
        {
            WorkerAdapter service = null;
            try
            {
                service = new WorkerAdapter(ref DbConnectionManager.Connection);
                service.Transaction = service.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)service).DeleteCommand.Transaction = service.Transaction;
                // The id is written through late binding to the property named by
                // StringTable.ValuePropertyName() on the delete command's id parameter.
                NewLateBinding.LateSetComplex(((AdapterBase)service).DeleteCommand.Parameters[StringTable.DeleteIdParameter()], null, StringTable.ValuePropertyName(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
                ((AdapterBase)service).DeleteCommand.ExecuteNonQuery();
                service.Transaction.Commit();
            }
            catch (Exception ex)
            {
                service.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteErrorMessage(), ex);
            }
        }

        /// <summary>
        /// Loads the procedures once, then checks every included row against every procedure. A row
        /// gets the Name of the first item linked to each procedure whose period holds its
        /// IncludedDate, so when several periods match, the last match wins. Rows that are not
        /// included keep their LinkedName. The dataset is changed in place and the same instance is
        /// returned.
        /// </summary>
        public static ReportDataSet ApplyPeriods(
            ReportDataSet ds,
            Guid id = default,
            IDbConnection connection = null)
        {
            var procedures = ProcedureService.LoadInTransaction(id, null, connection);
            foreach (var dr in ds.Records)
            {
                if (dr.IsIncluded)
                {
                    foreach (var procedure in procedures.ManagerProcedure)
                    {
                        if (IsInPeriod(dr, procedure))
                            dr.LinkedName = RecordQueries.LoadByIdInTransaction(procedure.LinkedId, null, connection).Items[0].Name;
                    }
                }
            }

            return ds;
        }

        /// <summary>
        /// Looks only at whether IncludedDate is set, not at the IsIncluded flag.
        /// </summary>
        public static bool IsOpen(ReportDataSet.RecordRow dr)
        {
            return !dr.IsIncludedDateNull();
        }

        /// <summary>
        /// Both bounds are inclusive. For a start of 1 March, an end of 31 March and an
        /// IncludedDate of 31 March, the result is true. A null IncludedDate always gives false.
        /// </summary>
        public static bool IsInPeriod(ReportDataSet.RecordRow dr, ManagerProcedureDataSet.ManagerProcedureRow period)
        {
            if (!dr.IsIncludedDateNull())
            {
                // The end comes from ProcedureService.GetRowEffectiveDate, while the start uses
                // the same Column36 choice as the loaders.
                var endDate = ProcedureService.GetRowEffectiveDate(period);
                DateTime startDate;
                if (period.IsColumn36Null())
                    startDate = period.DateValue1;
                else
                    startDate = period.DateValue13;

                if (dr.IncludedDate >= startDate && dr.IncludedDate <= endDate)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Goes through LoadById, so every call logs the warning and runs ApplyPeriods. Returns the
        /// formatted name of the first row, or an empty string when none is found.
        /// </summary>
        public static string GetName(Guid id)
        {
            var ds = LoadById(id, null);
            if (ds.Records.Count > 0)
            {
                var dr = ds.Records[0];
                return TextUtils.FormatPersonName(dr.LastName, dr.FirstName, dr.MiddleName);
            }

            return string.Empty;
        }

        public static string BuildXmlReport(Guid id, Guid procedureId)
        {
            // Takes the first procedure row for procedureId as the reporting period.
            var procedure = ProcedureService.LoadByIdentifier(procedureId).ManagerProcedure[0];
            var doc = new XmlDocument();
            var ds = LoadByIdOnConnection(id, null);

            DateTime startDate, endDate;
            if (procedure.IsColumn36Null())
                startDate = procedure.DateValue1;
            else
                startDate = procedure.DateValue13;

            if (procedure.IsColumn15Null())
                endDate = procedure.DateValue2;
            else
                endDate = procedure.DateValue8;

            // The rows are copied to a list because the loop may change their IsIncluded flag.
            var rows = ds.Records.ToList();
            XmlNode root = doc.CreateElement(StringTable.RootElementName());
            doc.AppendChild(root);
            foreach (var dr in rows)
            {
                // A row included after the period end counts as not included for the report. For
                // an end of 31 March, an IncludedDate of 5 April clears IsIncluded, and the row is
                // written with the missing-value text as its included date. The change stays in
                // the local dataset.
                if (dr.IsIncluded && dr.IncludedDate > endDate)
                    dr.IsIncluded = false;

                // Rows that are not included always go to CreateRecordNode. Included rows dated
                // before the start are skipped.
                if (!dr.IsIncluded || dr.IncludedDate >= startDate)
                {
                    var node = CreateRecordNode(dr, doc, procedure);
                    if (node != null)
                        root.AppendChild(node);
                }
            }

            // No XML declaration is added to the document, so the returned string starts at the
            // root element.
            return doc.InnerXml;
        }

        /// <summary>
        /// Writes the name, code, registration date, included date and comment elements in that
        /// order. The included flag element is added only for included rows. An included row
        /// outside the period returns null after its elements are built, and the caller drops it.
        /// </summary>
        public static XmlNode CreateRecordNode(ReportDataSet.RecordRow dr, XmlDocument doc, ManagerProcedureDataSet.ManagerProcedureRow period)
        {
            XmlNode node = doc.CreateElement(StringTable.RecordElementName());
            XmlNode child = doc.CreateElement(StringTable.NameElementName());
            child.InnerText = TextUtils.FormatPersonName(dr.LastName, dr.FirstName, dr.MiddleName);
            node.AppendChild(child);

            child = doc.CreateElement(StringTable.CodeElementName());
            child.InnerText = dr.RegistrationNumber;
            node.AppendChild(child);

            child = doc.CreateElement(StringTable.RegistrationDateElementName());
            if (dr.IsRegistrationDateNull())
                child.InnerText = StringTable.MissingValueText();
            else
                child.InnerText = dr.RegistrationDate.ToLongDateString();
            node.AppendChild(child);

            child = doc.CreateElement(StringTable.IncludedDateElementName());
            // The included date is chosen by the IsIncluded flag, not by whether IncludedDate is
            // null.
            if (!dr.IsIncluded)
                child.InnerText = StringTable.MissingValueText();
            else
                child.InnerText = dr.IncludedDate.ToLongDateString();
            node.AppendChild(child);

            child = doc.CreateElement(StringTable.CommentElementName());
            child.InnerText = dr.Comment;
            node.AppendChild(child);

            if (dr.IsIncluded)
            {
                if (!IsInPeriod(dr, period))
                    return null;

                child = doc.CreateElement(StringTable.IsIncludedElementName());
                // The bool is written in its .NET text form, "True".
                child.InnerText = dr.IsIncluded.ToString();
                node.AppendChild(child);
            }

            return node;
        }

        public static ReportDataSet LoadByIdAndDate(Guid id, DateTime date)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                // The service's DeleteCommand serves as the select, bound to the id and date
                // parameters. The result skips ApplyPeriods.
                service.DataAdapter.SelectCommand = service.DeleteCommand;
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                service.DataAdapter.Fill(Prototype);

                return Prototype;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        public static ReportDataSet LoadUnfiltered(Guid id)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                service.DataAdapter.SelectCommand = service.SelectByCreditorCommand;
                // The owner id is bound as the raw Guid, without RecordHelper.ToDbValue, and the
                // result skips ApplyPeriods.
                DbAdapterHelper.AddValueParameter(service.DataAdapter.SelectCommand, StringTable.OwnerIdParameter(), id);
                service.DataAdapter.Fill(Prototype);

                return Prototype;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }

        /// <summary>
        /// Collects the rows of all ids in one dataset, sets the same IncludedDate on each, and
        /// saves them through the update command without opening a transaction. An empty ids array
        /// loads nothing, and an empty dataset is returned.
        /// </summary>
        public static ReportDataSet UpdateDatesForIds(Guid[] ids, DateTime date)
        {
            try
            {
                var service = new WorkerAdapter(ref DbConnectionManager.Connection);
                var Prototype = new ReportDataSet();

                foreach (var id in ids)
                    LoadById(id, Prototype);

                foreach (var dr in Prototype.Records)
                    dr.IncludedDate = date;

                service.DataAdapter.UpdateCommand = ((AdapterBase)service).UpdateCommand;
                service.DataAdapter.Update(Prototype);

                return Prototype;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadErrorMessage(), ex);
            }
        }
    }
}
