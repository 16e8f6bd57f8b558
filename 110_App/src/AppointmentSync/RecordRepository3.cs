/*
 * Reads and writes a table of records and their dependent rows through RecordAdapter and
 * DataTableAdapter, which all share the single DbConnectionManager.Connection. Write methods open
 * a ReadCommitted transaction on that connection, enlist the adapter commands they run, commit on
 * success and roll back on failure, while the load and count methods run without a transaction.
 * Each method that catches an error records it with ProjectData.SetProjectError and rethrows it as
 * a DataAccessException that wraps the original. Composite operations build on the simpler ones:
 * CreateLinkedRecord calls LoadRecordByKey and UpdateChanges after its own commit, and CopyRecords
 * calls LoadByKey, CreateRecord and TableRepository.DuplicateRecords.
 */
using System;
using System.Collections;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace AppointmentSync
{
    [ComVisible(true)]

    public class RecordRepository3
    {


        /// <summary>
        /// Shared by all calls through the static methods; only LoadRecordByKey writes to it.
        /// </summary>
        private static readonly ILog Log = LogFactory.GetLogger();


        /// <summary>
        /// Builds a detached row for the TReportTypes table of the given set with a freshly
        /// generated RequestId, so a caller can read the id before the row is saved. The row is not
        /// added to the table here; the caller must add it, as CopyRecords does with AddTRow.
        /// </summary>
        public static RecordSet3.RecordRow CreateRecord(RecordSet3 aa)
        {
            RecordSet3.RecordRow bb = aa.TReportTypes.NewTRow();

            bb.RequestId = Guid.NewGuid();
            return bb;
        }



        /// <summary>
        /// Writes the Added rows of the set and, unless the flag is true, one dependent row per
        /// date in the list, all in one transaction. It returns the RequestId of the first Added
        /// row. With the flag true the list is ignored and only the header rows are committed. An
        /// empty list commits just the header rows, and any failure rolls back the header and all
        /// dependent rows together.
        /// </summary>
        public static Guid InsertRecords(RecordSet3 aa, ArrayList cc, bool dd = false)
        {
            // Declared outside the try so the catch block can roll it back.
            IDbTransaction iaaa = null;
            Guid iidd;

            try
            {
                RecordAdapter isaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                iaaa = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)isaaa).InsertCommand.Transaction = iaaa;

                // GetChanges returns a separate table of the Added rows, so only the first one
                // supplies the returned id, while the next line sends every Added row. If the set
                // has no Added rows, GetChanges returns null and this line fails inside the try,
                // which rolls the transaction back.
                RecordSet3.RecordRow ibb = (RecordSet3.RecordRow)aa.TReportTypes.GetChanges(DataRowState.Added).Rows[0];
                DbAdapterHelper.UpdateTable(isaaa.DataAdapter, aa.TReportTypes.GetChanges(DataRowState.Added));
                iidd = ibb.RequestId;

                if (dd)
                {
                    iaaa.Commit();
                }
                else
                {

                    // Every value parameter of each dependent row gets this same value, the double
                    // default of 0.0.
                    double iee = default;

                    // Example: a list holding two dates with the flag false gives one header write
                    // and two dependent inserts, each with a new id, the header's RequestId as
                    // parent, its date and 62 zero values.
                    foreach (object igg in cc)
                    {
                        // A list item that Conversions.ToDate cannot turn into a date throws here,
                        // which rolls back everything written so far, including the header.
                        DateTime iff = Conversions.ToDate(igg);

                        // A new adapter per date means each pass starts with an empty parameter
                        // list on the SelectCommand, which is also enlisted in the shared
                        // transaction.
                        DataTableAdapter ihh = new DataTableAdapter(ref DbConnectionManager.Connection) { SelectCommand = { Transaction = iaaa } };

                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(Guid.NewGuid())));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ibb.RequestId)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.DateParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iff)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter1(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter2(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter3(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter4(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter5(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter6(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter7(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter8(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter9(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter10(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter11(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter12(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter13(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter14(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter15(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter16(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter17(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter18(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter19(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter20(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter21(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter22(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter23(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter24(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter25(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter26(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter27(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter28(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter29(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter30(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter31(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter32(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter33(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter34(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter35(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter36(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter37(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter38(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter39(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter40(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter41(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter42(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter43(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter44(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter45(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter46(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter47(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter48(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter49(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter50(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter51(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter52(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter53(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter54(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter55(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter56(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter57(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter58(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter59(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter60(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter61(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));
                        DbAdapterHelper.AddValueParameter(ihh.SelectCommand, StringTable.ValueParameter62(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(iee)));


                        // The statement is run with ExecuteNonQuery even though it sits on the
                        // SelectCommand, so no rows are read back.
                        ihh.SelectCommand.ExecuteNonQuery();
                    }


                    // Commits only after every date has been written, so the header and all
                    // dependent rows appear together or not at all.
                    iaaa.Commit();
                }
            }
            catch (Exception iebg)
            {
                ProjectData.SetProjectError(iebg);
                Exception iaa = iebg;

                // Undoes the header insert and any dependent rows already written before the
                // wrapped exception is thrown.
                iaaa.Rollback();
                throw new DataAccessException(StringTable.InsertRecordsError(), iaa);
            }


            return iidd;
        }


        /// <summary>
        /// Sends only the Modified rows of the whole set through the adapter's UpdateCommand in its
        /// own transaction and returns the count that DataAdapter.Update reports. Added and Deleted
        /// rows are not sent, and AcceptChanges is not called on the caller's set. A set with no
        /// modified rows makes GetChanges return null, and Update rejects a null argument, so
        /// callers should pass a set that has at least one change.
        /// </summary>
        public static int UpdateChanges(RecordSet3 aa)
        {
            RecordAdapter isaaa = null;
            try
            {

                isaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                // The transaction is stored on the adapter so the commit and the rollback in the
                // catch block reach the same object.
                isaaa.Transaction = isaaa.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                isaaa.DataAdapter.UpdateCommand.Transaction = isaaa.Transaction;
                int iee = isaaa.DataAdapter.Update(aa.GetChanges(DataRowState.Modified));

                isaaa.Transaction.Commit();

                return iee;
            }
            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception ieee = iaa;
                isaaa.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateChangesError(), ieee);
            }
        }


        /// <summary>
        /// Runs the adapter's InsertCommand once with a status flag parameter and a key parameter,
        /// inside a transaction of its own. No rows are read or returned, and a failure rolls the
        /// transaction back before the exception is wrapped.
        /// </summary>
        public static void SetStatus(Guid aa, bool bb)
        {
            RecordAdapter iaaa = null;
            try
            {
                iaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                iaaa.Transaction = iaaa.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                iaaa.InsertCommand.Transaction = iaaa.Transaction;
                DbAdapterHelper.AddValueParameter(iaaa.InsertCommand, StringTable.StatusParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(bb)));
                DbAdapterHelper.AddValueParameter(iaaa.InsertCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                iaaa.InsertCommand.ExecuteNonQuery();
                iaaa.Transaction.Commit();
            }
            catch (Exception iee)
            {
                ProjectData.SetProjectError(iee);
                Exception iebb = iee;
                iaaa.Transaction.Rollback();
                throw new DataAccessException(StringTable.SetStatusError(), iebb);
            }
        }


        /// <summary>
        /// Fills a new set through the adapter's SecondaryCommand, filtered by the given key,
        /// without a transaction. When no row matches, the caller gets an empty set rather than an
        /// error.
        /// </summary>
        public static RecordSet3 LoadByKey(Guid aa)
        {
            try
            {
                RecordAdapter iaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                RecordSet3 iebb = new RecordSet3();


                // The DataAdapter's SelectCommand is replaced with SecondaryCommand before Fill,
                // because Fill always reads through SelectCommand.
                iaaa.DataAdapter.SelectCommand = iaaa.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(iaaa.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                iaaa.DataAdapter.Fill(iebb);
                return iebb;
            }
            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception iee = iaa;
                throw new DataAccessException(StringTable.LoadError(), iee);
            }
        }


        /// <summary>
        /// Fills a new set through the adapter's SelectCommand with no parameters, without a
        /// transaction.
        /// </summary>
        public static RecordSet3 LoadAll()
        {
            try
            {
                RecordAdapter iaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                RecordSet3 iee = new RecordSet3();


                iaaa.DataAdapter.SelectCommand = iaaa.SelectCommand;
                iaaa.DataAdapter.Fill(iee);
                return iee;
            }
            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception iee = iaa;
                throw new DataAccessException(StringTable.LoadError(), iee);
            }
        }


        /// <summary>
        /// Uses the same SelectCommand as LoadAll but with a parent-id parameter. It writes a
        /// warning naming this class on every call before loading. CreateLinkedRecord calls it with
        /// the id of the row it has just created.
        /// </summary>
        public static RecordSet3 LoadRecordByKey(Guid aa)
        {
            Log.WarnFormat(StringTable.LoadWarningFormat(), typeof(RecordRepository3).Name);
            try
            {
                RecordAdapter iaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                RecordSet3 iee = new RecordSet3();


                iaaa.DataAdapter.SelectCommand = ((AdapterBase)iaaa).SelectCommand;
                DbAdapterHelper.AddValueParameter(iaaa.DataAdapter.SelectCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                iaaa.DataAdapter.Fill(iee);
                return iee;
            }
            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception iebb = iaa;
                throw new DataAccessException(StringTable.LoadRecordByKeyError(), iebb);
            }
        }


        /// <summary>
        /// Deletes the rows that point to the given key through DataTableAdapter.WriteCommand, then
        /// the matching rows through the record adapter's DeleteCommand, both in one transaction.
        /// It returns only the second command's affected-row count, so the dependent rows removed
        /// first are not counted. If either step fails, both are rolled back.
        /// </summary>
        public static int DeleteByKey(Guid aa)
        {
            IDbTransaction iaaa = null;
            try
            {
                DataTableAdapter iibb = new DataTableAdapter(ref DbConnectionManager.Connection);
                RecordAdapter isaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                iaaa = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // Both adapters are built on the same connection, so both commands can join this
                // one transaction.
                iibb.WriteCommand.Transaction = iaaa;
                DbAdapterHelper.AddValueParameter(iibb.WriteCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                iibb.WriteCommand.ExecuteNonQuery();

                ((AdapterBase)isaaa).DeleteCommand.Transaction = iaaa;
                DbAdapterHelper.AddValueParameter(((AdapterBase)isaaa).DeleteCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                int iee = ((AdapterBase)isaaa).DeleteCommand.ExecuteNonQuery();

                iaaa.Commit();
                return iee;
            }
            catch (Exception iee)
            {
                ProjectData.SetProjectError(iee);
                Exception iebb = iee;
                iaaa.Rollback();
                throw new DataAccessException(StringTable.DeleteError(), iebb);
            }
        }
        /// <summary>
        /// Runs the adapter's DeleteCommand with ExecuteScalar, bound to the given key, and turns
        /// the scalar into a long without a transaction. A DBNull result becomes 0; a null result,
        /// when no row comes back, also gives 0 because Conversions.ToLong treats Nothing as 0.
        /// Example: a scalar of 5 returns 5L.
        /// </summary>
        public static long CountByKey(Guid aa)
        {
            try
            {
                RecordAdapter iee = new RecordAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(iee.DeleteCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                object iebb = RuntimeHelpers.GetObjectValue(iee.DeleteCommand.ExecuteScalar());
                long iii;

                if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(iebb)))
                {
                    iii = 0L;
                }
                else
                {
                    iii = Conversions.ToLong(iebb);
                }
                return iii;
            }
            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception iee = iaa;
                throw new DataAccessException(StringTable.CountError(), iee);
            }
        }


        /// <summary>
        /// Creates a new record with a fresh id for the given owner and name, and links it to every
        /// file row whose parent is that owner, all in one transaction. After that commit, it
        /// reloads the new record and sets its NewFilesTemplateId to the third argument through
        /// UpdateChanges. That last step runs in a separate transaction, so if it fails the record
        /// and its links stay committed.
        /// </summary>
        public static void CreateLinkedRecord(Guid aa, string bb, Guid cc)
        {
            IDbTransaction iaaa = null;


            try
            {
                RecordAdapter isaaa = new RecordAdapter(ref DbConnectionManager.Connection);
                DataTableAdapter iibb = new DataTableAdapter(ref DbConnectionManager.Connection);
                iaaa = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // Generated here so the record insert and every link row below can refer to the
                // same id.
                Guid ijj = Guid.NewGuid();

                isaaa.CountCommand.Transaction = iaaa;
                DbAdapterHelper.AddValueParameter(isaaa.CountCommand, StringTable.RecordIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ijj)));
                DbAdapterHelper.AddValueParameter(isaaa.CountCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(bb)));
                DbAdapterHelper.AddValueParameter(isaaa.CountCommand, StringTable.OwnerIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                // The record itself is created through CountCommand, run as a non-query with the
                // new id, the name and the owner id.
                isaaa.CountCommand.ExecuteNonQuery();

                TFiles iii = new TFiles();

                iibb.DataAdapter.SelectCommand = iibb.SecondaryCommand;
                iibb.DataAdapter.SelectCommand.Transaction = iaaa;
                DbAdapterHelper.AddValueParameter(iibb.DataAdapter.SelectCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                // Filled inside the same transaction, so the read can see rows that this
                // transaction has written but not yet committed.
                iibb.DataAdapter.Fill(iii);


                // Example: three file rows under the owner give three link inserts, each with its
                // own new link id, the shared record id and that file row's RequestId.
                foreach (TFiles.TRow jj in iii.TFiles)
                {

                    iibb.RefreshCommand.Transaction = iaaa;
                    // RefreshCommand is reused on every pass, so its parameters are cleared first;
                    // otherwise they would pile up on each pass.
                    iibb.RefreshCommand.Parameters.Clear();
                    DbAdapterHelper.AddValueParameter(iibb.RefreshCommand, StringTable.LinkIdParameter(), RuntimeHelpers.GetObjectValue(Guid.NewGuid()));
                    DbAdapterHelper.AddValueParameter(iibb.RefreshCommand, StringTable.RecordIdParameter(), RuntimeHelpers.GetObjectValue(ijj));
                    DbAdapterHelper.AddValueParameter(iibb.RefreshCommand, StringTable.FileIdParameter(), RuntimeHelpers.GetObjectValue(jj.RequestId));
                    iibb.RefreshCommand.ExecuteNonQuery();
                }


                iaaa.Commit();
                // Set to null so that a failure in the reload or update below does not try to roll
                // back a transaction that has already been committed.
                iaaa = null;

                RecordSet3 iee = LoadRecordByKey(ijj);


                // If the reload returns no row, indexing row 0 throws, and the catch block wraps
                // it again.
                iee.TReportTypes[0].NewFilesTemplateId = cc;
                UpdateChanges(iee);
            }

            catch (Exception iaa)
            {
                ProjectData.SetProjectError(iaa);
                Exception ieee = iaa;
                // The null check covers both a failure before BeginTransaction and a failure after
                // the commit above.
                iaaa?.Rollback();
                throw new DataAccessException(StringTable.CreateLinkedRecordError(), ieee);
            }
        }


        /// <summary>
        /// Copies every row loaded by the first key into new rows under the second key, then calls
        /// TableRepository.DuplicateRecords for each old and new id pair. Each row is inserted in
        /// its own transaction, so a failure partway through leaves the earlier copies and their
        /// duplicated data committed. Example: three source rows give three transactions and three
        /// DuplicateRecords calls.
        /// </summary>
        public static void CopyRecords(Guid aa, Guid bb)
        {
            RecordSet3 icc = LoadByKey(aa);
            RecordSet3 idd = new RecordSet3();

            foreach (RecordSet3.RecordRow iff in icc.TReportTypes)
            {
                RecordSet3.RecordRow igg = CreateRecord(idd);

                // Source and target are both RecordSet3, so copying by column index matches column
                // to column.
                for (int ihh = 0; ihh < idd.TReportTypes.Columns.Count; ihh++)
                {
                    igg[ihh] = RuntimeHelpers.GetObjectValue(iff[ihh]);
                    // Copying the columns overwrites the id that CreateRecord set, so a new
                    // RequestId is assigned inside the loop; the id left after the last column is
                    // a fresh one, never the source row's.
                    igg.RequestId = Guid.NewGuid();
                }

                igg.ParentId = bb;
                idd.TReportTypes.AddTRow(igg);

                IDbTransaction ijj = null;
                try
                {
                    RecordAdapter ikk = new RecordAdapter(ref DbConnectionManager.Connection);
                    ijj = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    ((AdapterBase)ikk).InsertCommand.Transaction = ijj;
                    DbAdapterHelper.UpdateTable(ikk.DataAdapter, idd.TReportTypes.GetChanges(DataRowState.Added));
                    ijj.Commit();
                    // Accepting changes after each commit means that the next pass's
                    // GetChanges(Added) holds only the row added on that pass, so earlier rows are
                    // not inserted twice.
                    idd.AcceptChanges();
                }
                catch (Exception iee)
                {
                    ProjectData.SetProjectError(iee);
                    Exception iaa = iee;
                    ijj.Rollback();
                    throw new DataAccessException(StringTable.CopyRecordsError(), iaa);
                }

                // Runs outside the transaction above, after the new row is committed.
                TableRepository.DuplicateRecords(iff.RequestId, igg.RequestId);
            }
        }


        /// <summary>
        /// Saves the Added, Modified and Deleted rows of the TReportTypes table, in that order,
        /// with all three adapter commands enlisted in one transaction. When the caller passes a
        /// transaction, this method uses it but neither commits nor rolls it back, so the caller
        /// controls both. When none is passed, it opens, commits and on failure rolls back its own.
        /// </summary>
        public static void SaveChanges(RecordSet3 aa, IDbTransaction bb = null)
        {
            RecordAdapter iaaa = new RecordAdapter(ref DbConnectionManager.Connection);
            try
            {
                if (bb == null)
                {
                    iaaa.Transaction = iaaa.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    iaaa.Transaction = bb;
                }

                iaaa.DataAdapter.InsertCommand.Transaction = iaaa.Transaction;
                iaaa.DataAdapter.UpdateCommand.Transaction = iaaa.Transaction;
                iaaa.DataAdapter.DeleteCommand.Transaction = iaaa.Transaction;
                // Each state is sent only if GetChanges returns a non-null table, so a set with no
                // rows in that state skips that step instead of passing null.
                if (aa.TReportTypes.GetChanges(DataRowState.Added) != null)
                    DbAdapterHelper.UpdateTable(iaaa.DataAdapter, aa.TReportTypes.GetChanges(DataRowState.Added));
                if (aa.TReportTypes.GetChanges(DataRowState.Modified) != null)
                    DbAdapterHelper.UpdateTable(iaaa.DataAdapter, aa.TReportTypes.GetChanges(DataRowState.Modified));
                if (aa.TReportTypes.GetChanges(DataRowState.Deleted) != null)
                    DbAdapterHelper.UpdateTable(iaaa.DataAdapter, aa.TReportTypes.GetChanges(DataRowState.Deleted));


                if (bb == null)
                {
                    iaaa.Transaction.Commit();
                }
            }
            catch (Exception iee)
            {
                ProjectData.SetProjectError(iee);
                Exception iaa = iee;
                if (bb == null)
                {
                    // The null check covers a failure of BeginTransaction itself, when no
                    // transaction was ever assigned to the adapter.
                    iaaa.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.SaveChangesError(), iaa);
            }
        }
    }
}
