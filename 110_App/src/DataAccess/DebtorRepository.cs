/*
 * Reads, writes and formats debtor records through ProcedureAdapter commands that run on the
 * shared DbConnectionManager.Connection, and returns filled DebtorTable sets, flags or formatted
 * strings. Write paths either open a ReadCommitted transaction or join one the caller passes in.
 * They run adapter inserts, updates or deletes plus follow-up calls into DebtorRepository2 and
 * GuidLinkStore, then commit; on failure they roll back and rethrow as DataAccessException. Export
 * turns a debtor's rows into a sorted RecordList, serializes it to XML, hashes the XML with MD5
 * and hands it to PackageCodec. Many paths branch on FeatureFlags.IsFeatureEnabled, which changes
 * query parameters, follow-up link work and how saving is done. MapDebtorFullInfo combines one row
 * and the debtor's family lists into the domain DebtorFullInfo object.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Data;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using GARTARO.DBHelpers;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using PersonalPropertyReports;
using Reporting2;

using OBVEVO.Domain.DebtorFamily;

namespace DataAccess
{
    // Работа с данными должников
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class DebtorRepository
    {
		/// <summary>
		/// Logger for the InfoFormat messages written around write operations. Its name comes from
		/// StringTable, so every method here writes to the same logger.
		/// </summary>
		protected static log4net.ILog InfoLog = log4net.LogManager.GetLogger(StringTable.aIm());
        /// <summary>
        /// Second logger, used by LoadDebtorRows to write warn-level messages with the class name
        /// before and after its fill.
        /// </summary>
        private static log4net.ILog _logc = LogFactory.A();

        /// <summary>
        /// Возвращает упакованную информацию о должниках
        /// </summary>
        /// <param name="debtorPhysicalID">ID должника</param>
        /// <param name="serializedInfo">Out-параметр, в который помещается контрольная сумма данных</param>
        /// <param name="p_trans">Транзакция. Если null - не будет иcпользоваться в запросах.</param>
        public static string ExportDebtorsToXml(Guid debtorPhysicalID, ref string serializedInfo, IDbTransaction p_trans = null)
        {
            // Items is assigned a new ArrayList explicitly before any record is added, so the Add
            // calls below have a list to work on.
            RecordList numbersHierarchyInfo = new RecordList();
            numbersHierarchyInfo.Items = new ArrayList();

            // loadAll is true, so LoadDebtorDataCore returns every fetched row without its
            // in-memory Select filter. The caller's transaction, when given, is attached to the
            // select so it reads inside that transaction.
            DebtorTable debtorsNumbersInfo = LoadDebtorDataInTransaction(debtorPhysicalID, true, p_trans);

            foreach (DebtorTable.DebtorRow dvRow in debtorsNumbersInfo.A)
            {
                // One DebtorRecord per row, built from three columns of the row.
                DebtorRecord numberInfo = new DebtorRecord(dvRow.B, dvRow.a, dvRow.A);
                numbersHierarchyInfo.Items.Add(numberInfo);
            }

            // Sorting with GuidComparer puts the records in a fixed order before serialization, so
            // the XML text and the MD5 taken from it do not depend on the order the query returned
            // rows in.
            numbersHierarchyInfo.Items.Sort(new GuidComparer());

            // The checksum goes out through the ref parameter and the packed text is the return
            // value. Both come from the same serialized string.
            return SerializeExportPackage(numbersHierarchyInfo, ref serializedInfo);
        }

        /// <summary>
        /// Сериализует объект RecordList и возвращает упакованную строку
        /// Также возвращает контрольную сумму сериализованных данных
        /// </summary>
        public static string SerializeExportPackage(RecordList obj, ref string serializedInfo)
        {
            // Serializes with RecordList as the declared type, so the XML root matches what
            // DeserializeExportPackage expects when it reads the text back as RecordList.
            string serializedValue = CommonHelpers.SerializeToXml(obj, typeof(RecordList));
            // One StringTable text is replaced by another before hashing. The checksum therefore
            // covers the replaced text, and any reader that recomputes it must apply the same
            // replacement first.
            serializedValue = serializedValue.Replace(StringTable.aIN(), StringTable.aIn());

            // MD5 is taken over the UTF-8 bytes of the XML and written as lower-case hex into
            // serializedInfo. It is computed before packing, so it describes the XML, not the
            // string returned below.
            serializedInfo = CommonHelpers.Md5HexLower(Encoding.UTF8.GetBytes(serializedValue.ToCharArray()));

            // The returned string is whatever PackageCodec.b produces from the XML.
            return PackageCodec.b(serializedValue);
        }

        /// <summary>
        /// Shortcut for the generic overload with RecordList as the target type.
        /// </summary>
        public static RecordList DeserializeExportPackage(string serializedInfo)
        {
            return DeserializeExportPackage<RecordList>(serializedInfo);
        }

        public static T DeserializeExportPackage<T>(string serializedInfo)
        {
            // The input first goes through PackageCodec.A together with the value of
            // PackageCodec.B(). The result is then deserialized from XML as type T and converted
            // with Conversions.ToGenericParameter. Exceptions from these calls are not caught here
            // and reach the caller unwrapped.
            return Conversions.ToGenericParameter<T>(CommonHelpers.DeserializeFromXml(PackageCodec.A(serializedInfo, PackageCodec.B()), typeof(T)));
        }

        /// <summary>
        /// Загружает полученные данные в базу данных
        /// </summary>
        public static void ApplyDebtorChanges(Guid debtor_id, ReportWriter numbersInfo)
        {
            // Declared outside the try so the catch block can roll it back.
            IDbTransaction trans = null;
            try
            {
                InfoLog.InfoFormat(StringTable.aIO());

                // One ReadCommitted transaction covers all four passes below and the
                // DebtorRepository2 call. Nothing is committed until the end, so a failure in any
                // pass undoes the earlier ones.
                trans = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // The adapter shares the connection and is bound to the transaction. Its delete,
                // update and insert commands are re-bound to it before each use below.
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                qProv.Transaction = trans;

                // First pass over Inputs: for each record's Key, the procedures are loaded inside
                // the transaction and each one is cascade-deleted. This happens before the second
                // pass deletes the Input records themselves.
                foreach (DebtorRecord numberInfo in numbersInfo.Inputs)
                {
                    ManagerProcedureDataSet procedures = ProcedureService.LoadInTransaction(numberInfo.Key, trans, null);

                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
                    {
                        // Logs the name looked up from procedure.a, read inside the same
                        // transaction.
                        InfoLog.InfoFormat(StringTable.aIo(), RecordQueries.GetNameById(procedure.a, trans));
                        ProcedureService.DeleteBookingCascade(procedure.A, procedure.a, procedure.B, trans);
                    }
                }

                // Second pass over Inputs: runs the adapter's DeleteCommand once per record, with
                // the record's Key as its only parameter.
                foreach (DebtorRecord employeeInfo in numbersInfo.Inputs)
                {
                    // Inside the loop the delete command is re-bound to the transaction and its
                    // parameters are cleared. Without the Clear, the parameter added for the
                    // previous record would stay on the command next to the new one.
                    InfoLog.InfoFormat(StringTable.aIP(), employeeInfo.Code);
                    ((AdapterBase)qProv).DeleteCommand.Transaction = qProv.Transaction;
                    ((AdapterBase)qProv).DeleteCommand.Parameters.Clear();
                    DbAdapterHelper.AddValueParameter(((AdapterBase)qProv).DeleteCommand, StringTable.vf(), RecordHelper.ToDbValue(employeeInfo.Key));
                    ((AdapterBase)qProv).DeleteCommand.ExecuteNonQuery();
                }

                // Third pass over Outputs: each existing row is reloaded inside the transaction,
                // its first row gets Title and Code, and it is written back through the adapter.
                // If the load returns no rows, A[0] throws and the whole batch rolls back.
                foreach (DebtorRecord numberInfo in numbersInfo.Outputs)
                {
                    InfoLog.InfoFormat(StringTable.aIp(), numberInfo.Code);
                    DebtorTable debtorNumberData = LoadDebtorInTransaction(numberInfo.Key, trans);
                    debtorNumberData.A[0].a = numberInfo.Title;
                    debtorNumberData.A[0].B = numberInfo.Code;

                    // Only the UpdateCommand is bound to the transaction before Update writes the
                    // modified row.
                    qProv.DataAdapter.UpdateCommand.Transaction = qProv.Transaction;
                    qProv.DataAdapter.Update(debtorNumberData);
                }

                // Fourth pass over Warnings: each record becomes a new row that is inserted and
                // then linked.
                foreach (DebtorRecord numberInfo in numbersInfo.Warnings)
                {
                    InfoLog.InfoFormat(StringTable.aIQ(), numberInfo.Code);

                    // A fresh table per record, so InsertDebtorRow and SaveRelatedRecords, which
                    // both read GetChanges(Added), see exactly this one row.
                    DebtorTable debtorPhoneData = new DebtorTable();

                    // CreateDebtorRow gives the row a fresh Guid. It is overwritten two steps
                    // later with the incoming Key, so the inserted row keeps the identity it had
                    // in the package.
                    DebtorTable.DebtorRow debtorPhoneRowData = CreateDebtorRow(debtorPhoneData);

                    debtorPhoneData.A.A(debtorPhoneRowData);

                    debtorPhoneRowData.A = numberInfo.Key;

                    // Ties the new row to the debtor_id argument. SaveRelatedRecords later uses
                    // this value in its link check.
                    debtorPhoneRowData.o = debtor_id;

                    debtorPhoneRowData.a = numberInfo.Title;

                    debtorPhoneRowData.B = numberInfo.Code;

                    debtorPhoneRowData.C = StringTable.aIq();

                    debtorPhoneRowData.c = StringTable.LocalText566();

                    // G is set to 1. FormatDebtorName and FormatDebtorFullName give G == 2
                    // separate handling, so these rows take their other branch.
                    debtorPhoneRowData.G = 1;

                    debtorPhoneRowData.e = StringTable.aIR();
                    debtorPhoneRowData.F = StringTable.aIR();

                    // The insert returns the row's A value. SaveRelatedRecords then writes that
                    // value into its own copy of the added row before checking and saving the
                    // link.
                    System.Guid debtorsNumberId = InsertDebtorRow(debtorPhoneData, trans, qProv);

                    SaveRelatedRecords(debtorPhoneData, debtorsNumberId, trans);
                }

                // Runs after all four passes, inside the same transaction, so its work is
                // committed or rolled back together with them.
                DebtorRepository2.A(debtor_id, trans);

                trans.Commit();
            }
            catch (Exception ee)
            {
                // Rolls back everything done in the passes and rethrows the original exception
                // wrapped in DataAccessException.
                trans.Rollback();
                throw new DataAccessException(StringTable.aIr(), ee);
            }
        }

        /// <summary>
        /// Создает запись в главной таблице информации о должнике, возвращает ее Guid
        /// </summary>
        public static System.Guid InsertDebtorRow(DebtorTable mainDocumentDataList, System.Data.IDbTransaction p_trans, ProcedureAdapter qProv)
        {
            // GetChanges(Added) returns a separate copy that holds only the added rows. With no
            // added rows it returns null and the next line throws. The caller must therefore add
            // the row to the table before calling.
            System.Data.DataTable underTableInfo = mainDocumentDataList.A.GetChanges(System.Data.DataRowState.Added);

            // Only the first added row is read, for the log line. The write below sends the whole
            // copy.
            DebtorTable.DebtorRow text_guids = (DebtorTable.DebtorRow)underTableInfo.Rows[0];

            qProv.Transaction = p_trans;
            qProv.DataAdapter.InsertCommand.Transaction = qProv.Transaction;

            // Defaults stay empty when the paired check call returns true, so the log line shows
            // empty text for those columns.
            string _NameText = String.Empty;
            string _ShortNameText = String.Empty;
            string _NumberTemplateType = String.Empty;
            string _ExtraText = String.Empty;

            if (!text_guids.ap())
            {
                _NameText = text_guids.B;
            }
            if (!text_guids.ar())
            {
                _ShortNameText = text_guids.C;
            }
            if (!text_guids.at())
            {
                _NumberTemplateType = text_guids.D;
            }
            if (!text_guids.bk())
            {
                _ExtraText = text_guids.y;
            }

            // The copy is written, not the source table. The source rows keep their Added state,
            // which is why the next line, and later SaveRelatedRecords, can still find them with
            // GetChanges(Added).
            DbAdapterHelper.UpdateTable(qProv.DataAdapter, underTableInfo);

            // The Guid comes from a second GetChanges call on the source table, so it is the A
            // value of the first added row as the caller set it. Example: in ApplyDebtorChanges
            // this is numberInfo.Key.
            System.Guid _returned_guid = ((DebtorTable.DebtorRow)mainDocumentDataList.A.GetChanges(System.Data.DataRowState.Added).Rows[0]).A;

            // Logged after the write, so a failed write leaves no log line for the row.
            InfoLog.InfoFormat(StringTable.aIS(), _NameText, _ShortNameText, _NumberTemplateType, _ExtraText);

            return _returned_guid;
        }

        /// <summary>
        /// Сохраняет связанные записи добавленного должника
        /// </summary>
        public static void SaveRelatedRecords(DebtorTable mainDocumentDataList, Guid physicalDebtorId, IDbTransaction p_trans)
        {
            // Again works on a GetChanges copy of the added rows. The assignment below changes the
            // copy, not the caller's table.
            DebtorTable.DebtorDataTable underTable = (DebtorTable.DebtorDataTable)mainDocumentDataList.A.GetChanges(System.Data.DataRowState.Added);

            DebtorTable.DebtorRow text_guids = underTable[0];
            // Writes the id returned by InsertDebtorRow into the copy before the link check uses
            // it.
            text_guids.A = physicalDebtorId;

            // The link table is saved only when no link exists for the pair (o, A) in this
            // transaction. Calling twice with the same pair therefore does not write it twice.
            if (!GuidLinkStore.LinkExists(text_guids.o, text_guids.A, p_trans))
                GuidLinkStore.SaveTable(p_trans, underTable);
        }

        public static DebtorTable.DebtorRow CreateDebtorRow(DebtorTable debtorData)
        {
            // The row from aQ gets a fresh Guid in A. ApplyDebtorChanges adds it to the table
            // separately and then replaces A.
            DebtorTable.DebtorRow row = debtorData.A.aQ();
            row.A = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Создает запись в главной таблице информации о должнике, возвращает ее Guid
        /// </summary>
        public static Guid InsertDebtor(DebtorTable mainDocumentDataList, System.Data.IDbTransaction p_trans = null)
        {
            // The adapter is created before the try, so the catch can reach its Transaction.
            ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

            Guid phys_debtor_id;

            try
            {
                // The method opens and owns a transaction only when the caller passes none. It
                // then commits or rolls back only that transaction and leaves a caller's
                // transaction for the caller to finish.
                if (p_trans == null)
                {
                    qProv.Transaction = qProv.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    qProv.Transaction = p_trans;
                }

                phys_debtor_id = InsertDebtorRow(mainDocumentDataList, qProv.Transaction, qProv);

                // With the flag on, only the row insert happens. The link save and the
                // DebtorRepository2 call are skipped.
                if (!FeatureFlags.IsFeatureEnabled)
                {
                    SaveRelatedRecords(mainDocumentDataList, phys_debtor_id, qProv.Transaction);

                    // Takes o from the first row of the caller's table, not from the GetChanges
                    // copy.
                    DebtorRepository2.A(mainDocumentDataList.A[0].o, qProv.Transaction);
                }

                if (p_trans == null)
                {
                    qProv.Transaction.Commit();
                }
            }
            catch (Exception e)
            {
                if (p_trans == null)
                {
                    // The null-conditional covers a BeginTransaction that threw before Transaction
                    // was assigned.
                    qProv.Transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.aIs(), e);
            }

            return phys_debtor_id;
        }

        /// <summary>
        /// Определяет, нужно ли обновлять запись с данным номером
        /// </summary>
        public static bool IsDebtorUpdateDue(string NumberOfRecord)
        {
            // With the feature flag on, no record is due for update, whatever its number.
            if (FeatureFlags.IsFeatureEnabled)
            {
                return false;
            }

            int intNum = 0;

            // The setting sets the rule: 1 means every record is due, a value above 1 means
            // records whose number divides evenly by it, and 0 or less means none.
            int mod = ((GARTARO.Settings.Interfaces.IAMAPSettings)GARTARO.Settings.CommonSettings.AMASettings).NewDebtorUpdateMethod;

            // Example with mod 5: "15" is due, "7" is not, and "abc" is not because TryParse
            // fails. With mod 1 the text is not checked at all, so "abc" is due.
            return mod == 1 || (mod > 1 && Int32.TryParse(NumberOfRecord, out intNum) && Conversions.ToDouble(NumberOfRecord) % mod == 0);
        }

        /// <summary>
        /// Сохраняет данные о должниках в базу данных
        /// </summary>
        public static void SaveDebtor(DebtorTable numbersInfo, bool allowUpdate = false)
        {
            IDbTransaction trans = null;
            try
            {
                // With the flag on, the save runs in its own ReadCommitted transaction through
                // SaveDebtorInTransaction. Otherwise DocumentSync saves it, and no transaction is
                // opened here.
                if (FeatureFlags.IsFeatureEnabled)
                {
                    trans = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    SaveDebtorInTransaction(numbersInfo, trans);
                    trans.Commit();
                }
                else
                {
                    // The lock stops other threads in this process that lock the same connection
                    // object from using it while DocumentSync saves.
                    lock (DbConnectionManager.Connection)
                    {
                        // allowUpdate chooses which DocumentSync save runs. Its default false
                        // selects SaveModifiedRecords.
                        if (allowUpdate)
                        {
                            DocumentSync.SaveWithDemandRecords(numbersInfo);
                        }
                        else
                        {
                            DocumentSync.SaveModifiedRecords(numbersInfo);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // trans is null on the DocumentSync branch, or when BeginTransaction itself threw,
                // so the rollback is skipped in those cases.
                if (trans != null)
                {
                    trans.Rollback();
                }

                throw new DataAccessException(StringTable.aIT(), e);
            }
        }

        public static void SaveDebtorInTransaction(DebtorTable numbersInfo, IDbTransaction trans)
        {
            try
            {
                // The adapter is created per call on the shared connection. Only its UpdateCommand
                // is bound to the caller's transaction before Update runs.
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                qProv.DataAdapter.UpdateCommand.Transaction = trans;

                // rowsAffected is the count Update reports for the rows it wrote. It decides below
                // whether the manager follow-up runs.
                int rowsAffected = qProv.DataAdapter.Update(numbersInfo);

                // Logs every row still in the table after Update, not only the rows that changed.
                foreach (DebtorTable.DebtorRow numberInfo in numbersInfo.A)
                {
                    string name = string.Empty;
                    string shortName = string.Empty;
                    string templateType = string.Empty;
                    string extra = string.Empty;

                    if (!numberInfo.ap())
                    {
                        name = numberInfo.B;
                    }
                    if (!numberInfo.ar())
                    {
                        shortName = numberInfo.C;
                    }
                    if (!numberInfo.at())
                    {
                        templateType = numberInfo.D;
                    }
                    if (!numberInfo.bk())
                    {
                        extra = numberInfo.y;
                    }

                    InfoLog.InfoFormat(StringTable.aIt(), name, shortName, templateType, extra);
                }

                // The manager follow-up runs only when at least one row was written and the flag
                // is off.
                if (rowsAffected > 0 && !FeatureFlags.IsFeatureEnabled)
                {
                    // Loads the manager set inside the caller's transaction, then calls
                    // DebtorRepository2.A with each manager's Column01 in the same transaction.
                    ManagerDataSet managers = DebtorRepository2.A(trans);
                    foreach (ManagerDataSet.ManagerRow manager in managers.Managers)
                    {
                        DebtorRepository2.A(manager.Column01, trans);
                    }
                }
            }
            catch (Exception e)
            {
                // The transaction is not rolled back here; that is left to whoever owns it, as
                // SaveDebtor does.
                throw new DataAccessException(StringTable.aIT(), e);
            }
        }

        public static IEnumerable<string> GetDebtorValues(Guid debtorPhysicalID)
        {
            // The query text comes from StringTable and takes one parameter, the debtor id. Each
            // row contributes the value of the column named by StringTable.Ks().
            string selectString = StringTable.aIU();

            try
            {
                using (System.Data.IDbCommand selectCommand = DbConnectionManager.Connection.CreateCommand())
                {
                    selectCommand.CommandText = selectString;

                    DbAdapterHelper.AddValueParameter(selectCommand, StringTable.wK(), debtorPhysicalID);

                    using (IDataReader rdr = selectCommand.ExecuteReader())
                    {
                        // The list is filled inside the using blocks, so reader and command are
                        // disposed before the caller sees it. No matching rows gives an empty
                        // list, not null.
                        List<string> lis = new List<string>();

                        while (rdr.Read())
                        {
                            lis.Add(Conversions.ToString(rdr[StringTable.Ks()]));
                        }

                        return lis;
                    }
                }
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIu(), e);
            }
        }

        public static IEnumerable<string> GetDebtorValuesAlt(Guid employeeID)
        {
            // Same shape as GetDebtorValues but with its own query text and error message. The
            // parameter name and the column read are the same.
            string selectString = StringTable.aIV();

            try
            {
                using (System.Data.IDbCommand selectCommand = DbConnectionManager.Connection.CreateCommand())
                {
                    selectCommand.CommandText = selectString;

                    DbAdapterHelper.AddValueParameter(selectCommand, StringTable.wK(), employeeID);

                    using (IDataReader rdr = selectCommand.ExecuteReader())
                    {
                        List<string> lis = new List<string>();

                        while (rdr.Read())
                        {
                            lis.Add(Conversions.ToString(rdr[StringTable.Ks()]));
                        }

                        return lis;
                    }
                }
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIv(), e);
            }
        }

        /// <summary>
        /// Возвращает список должников с дополнительным условием отбора
        /// </summary>
        public static DebtorTable LoadDebtorsByFilter(bool needOnlyEmployees, string param_str)
        {
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // The select is swapped to SecondaryCommand before the text is extended, so the
                // appended fragment lands on that command's text.
                qProv.DataAdapter.SelectCommand = qProv.SecondaryCommand;

                System.Data.IDbCommand _command = qProv.DataAdapter.SelectCommand;

                // param_str is appended to the SQL text as is and is not parameterized. The caller
                // must pass a fragment that fits at the end of this query.
                _command.CommandText += param_str;

                qProv.DataAdapter.Fill(debtorPhysicalList);

                // When needOnlyEmployees is true, every fetched row is returned. When it is false,
                // the rows are filtered in memory below.
                if (needOnlyEmployees)
                {
                    return debtorPhysicalList;
                }

                DebtorTable debtorList = new DebtorTable();

                // DataTable.Select applies the StringTable filter expression to the rows already
                // loaded, and Merge copies the matching rows into a new typed set.
                debtorList.Merge(debtorPhysicalList.A.Select(StringTable.aIW()));

                return debtorList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIw(), e);
            }
        }

        /// <summary>
        /// Возвращает список должников
        /// </summary>
        public static DebtorTable LoadDebtorsOnConnection(bool needOnlyEmployees, IDbConnection cn = null)
        {
            // A null connection falls back to the shared one. The adapter then works on whichever
            // connection was chosen.
            if (cn == null) cn = DbConnectionManager.Connection;
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref cn);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // Same query and filter as LoadDebtorsByFilter, but without any appended
                // condition.
                qProv.DataAdapter.SelectCommand = qProv.SecondaryCommand;

                qProv.DataAdapter.Fill(debtorPhysicalList);

                if (needOnlyEmployees)
                {
                    return debtorPhysicalList;
                }

                DebtorTable debtorList = new DebtorTable();

                debtorList.Merge(debtorPhysicalList.A.Select(StringTable.aIW()));

                return debtorList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIw(), e);
            }
        }

        public static DebtorTable LoadAllDebtors()
        {
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // Uses the open-procedures select with no parameters and no in-memory filter, and
                // returns every row it fetches.
                qProv.DataAdapter.SelectCommand = qProv.SelectForOpenedProceduresCommand;

                qProv.DataAdapter.Fill(debtorPhysicalList);

                return debtorPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIX(), e);
            }
        }

        /// <summary>
        /// Возвращает информацию о должнике в DebtorTable
        /// </summary>
        public static DebtorTable LoadDebtorData(Guid debtor_physical_id, bool loadAll)
        {
            // Runs without a transaction on the shared connection.
            return LoadDebtorDataCore(debtor_physical_id, loadAll, DbConnectionManager.Connection, null);
        }

        /// <summary>
        /// Возвращает информацию о должнике в DebtorTable
        /// </summary>
        public static DebtorTable LoadDebtorDataInTransaction(Guid debtor_physical_id, bool loadAll, IDbTransaction p_trans)
        {
            // Joins the given transaction, so rows written earlier in it are visible to this read.
            return LoadDebtorDataCore(debtor_physical_id, loadAll, DbConnectionManager.Connection, p_trans);
        }

        /// <summary>
        /// Возвращает информацию о должнике в DebtorTable
        /// </summary>
        /// <param name="debtor_physical_id"></param>
        /// <param name="loadAll">Если false, записи отбираются по дополнительному условию</param>
        /// <param name="cn"></param>
        /// <param name="p_trans"></param>
        public static DebtorTable LoadDebtorDataCore(Guid debtor_physical_id, bool loadAll, IDbConnection cn, IDbTransaction p_trans)
        {
            // A null connection falls back to the shared one, matching the other loaders.
            if (cn == null) cn = DbConnectionManager.Connection;

            ProcedureAdapter qProv = new ProcedureAdapter(ref cn);
            try
            {
                DebtorTable debtorPhysicalList = new DebtorTable();

                // The select runs the command the adapter exposes as UpdateCommand, with the
                // debtor id as its one parameter.
                qProv.DataAdapter.SelectCommand = qProv.UpdateCommand;

                // A transaction is attached only when given. Without one, the command runs on the
                // connection outside any transaction.
                if (p_trans != null)
                {
                    qProv.Transaction = p_trans;
                    qProv.DataAdapter.SelectCommand.Transaction = p_trans;
                }

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(debtor_physical_id));

                qProv.DataAdapter.Fill(debtorPhysicalList);

                // loadAll true returns the raw fill. Otherwise the same StringTable filter used by
                // the list loaders is applied in memory.
                if (loadAll)
                {
                    return debtorPhysicalList;
                }

                DebtorTable debtorList = new DebtorTable();

                debtorList.Merge(debtorPhysicalList.A.Select(StringTable.aIW()));

                return debtorList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aIw(), e);
            }
        }

        /// <summary>
        /// Выдает основные сведения о должнике
        /// </summary>
        public static DebtorTable LoadDebtorDefault(Guid debtor_physical_id)
        {
            // No connection and no transaction, so LoadDebtorRows uses the shared connection.
            return LoadDebtorRows(debtor_physical_id, null, null);
        }

        public static DebtorTable LoadDebtorOnConnection(Guid debtor_physical_id, IDbConnection p_conn)
        {
            // Reads on the given connection without a transaction.
            return LoadDebtorRows(debtor_physical_id, p_conn, null);
        }

        public static DebtorTable LoadDebtorInTransaction(Guid debtor_physical_id, IDbTransaction p_trans)
        {
            // Reads on the shared connection inside the given transaction.
            return LoadDebtorRows(debtor_physical_id, null, p_trans);
        }

        /// <summary>
        /// Выдает основные сведения о должнике
        /// </summary>
        /// <returns>Информацию о должнике в виде основного набора данных</returns>
        public static DebtorTable LoadDebtorRows(Guid debtor_physical_id, IDbConnection p_conn, IDbTransaction p_trans)
        {
            // A null connection falls back to the shared one before the adapter is created on it.
            if (p_conn == null) p_conn = DbConnectionManager.Connection;

            // Warn-level entries with the class name bracket the fill. Only the second is written
            // when the fill succeeds, so a missing second entry shows a failed read.
            _logc.WarnFormat(StringTable.ue(), typeof(DebtorRepository).Name);

            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref p_conn);

                // The select is the command exposed by the AdapterBase cast, not the one the list
                // loaders use.
                qProv.DataAdapter.SelectCommand = ((AdapterBase)qProv).SelectCommand;

                if (p_trans != null) qProv.DataAdapter.SelectCommand.Transaction = p_trans;

                // The parameter is named by StringTable.vf(), the same name the delete and flag
                // commands in this class use for the debtor id.
                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.vf(), RecordHelper.ToDbValue(debtor_physical_id));

                DebtorTable debtorPhysicalList = new DebtorTable();

                qProv.DataAdapter.Fill(debtorPhysicalList);

                _logc.WarnFormat(StringTable.aIx(), typeof(DebtorRepository).Name);

                return debtorPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        public static DebtorTable LoadDebtorByKey(Guid debtorId, Guid procedureTypeId, string category)
        {
            try
            {
                // Loads the procedure type by id and takes its first row. A missing type makes
                // A[0] throw, which is wrapped as DataAccessException.
                RecordSet2.ProcedureTypeRecord procedureType = RecordQueries.LoadByIdInTransaction(procedureTypeId, null, null).A[0];

                Guid typeId = procedureType.A;
                // typeId is the record's A unless m() returns false, in which case E is used
                // instead.
                if (!procedureType.m())
                {
                    typeId = procedureType.E;
                }

                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                qProv.DataAdapter.SelectCommand = qProv.SelectCommand;

                // The debtor id parameter is added only with the flag off. With it on, the query
                // gets just the type and category parameters.
                if (!FeatureFlags.IsFeatureEnabled)
                {
                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(debtorId));
                }

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.VX(), RecordHelper.ToDbValue(typeId));
                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.VG(), RecordHelper.ToDbValue(category));

                qProv.DataAdapter.Fill(debtorPhysicalList);

                return debtorPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        public static DebtorTable LoadDebtorByKeyChecked(Guid debtorId, Guid procedureTypeId, string category)
        {
            try
            {
                RecordSet2.ProcedureTypeRecord procedureType = RecordQueries.LoadByIdInTransaction(procedureTypeId, null, null).A[0];

                Guid typeId = procedureType.A;
                if (!procedureType.m())
                {
                    typeId = procedureType.E;
                }

                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // Same parameters and type choice as LoadDebtorByKey, but the select runs the
                // command the adapter exposes as InsertCommand.
                qProv.DataAdapter.SelectCommand = qProv.InsertCommand;

                if (!FeatureFlags.IsFeatureEnabled)
                {
                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(debtorId));
                }

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.VX(), RecordHelper.ToDbValue(typeId));
                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.VG(), RecordHelper.ToDbValue(category));

                qProv.DataAdapter.Fill(debtorPhysicalList);

                return debtorPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        /// <summary>
        /// Удаляет должника и обновляет связанные с ним записи
        /// </summary>
        public static void DeleteDebtor(Guid debtorId)
        {
            ProcedureAdapter qProv = null;
            try
            {
                // The name is read before the delete, outside the transaction, so the log after
                // commit can still show it.
                string debtorName = GetDebtorField(debtorId, null, null);

                qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                // The adapter and its ReadCommitted transaction are created inside the try, so the
                // catch relies on both having been assigned.
                qProv.Transaction = qProv.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);

                ((AdapterBase)qProv).DeleteCommand.Transaction = qProv.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)qProv).DeleteCommand, StringTable.vf(), RecordHelper.ToDbValue(debtorId));
                ((AdapterBase)qProv).DeleteCommand.ExecuteNonQuery();

                // With the flag off, linked ids are read after the delete inside the same
                // transaction, and each one is passed to DebtorRepository2.A before the commit.
                if (!FeatureFlags.IsFeatureEnabled)
                {
                    Guid[] linkedIds = GuidLinkStore.GetLinkedIds(debtorId, qProv.Transaction);
                    foreach (Guid linkedId in linkedIds)
                    {
                        DebtorRepository2.A(linkedId, qProv.Transaction);
                    }
                }

                qProv.Transaction.Commit();

                // Logged only after a successful commit.
                InfoLog.InfoFormat(StringTable.aIY(), debtorName);
            }
            catch (Exception ee)
            {
                qProv.Transaction.Rollback();
                throw new DataAccessException(StringTable.aIy(), ee);
            }
        }

        public static bool HasDebtorRecords(Guid debtor_id)
        {
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // The select runs the command the adapter exposes as DeleteCommand, with the id
                // under the wK parameter name.
                qProv.DataAdapter.SelectCommand = qProv.DeleteCommand;

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.wK(), RecordHelper.ToDbValue(debtor_id));

                qProv.DataAdapter.Fill(debtorPhysicalList);

                // True when ao is above zero. The rows themselves are not used.
                if (debtorPhysicalList.A.ao > 0)
                {
                    return true;
                }

                return false;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        public static bool HasContactDebtors(Guid contactId)
        {
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                DebtorTable debtorPhysicalList = new DebtorTable();

                // Same check as HasDebtorRecords, but the query looks rows up by a contact id
                // under its own parameter name.
                qProv.DataAdapter.SelectCommand = qProv.SelectByContactIdCommand;

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aIZ(), RecordHelper.ToDbValue(contactId));

                qProv.DataAdapter.Fill(debtorPhysicalList);

                if (debtorPhysicalList.A.ao > 0)
                {
                    return true;
                }

                return false;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        /// <summary>
        /// Поиск должника по наименованию и ИНН
        /// </summary>
        public static DebtorTable LoadFilteredDebtor(Guid debtorId, string name, string inn, Guid managerId = default(Guid))
        {
            ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
            try
            {
                DebtorTable dutyPhysicalList = new DebtorTable();

                // The adapter is created again here, so the select below runs on this second
                // instance.
                qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                // With the flag on, the query matches name and INN only. With it off, a different
                // command also takes the debtor id.
                if (FeatureFlags.IsFeatureEnabled)
                {
                    qProv.DataAdapter.SelectCommand = qProv.SelectByNameInnCommand;

                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aAx(), RecordHelper.ToDbValue(name));
                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.acy(), RecordHelper.ToDbValue(inn));

                    // Guid.Empty, the default, means no manager filter. Otherwise a StringTable
                    // clause is appended and the manager id is bound to it. Each branch appends
                    // its own clause text.
                    if (managerId != Guid.Empty)
                    {
                        qProv.DataAdapter.SelectCommand.CommandText += StringTable.aIz();
                        DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aDk(), RecordHelper.ToDbValue(managerId));
                    }
                }
                else
                {
                    qProv.DataAdapter.SelectCommand = qProv.SelectByNameInnManagerCommand;

                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(debtorId));
                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aAx(), RecordHelper.ToDbValue(name));
                    DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.acy(), RecordHelper.ToDbValue(inn));

                    if (managerId != Guid.Empty)
                    {
                        qProv.DataAdapter.SelectCommand.CommandText += StringTable.aiA();
                        DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aDk(), RecordHelper.ToDbValue(managerId));
                    }
                }

                qProv.DataAdapter.Fill(dutyPhysicalList);

                return dutyPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.wS(), e);
            }
        }

        public static DebtorTable LoadDebtorByCodes(string name, string inn)
        {
            ProcedureAdapter qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

            DebtorTable dutyPhysicalList = new DebtorTable();

            try
            {
                // Matches on name and INN only, the same select and parameters as the flag-on
                // branch of LoadFilteredDebtor without the manager clause.
                qProv.DataAdapter.SelectCommand = qProv.SelectByNameInnCommand;

                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.aAx(), RecordHelper.ToDbValue(name));
                DbAdapterHelper.AddValueParameter(qProv.DataAdapter.SelectCommand, StringTable.acy(), RecordHelper.ToDbValue(inn));

                qProv.DataAdapter.Fill(dutyPhysicalList);

                return dutyPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aia(), e);
            }
        }

        public static string GetDebtorField(Guid debtorId, DebtorTable debtorData = null, IDbTransaction p_trans = null)
        {
            // When no table is passed, the debtor is loaded inside the given transaction. Passing
            // an already loaded table avoids a second query.
            if (debtorData == null)
            {
                debtorData = LoadDebtorInTransaction(debtorId, p_trans);
            }

            // Returns B of the first row, or an empty string when ao is not above zero.
            return debtorData.A.ao > 0 ? debtorData.A[0].B : string.Empty;
        }

        public static string FormatDebtorName(DebtorTable.DebtorRow debtorRow)
        {
            string result = string.Empty;

            // For G == 2 the result is e alone. For any other G it is F, e and f joined with
            // StringTable.d(), each part added only when its check returns false.
            if (debtorRow.G == 2)
            {
                if (!debtorRow.aw())
                {
                    result = debtorRow.e;
                }
            }
            else
            {
                if (!debtorRow.ax())
                {
                    result += debtorRow.F;
                }
                if (!debtorRow.aw())
                {
                    // Example with G = 1, F "X", e absent and f "Y": the result is "X" + d + "Y".
                    // With F absent it starts with d, and the Trim below removes whitespace left
                    // at either end.
                    result = result + StringTable.d() + debtorRow.e;
                }
                if (!debtorRow.ay())
                {
                    result = result + StringTable.d() + debtorRow.f;
                }
            }

            result = result.Trim();

            return result;
        }

        public static string FormatDebtorFullName(Guid debtorId, DebtorTable debtorData, bool withoutName = false)
        {
            if (debtorData == null)
            {
                debtorData = LoadDebtorDefault(debtorId);
            }

            string result = string.Empty;

            if (debtorData.A.ao > 0)
            {
                DebtorTable.DebtorRow debtorRow = debtorData.A[0];

                // The non-short-circuit & evaluates both conditions. When az() is false and G is
                // 2, the result is the aiB prefix followed by e alone.
                if (!debtorRow.az() & debtorRow.G == 2)
                {
                    result = result + StringTable.aiB() + debtorRow.e;
                }
                else
                {
                    // withoutName leaves out the prefix and the name from GetDebtorField. The
                    // table already held is passed, so no second load happens.
                    if (!withoutName)
                    {
                        result = result + StringTable.aiB() + GetDebtorField(debtorId, debtorData, null) + StringTable.d();
                    }

                    // F and e are appended without the checks FormatDebtorName uses. Only f is
                    // guarded.
                    result = result + debtorRow.F + StringTable.d() + debtorRow.e;

                    if (!debtorRow.ay())
                    {
                        result = result + StringTable.d() + debtorRow.f;
                    }
                }
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        public static string FormatDebtorAddress(Guid debtorId, DebtorTable debtorData = null, bool postAddress = false)
        {
            if (debtorData == null)
            {
                debtorData = LoadDebtorDefault(debtorId);
            }

            if (debtorData.A.ao > 0)
            {
                DebtorTable.DebtorRow debtorRow = debtorData.A[0];

                // postAddress selects the four j, K, k, L parts; otherwise h, I, i, J are used.
                // Both are joined by TextUtils.JoinParts in Standard mode. With no rows the result
                // is empty.
                if (postAddress)
                {
                    return TextUtils.JoinParts(debtorRow.j, debtorRow.K, debtorRow.k, debtorRow.L, TextUtils.JoinMode.Standard);
                }

                return TextUtils.JoinParts(debtorRow.h, debtorRow.I, debtorRow.i, debtorRow.J, TextUtils.JoinMode.Standard);
            }

            return string.Empty;
        }

        public static void SetDebtorFlag(Guid debtorId, bool flag = true)
        {
            ProcedureAdapter qProv = null;
            try
            {
                qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                // The transaction is stored on the command itself, and the commit and rollback
                // below go through that same property.
                qProv.UpdateCloseDebtorCommand.Transaction = qProv.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);

                // The parameters are added to a fresh adapter's command on each call, so they do
                // not pile up across calls.
                DbAdapterHelper.AddValueParameter(qProv.UpdateCloseDebtorCommand, StringTable.aib(), RecordHelper.ToDbValue(flag));
                DbAdapterHelper.AddValueParameter(qProv.UpdateCloseDebtorCommand, StringTable.vf(), RecordHelper.ToDbValue(debtorId));

                qProv.UpdateCloseDebtorCommand.ExecuteNonQuery();

                qProv.UpdateCloseDebtorCommand.Transaction.Commit();
            }
            catch (Exception ee)
            {
                qProv.UpdateCloseDebtorCommand.Transaction.Rollback();
                throw new DataAccessException(StringTable.aiC(), ee);
            }
        }

        public static string BuildDebtorSummary(DebtorTable debtorData, string title)
        {
            StringBuilder summary = new StringBuilder();
            // The title is placed between two StringTable texts. Address and short name are
            // appended only when non-empty, each followed by CachedString745.
            summary.Append(StringTable.aic()).Append(title).Append(StringTable.aiD());

            string shortName = string.Empty;

            // The first row is required; an empty table makes A[0] throw, and this method does not
            // catch it.
            DebtorTable.DebtorRow debtorRow = debtorData.A[0];

            string address = TextUtils.JoinParts(debtorRow.h, debtorRow.I, debtorRow.i, debtorRow.J, TextUtils.JoinMode.Standard);

            if (!debtorRow.ar())
            {
                shortName = debtorRow.C;
            }

            if (!String.IsNullOrEmpty(address))
            {
                summary.Append(StringTable.aid()).Append(address + StringTable.CachedString745());
            }

            if (!String.IsNullOrEmpty(shortName))
            {
                summary.Append(StringTable.aiE()).Append(shortName + StringTable.CachedString745());
            }

            return summary.ToString();
        }

        public static bool IsDefaultDebtor(DebtorTable.DebtorRow numbersInfo)
        {
            // Operators.CompareString with false compares binary, case-sensitively. In Visual
            // Basic comparison a null string compares equal to an empty one.
            return Operators.CompareString(numbersInfo.b, StringTable.LocalText666(), false) == 0;
        }

        public static bool HasDefaultDebtor(Guid debtorPhysicalId, IDbTransaction p_trans = null)
        {
            var numberInfo = LoadDebtorInTransaction(debtorPhysicalId, p_trans);

            // Returns false when no row is found, so a missing debtor counts as not default.
            return numberInfo.A.ao == 0 ? false : IsDefaultDebtor(numberInfo.A[0]);
        }

        public static bool IsIndividualDebtor(DebtorTable.DebtorRow numbersInfo)
        {
            // Same comparison as IsDefaultDebtor, against a different StringTable value.
            return Operators.CompareString(numbersInfo.b, StringTable.aie(), false) == 0;
        }

        public static object[] GetDebtorTypeLabels()
        {
            // Seven labels in a fixed order, with the default label in sixth place.
            // GetDebtorTypeOptions splits this same list into the default label and the other six.
            var templatesOfDebtor = new System.Collections.ArrayList
            {
                StringTable.aiF(),
                StringTable.LocalText585(),
                StringTable.aif(),
                StringTable.aiG(),
                StringTable.aig(),
                StringTable.LocalText666(),
                StringTable.aiH()
            };
            return templatesOfDebtor.ToArray();
        }

        public static object[] GetDebtorTypeOptions(bool onlyDefault)
        {
            var templates = new System.Collections.ArrayList();

            // onlyDefault gives a one-item array with just the default label. Otherwise the other
            // six come in the same relative order as GetDebtorTypeLabels.
            if (onlyDefault)
            {
                templates.Add(StringTable.LocalText666());
            }
            else
            {
                templates.Add(StringTable.aiF());
                templates.Add(StringTable.LocalText585());
                templates.Add(StringTable.aif());
                templates.Add(StringTable.aiG());
                templates.Add(StringTable.aig());
                templates.Add(StringTable.aiH());
            }

            return templates.ToArray();
        }

        public static void SetDebtorStatusDefault(Guid debtorID)
        {
            // Writes the default label as the debtor's category, the value IsDefaultDebtor
            // compares against.
            SetDebtorTemplate(debtorID, StringTable.LocalText666());
        }

        public static void ReleaseDebtor(Guid debtorID)
        {
            // A debtor that fails CanDeleteDebtor is refused with a plain Exception, not
            // DataAccessException, before anything is written.
            if (!CanDeleteDebtor(debtorID))
            {
                throw new Exception(StringTable.aih());
            }

            // Passes null as the new category value through SetDebtorTemplate.
            SetDebtorTemplate(debtorID, null);
        }

        private static void SetDebtorTemplate(Guid debtorId, string guid)
        {
            ProcedureAdapter qProv = null;
            try
            {
                qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                qProv.UpdateCategoryDebtorCommand.Transaction = qProv.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);

                // The category value goes through RecordHelper.ToDbValue, so a null from
                // ReleaseDebtor is converted the same way as any other value.
                DbAdapterHelper.AddValueParameter(qProv.UpdateCategoryDebtorCommand, StringTable.VG(), RecordHelper.ToDbValue(guid));
                DbAdapterHelper.AddValueParameter(qProv.UpdateCategoryDebtorCommand, StringTable.vf(), RecordHelper.ToDbValue(debtorId));

                qProv.UpdateCategoryDebtorCommand.ExecuteNonQuery();

                qProv.UpdateCategoryDebtorCommand.Transaction.Commit();
            }
            catch (Exception ee)
            {
                qProv.UpdateCategoryDebtorCommand.Transaction.Rollback();
                throw new DataAccessException(StringTable.aiI(), ee);
            }
        }

        public static bool CanDeleteDebtor(Guid debtorId)
        {
            // A debtor that is not default can be released at once, without the child and registry
            // checks below.
            if (!HasDefaultDebtor(debtorId, null))
            {
                return true;
            }

            // Any child entry (G above zero) blocks the release before the registry is loaded.
            if (EntryStore.LoadChildEntries(debtorId).A.G > 0)
            {
                return false;
            }

            CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
            // Loads registry rows for the debtor with the number 10 as the second argument. The
            // release is allowed only when am is not above zero.
            DataSetLoader2.LoadByCode(debtorId, 10, registry);

            return !(registry.A.am > 0);
        }

        public static OBVEVO.Domain.Debtor.DebtorInfo GetDebtorInfo(Guid debtorPhysicalId)
        {
            // The first row is taken without a check, so a missing debtor throws here. Text fields
            // come through GetElement, so database nulls become empty strings.
            var debtorRow = LoadDebtorDefault(debtorPhysicalId).A[0];
            var ds = new OBVEVO.Domain.Debtor.DebtorInfo
            {
                ID = debtorRow.A,
                OGRN = GetElement(debtorRow, StringTable.LocalText703()),
                INN = GetElement(debtorRow, StringTable.LocalText702()),
                FullName = GetElement(debtorRow, StringTable.aii()),
                SNILS = GetElement(debtorRow, StringTable.aiJ()),
                ShortName = GetElement(debtorRow, StringTable.Ks())
            };
            return ds;
        }

        public static OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo GetDebtorFullInfo(Guid debtorId)
        {
            var debtorObjRow = LoadDebtorDefault(debtorId).A[0];
            // Reads the family on the shared connection and splits the list three ways. Each part
            // goes through its mapper, built with the debtor's A, before MapDebtorFullInfo puts it
            // all together.
            DebtorFamilyRepository mf = new DebtorFamilyRepository(DbConnectionManager.Connection);
            var models = mf.GetByDebtor(debtorObjRow.A, null);
            var modelsSpouse = mf.FilterSpouses(models);
            var modelsDependent = mf.FilterDependents(models);
            var modelsHeir = mf.FilterHeirs(models);
            var spouses = new SpouseMapper(debtorObjRow.A).ConvertSpouses(modelsSpouse);
            var dependents = new DependentMapper(debtorObjRow.A).ToDependents(modelsDependent);
            var heirs = new HeirMapper(debtorObjRow.A).ToHeirs(modelsHeir);
            return MapDebtorFullInfo(debtorObjRow, spouses, dependents, heirs);
        }

        public static OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo BuildDebtorFullInfo(DebtorTable.DebtorRow debtor)
        {
            // Same as GetDebtorFullInfo, but it starts from a row the caller already holds, so the
            // debtor row is not reloaded.
            DebtorFamilyRepository mf = new DebtorFamilyRepository(DbConnectionManager.Connection);
            var models = mf.GetByDebtor(debtor.A, null);
            var modelsSpouse = mf.FilterSpouses(models);
            var modelsDependent = mf.FilterDependents(models);
            var modelsHeir = mf.FilterHeirs(models);
            var spouses = new SpouseMapper(debtor.A).ConvertSpouses(modelsSpouse);
            var dependents = new DependentMapper(debtor.A).ToDependents(modelsDependent);
            var heirs = new HeirMapper(debtor.A).ToHeirs(modelsHeir);
            return MapDebtorFullInfo(debtor, spouses, dependents, heirs);
        }

        public static OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo BuildDebtorFullInfoWithConnection(DebtorTable.DebtorRow debtor)
        {
            IDbConnection con = null;
            try
            {
                // On the PostgreSQL path a separate connection is opened from config; otherwise
                // the shared connection is used.
                con = DbConnectionUtils.IsDbPg()
                    ? DbConnectionUtils.GetAndOpenConnectionByConfig()
                    : DbConnectionManager.Connection;

                var mf = new DebtorFamilyRepository(con);
                var models = mf.GetByDebtor(debtor.A, null);
                var modelsSpouse = mf.FilterSpouses(models);
                var modelsDependent = mf.FilterDependents(models);
                var modelsHeir = mf.FilterHeirs(models);
                var spouses = new SpouseMapper(debtor.A).ConvertSpouses(modelsSpouse);
                var dependents = new DependentMapper(debtor.A).ToDependents(modelsDependent);
                var heirs = new HeirMapper(debtor.A).ToHeirs(modelsHeir);
                return MapDebtorFullInfo(debtor, spouses, dependents, heirs);
            }
            finally
            {
                // Only the connection opened here is disposed. The shared connection is left open
                // for the other methods.
                if (DbConnectionUtils.IsDbPg() && con != null)
                {
                    con.Dispose();
                }
            }
        }

        public static OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo MapDebtorFullInfo(DebtorTable.DebtorRow debtorObjRow,
            System.Collections.Generic.IList<OBVEVO.Domain.DebtorFamily.Spouse.Spouse> modelsSpouse,
            System.Collections.Generic.IList<OBVEVO.Domain.DebtorFamily.Dependent.Dependent> modelsDependent,
            System.Collections.Generic.IList<OBVEVO.Domain.DebtorFamily.Heirs.DebtorHeir> modelsHeir)
        {
            {
                // The director name parts are read as separate columns; the full director name is
                // built by FormatDebtorName from the same row.
                var pDirectorLastName = GetElement(debtorObjRow, StringTable.aij());
                var pDirectorFirstName = GetElement(debtorObjRow, StringTable.aiK());
                var pDirectorMiddleName = GetElement(debtorObjRow, StringTable.aik());
                var pDirectorFIO = FormatDebtorName(debtorObjRow);
                var pFullName = GetElement(debtorObjRow, StringTable.aii());
                var pFirstName = GetElement(debtorObjRow, StringTable.aiL());
                var pLastName = GetElement(debtorObjRow, StringTable.ail());
                var pMiddleName = GetElement(debtorObjRow, StringTable.aiM());

                // The JSON text of one column is deserialized into the model that carries the
                // family lists. If that gives null, no lists are attached and Spouses stays null.
                var pSpaces =
                    JsonConvert.DeserializeObject<OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad>(
                        GetElement(debtorObjRow, StringTable.aim()));

                if (pSpaces != null)
                {
                    // Each list starts empty and is replaced when the argument is not null, so a
                    // null argument gives an empty list instead of null.
                    pSpaces.spouses = new System.Collections.Generic.List<OBVEVO.Domain.DebtorFamily.Spouse.Spouse>();

                    if (modelsSpouse != null)
                    {
                        pSpaces.spouses = modelsSpouse;
                    }

                    pSpaces.dependents = new System.Collections.Generic.List<OBVEVO.Domain.DebtorFamily.Dependent.Dependent>();

                    if (modelsDependent != null)
                    {
                        pSpaces.dependents = modelsDependent;
                    }

                    pSpaces.heirs = new System.Collections.Generic.List<OBVEVO.Domain.DebtorFamily.Heirs.DebtorHeir>();

                    if (modelsHeir != null)
                    {
                        pSpaces.heirs = modelsHeir;
                    }
                }

                OBVEVO.Domain.Debtor.DebtorFIO[] pPreviousFIO = new OBVEVO.Domain.Debtor.DebtorFIO[] { };
                var pFormulationPreviousFio = String.Empty;
                var pShortFormulationPreviousFio = String.Empty;
                var pShortFormulationFullPreviousFio = String.Empty;
                var pFormulationFullPreviousFio = String.Empty;

                // Previous names are read only when the check returns false and the JSON text is
                // not empty. Otherwise the array stays empty and all four formulations stay empty
                // strings.
                if (!debtorObjRow.bv() && !string.IsNullOrEmpty(debtorObjRow.aE))
                {
                    pPreviousFIO =
                        JsonConvert.DeserializeObject<OBVEVO.Domain.Debtor.DebtorFIO[]>(debtorObjRow.aE);

                    // Both formatters are called with false and with true, which gives four
                    // strings built from the same row.
                    pFormulationPreviousFio = DebtorNameFormatter.FormatWithCount(debtorObjRow, false);
                    pShortFormulationPreviousFio = DebtorNameFormatter.FormatWithNames(debtorObjRow, false);
                    pShortFormulationFullPreviousFio = DebtorNameFormatter.FormatWithNames(debtorObjRow, true);
                    pFormulationFullPreviousFio = DebtorNameFormatter.FormatWithCount(debtorObjRow, true);
                }

                OBVEVO.Domain.Debtor.DebtorPreviousPassport pPreviousPassport = new OBVEVO.Domain.Debtor.DebtorPreviousPassport();
                // The previous-passport JSON is read as a list and only its first element is kept.
                // An empty JSON array makes [0] throw. Without data the default object is used.
                if (!debtorObjRow.bw() && !(string.IsNullOrEmpty(debtorObjRow.ae)))
                {
                    pPreviousPassport = new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<System.Collections.Generic.List<OBVEVO.Domain.Debtor.DebtorPreviousPassport>>(debtorObjRow.ae)[0];
                }

                var pShortName = "";
                // When w is null or empty, the short name is the stored column. Otherwise it is
                // built from the name parts, e.g. "First", "Last", "Middle" gives "F" + BJ + "M" +
                // aCW + "Last".
                if (string.IsNullOrEmpty(debtorObjRow.w))
                {
                    pShortName = GetElement(debtorObjRow, StringTable.Ks());
                }
                else
                {
                    pShortName = GetShortNameStr(pFirstName, pLastName, pMiddleName);
                }

                // The declension info is computed once from the row and shared by the three
                // declined full names and the genitive short name below.
                OBVEVO.Domain.Declension.DeclensionFIOInfo fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtorObjRow, null, null);

                // For individual debtors (b equal to StringTable.aie()), the declined full names
                // come from the declension info, and the genitive short name is rebuilt from
                // initials plus the genitive last name. For other debtors the full name phrase is
                // declined as text and the short name stays unchanged. Birth date and passport
                // date become empty when their checks return true. Area, City and Street ids are
                // fixed StringTable values, and House, Building and Housing are empty.
                var ret = new OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
                {
                    Id = debtorObjRow.A,
                    FullName = pFullName,
                    ShortName = pShortName,
                    FirstName = pFirstName,
                    LastName = pLastName,
                    MiddleName = pMiddleName,
                    FullNameGenetive = IsIndividualDebtor(debtorObjRow) ? DeclensionExtensions.DeclineFullName(fioInfo, OBVEVO.Domain.Declension.Padezh.Genitive) : TextUtils.DeclinePhrase(
                        pFullName,
                        OBVEVO.Domain.Declension.Padezh.Genitive),
                    ShortNameGenetive = IsIndividualDebtor(debtorObjRow) ? GetShortNameStr(pFirstName,
                            fioInfo.Genitive.Lastname,
                            pMiddleName) : pShortName,
                    FullNameDative = IsIndividualDebtor(debtorObjRow) ? DeclensionExtensions.DeclineFullName(fioInfo, OBVEVO.Domain.Declension.Padezh.Dative) : TextUtils.DeclinePhrase(
                        pFullName,
                        OBVEVO.Domain.Declension.Padezh.Dative),
                    FullNameAblative = IsIndividualDebtor(debtorObjRow) ? DeclensionExtensions.DeclineFullName(fioInfo, OBVEVO.Domain.Declension.Padezh.Ablative) : TextUtils.DeclinePhrase(
                        pFullName,
                        OBVEVO.Domain.Declension.Padezh.Ablative),
                    DirectorFullNameDative =
                        TitleDeclensionFormatter.A(pDirectorFIO, OBVEVO.Domain.Declension.Padezh.Dative, false),
                    BirthDate = Conversions.ToString(debtorObjRow.bq() ? String.Empty : (object)debtorObjRow.ab),
                    BirthPlace = GetElement(debtorObjRow, StringTable.aiN()),
                    SNILS = GetElement(debtorObjRow, StringTable.aiJ()),
                    INN = GetElement(debtorObjRow, StringTable.LocalText702()),
                    OGRN = GetElement(debtorObjRow, StringTable.LocalText703()),
                    KPP = GetElement(debtorObjRow, StringTable.ain()),
                    JuridicalAddress = new OBVEVO.Domain.Debtor.DebtorData.DebtorAddress
                    {
                        PostIndex = GetElement(debtorObjRow, StringTable.ach()),
                        Subject = new OBVEVO.Domain.Debtor.DebtorData.DebtorAddressField
                        {
                            Id = GetElement(debtorObjRow, StringTable.aiO()),
                            Text =
                                GetElement(debtorObjRow, StringTable.acI())
                        },
                        Area = new OBVEVO.Domain.Debtor.DebtorData.DebtorAddressField
                        {
                            Id = StringTable.ao(),
                            Text = StringTable.ao()
                        },
                        City = new OBVEVO.Domain.Debtor.DebtorData.DebtorAddressField
                        {
                            Id = StringTable.LocalText511(),
                            Text =
                                GetElement(debtorObjRow, StringTable.aci())
                        },
                        Street = new OBVEVO.Domain.Debtor.DebtorData.DebtorAddressField
                        {
                            Id = StringTable.LocalText511(),
                            Text =
                                GetElement(debtorObjRow, StringTable.acJ())
                        },
                        House = String.Empty,
                        Building = String.Empty,
                        Housing = String.Empty,
                        AddressString = TextUtils.JoinParts(debtorObjRow.h, debtorObjRow.I, debtorObjRow.i, debtorObjRow.J, TextUtils.JoinMode.Standard)
                    },
                    PostAddress = TextUtils.JoinParts(debtorObjRow.j, debtorObjRow.K, debtorObjRow.k, debtorObjRow.L, TextUtils.JoinMode.Standard),
                    PostRegion = GetElement(debtorObjRow, StringTable.aio()),
                    DirectorLastName = pDirectorLastName,
                    DirectorFirstName = pDirectorFirstName,
                    DirectorMiddleName = pDirectorMiddleName,
                    DirectorFullName = pDirectorFIO,
                    DirectorType = GetElement(debtorObjRow, StringTable.aiP()),
                    PassportData = new OBVEVO.Domain.Debtor.DebtorData.DebtorPassportData
                    {
                        Passport = new OBVEVO.Domain.Debtor.DebtorData.DebtorPassport
                        {
                            Serial = GetElement(debtorObjRow, StringTable.acG()),
                            Number = GetElement(debtorObjRow, StringTable.acg()),
                            GivenBy = GetElement(debtorObjRow, StringTable.acH()),
                            GivenCode =
                                GetElement(debtorObjRow, StringTable.aip()),
                            GivenDate = Conversions.ToString(debtorObjRow.bn() ? String.Empty : (object)debtorObjRow.aA)
                        }
                    },
                    PreviousPassportData = new OBVEVO.Domain.Debtor.DebtorData.DebtorPreviousPassportData
                    {
                        Passport = new OBVEVO.Domain.Debtor.DebtorData.DebtorPassport
                        {
                            Serial = pPreviousPassport.PassportSerial,
                            Number = pPreviousPassport.PassportNumber,
                            GivenBy = pPreviousPassport.IssuedBy
                        },
                        BirthDate = pPreviousPassport.BirthDate,
                        BirthPlace = pPreviousPassport.BirthPlace
                    },
                    Fax = GetElement(debtorObjRow, StringTable.aiQ()),
                    CellPhone = GetElement(debtorObjRow, StringTable.aiq()),
                    Phone = GetElement(debtorObjRow, StringTable.aiR()),
                    Sex = Conversions.ToBoolean(GetElement(debtorObjRow, StringTable.air())),
                    Email = GetElement(debtorObjRow, StringTable.aiS()),
                    Spouses = pSpaces,
                    PreviousFIOs = pPreviousFIO,
                    FormulationPreviousFIOs = pFormulationPreviousFio,
                    ShortFormulationPreviousFIOs = pShortFormulationPreviousFio,
                    ShortFormulationFullPreviousFIOs = pShortFormulationFullPreviousFio,
                    FormulationFullPreviousFIOs = pFormulationFullPreviousFio,
                    DeceasedInfo = new OBVEVO.Domain.Debtor.DebtorData.DebtorDeceasedInfo
                    {
                        DateOfDeath = GetElement(debtorObjRow, StringTable.ais()),
                        DeceasedInfoGivenDate = GetElement(debtorObjRow, StringTable.aiT()),
                        DeceasedInfoSeries = GetElement(debtorObjRow, StringTable.ait()),
                        DeceasedInfoNumber = GetElement(debtorObjRow, StringTable.aiU()),
                        Deregistred = Conversions.ToBoolean(GetElement(debtorObjRow, StringTable.aiu()))
                    }
                };

                return ret;
            }
        }

        private static string GetElement(DebtorTable.DebtorRow debtorObjRow, string element)
        {
            // IIf evaluates both branches before choosing. A DBNull value becomes an empty string,
            // any other value is converted to text, and an unknown column name makes the indexer
            // throw.
            return Conversions.ToString(Interaction.IIf(Information.IsDBNull(debtorObjRow[element]), string.Empty, debtorObjRow[element]));
        }

        public static string GetDebtorDisplayName(DebtorTable.DebtorRow debtorObjRow)
        {
            // A null row returns an empty string instead of throwing.
            if (debtorObjRow == null)
            {
                return string.Empty;
            }

            // Individual debtors get initials built from the last, first and middle name columns,
            // with null columns treated as empty. Other debtors return B, or empty when ap() is
            // true.
            if (IsIndividualDebtor(debtorObjRow))
            {
                string empl = String.Empty;

                string lastname = string.Empty;
                string firstname = string.Empty;
                string patronymic = string.Empty;

                if (!debtorObjRow.bg()) lastname = debtorObjRow.w;
                if (!debtorObjRow.bh()) firstname = debtorObjRow.X;
                if (!debtorObjRow.bi()) patronymic = debtorObjRow.x;

                empl = TextUtils.FormatNameInitials(lastname, firstname, patronymic);

                return empl;
            }

            if (debtorObjRow.ap())
            {
                return string.Empty;
            }

            return debtorObjRow.B;
        }

        private static string GetShortNameStr(string inp_1, string inp_2, string inp_3)
        {
            // Takes the first character of inp_1 followed by BJ, then the first character of inp_3
            // followed by aCW, then inp_2 unchanged. An empty or null inp_1 or inp_3 adds nothing,
            // and a null inp_2 adds nothing.
            string result = string.Empty;

            if (!String.IsNullOrEmpty(inp_1))
            {
                result = inp_1.Substring(0, 1) + StringTable.BJ();
            }
            string result2 = string.Empty;

            if (!String.IsNullOrEmpty(inp_3))
            {
                result2 = inp_3.Substring(0, 1) + StringTable.aCW();
            }

            return result + result2 + inp_2;
        }

        public static DebtorTable LoadByManagerProcedure(Guid managerProcedureId, IDbTransaction p_trans = null)
        {
            ProcedureAdapter qProv = null;
            try
            {
                qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);

                // The id is added with an explicit DbType.Guid through AddParameter, not through
                // ToDbValue as in the other loaders.
                DbAdapterHelper.AddParameter(qProv.SelectByManprocIdCommand, StringTable.LocalText649(), managerProcedureId, DbType.Guid);

                qProv.DataAdapter.SelectCommand = qProv.SelectByManprocIdCommand;

                if (p_trans != null) qProv.DataAdapter.SelectCommand.Transaction = p_trans;

                DebtorTable debtorPhysicalList = new DebtorTable();

                qProv.DataAdapter.Fill(debtorPhysicalList);

                return debtorPhysicalList;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aiV(), e);
            }
        }

        public static Dictionary<Guid, string> GetDebtorNameMap()
        {
            Dictionary<Guid, string> names = new Dictionary<Guid, string>();
            Guid id = default(Guid);

            try
            {
                // Column 0 is read as the id and column 1 as the name. The command runs on a fresh
                // adapter over the shared connection without a transaction.
                using (IDataReader rdr = new ProcedureAdapter(ref DbConnectionManager.Connection).SelectAllDebtorInnCommand.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        if (!rdr.IsDBNull(0))
                        {
                            id = rdr.GetGuid(0);
                        }

                        string name = !rdr.IsDBNull(1) ? rdr.GetString(1) : string.Empty;

                        // The first name seen for an id is kept and later duplicates are ignored.
                        // Guid.Empty is never added as a key.
                        if (id != Guid.Empty && !names.ContainsKey(id))
                        {
                            names.Add(id, name);
                        }
                    }
                }

                return names;
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aiv(), e);
            }
        }

        public static int ExecuteScalarInt(string commandText, IDbConnection cn = null)
        {
            ProcedureAdapter qProv = null;
            try
            {
                // The given connection is used when present, otherwise the shared one.
                if (cn != null)
                {
                    qProv = new ProcedureAdapter(ref cn);
                }
                else
                {
                    qProv = new ProcedureAdapter(ref DbConnectionManager.Connection);
                }

                IDbCommand command = qProv.CreateCommand2(commandText);

                using (command)
                {
                    object value = command.ExecuteScalar();

                    // A null or DBNull result gives 0. Otherwise Convert.ToInt32 is applied, so
                    // 12L or "12" give 12, and a value outside the int range throws
                    // OverflowException, which is wrapped.
                    if (value != null && !value.Equals(DBNull.Value))
                    {
                        return Convert.ToInt32(value);
                    }

                    return 0;
                }
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aiW(), e);
            }
        }

        public static string GetDebtorScalarString(Guid debtorId, IDbConnection cn = null, IDbTransaction p_trans = null)
        {
            // The connection is chosen by RecordHelper.ResolveConnection from both arguments
            // before the adapter is built on it.
            IDbConnection connection = RecordHelper.ResolveConnection(cn, p_trans);
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref connection);

                IDbCommand command = qProv.CreateByIdCommand(debtorId);

                using (command)
                {
                    // The transaction is assigned even when it is null, which leaves the command
                    // running without one.
                    command.Transaction = p_trans;

                    object value = command.ExecuteScalar();

                    // A null or DBNull result gives null, unlike GetDebtorField, which gives an
                    // empty string when there is no row.
                    if (value != null && !value.Equals(DBNull.Value))
                    {
                        return value.ToString();
                    }

                    return null;
                }
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aiw(), e);
            }
        }

        public static void ExecuteDebtorCommand(string commandName, Guid debtorId, IDbConnection cn = null, IDbTransaction p_trans = null)
        {
            // Same connection choice as GetDebtorScalarString. The command is built from the given
            // name and debtor id, and only its affected-row count is discarded.
            IDbConnection connection = RecordHelper.ResolveConnection(cn, p_trans);
            try
            {
                ProcedureAdapter qProv = new ProcedureAdapter(ref connection);

                IDbCommand command = qProv.CreateByNameAndIdCommand(commandName, debtorId);

                using (command)
                {
                    command.Transaction = p_trans;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.aiX(), e);
            }
        }
    }
}
