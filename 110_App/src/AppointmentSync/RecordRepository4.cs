using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using App.Data2;
using App.Data4;
using App.Resources;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
    /// <summary>
    /// Each method builds its own adapter on the shared connection. Failures are wrapped in
    /// DataAccessException, so callers catch a single type.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordRepository4
    {
        public static ActionDocumentDataSet FetchRecords(Guid aa)
        {
            try
            {
                ProcedureActionAdapter ab = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var ac = new ActionDocumentDataSet();
                ab.DataAdapter.SelectCommand = ab.SelectCommand;
                DbAdapterHelper.AddValueParameter(ab.DataAdapter.SelectCommand, StringTable.VX(), aa);
                ab.DataAdapter.Fill(ac);
                return ac;
            }
            catch (Exception ex)
            {
                // Records the exception in the Visual Basic Err object before it is wrapped.
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        /// <summary>
        /// Reads the links that match both keys inside a ReadCommitted transaction. The transaction
        /// is committed as soon as the fill ends, and rolled back before the wrapped exception is
        /// thrown.
        /// </summary>
        public static ActionDocumentDataSet FetchRecordsWithTransaction(Guid aa, Guid ab)
        {
            var ac = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                ProcedureActionAdapter ad = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                ad.Transaction = ac;
                var ae = new ActionDocumentDataSet();
                // Fill runs whatever command is assigned here, so the adapter's insert command
                // supplies the query for this read.
                ad.DataAdapter.SelectCommand = ad.InsertCommand;
                ad.DataAdapter.SelectCommand.Transaction = ac;
                DbAdapterHelper.AddValueParameter(ad.DataAdapter.SelectCommand, StringTable.VX(), aa);
                DbAdapterHelper.AddValueParameter(ad.DataAdapter.SelectCommand, StringTable.VW(), ab);
                ad.DataAdapter.Fill(ae);
                ac.Commit();
                return ae;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception af = ex;
                ac.Rollback();
                throw new DataAccessException(StringTable.vb(), af);
            }
        }

        /// <summary>
        /// When a transaction is passed, the query joins it and sees that transaction's uncommitted
        /// rows. With null, the query runs on the connection alone.
        /// </summary>
        public static ActionDocumentDataSet FetchRecordsForOwner(Guid aa, IDbTransaction ab = null)
        {
            try
            {
                ProcedureActionAdapter ac = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var ad = new ActionDocumentDataSet();
                ac.DataAdapter.SelectCommand = ac.SelectByDocumentIdCommand;
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.vC(), aa);
                if (ab != null)
                {
                    ac.DataAdapter.SelectCommand.Transaction = ab;
                }
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        public static ActionDocumentDataSet FetchFilteredRecords(Guid aa, Guid ab)
        {
            try
            {
                ProcedureActionAdapter ac = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var ad = new ActionDocumentDataSet();
                // The adapter's update command serves as the query here, keyed on both ids.
                ac.DataAdapter.SelectCommand = ac.UpdateCommand;
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.VX(), aa);
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.vC(), ab);
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        public static ActionDocumentDataSet FetchAllRecords()
        {
            try
            {
                ProcedureActionAdapter aa = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var ab = new ActionDocumentDataSet();

                aa.DataAdapter.SelectCommand = aa.SecondaryCommand;
                aa.DataAdapter.Fill(ab);
                return ab;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        /// <summary>
        /// Adds one link in its own ReadCommitted transaction. The flag defaults to false and is
        /// converted with RecordHelper like the ids.
        /// </summary>
        public static void InsertRecord(Guid aa, Guid ab, Guid ac, bool ad = false)
        {
            var ae = default(ProcedureActionAdapter);
            try
            {
                ae = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                ae.Transaction = ae.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)ae).InsertCommand.Transaction = ae.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)ae).InsertCommand, StringTable.VX(), RecordHelper.ToDbValue(aa));
                DbAdapterHelper.AddValueParameter(((AdapterBase)ae).InsertCommand, StringTable.VW(), RecordHelper.ToDbValue(ab));
                DbAdapterHelper.AddValueParameter(((AdapterBase)ae).InsertCommand, StringTable.vC(), RecordHelper.ToDbValue(ac));
                DbAdapterHelper.AddValueParameter(((AdapterBase)ae).InsertCommand, StringTable.vc(), RecordHelper.ToDbValue(ad));
                ((AdapterBase)ae).InsertCommand.ExecuteNonQuery();
                ae.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception af = ex;
                if (ae != null && ae.Transaction != null)
                {
                    ae.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.vD(), af);
            }
        }

        /// <summary>
        /// Removes the link that matches all three ids by running the delete command in its own
        /// transaction.
        /// </summary>
        public static void UpdateRecord(Guid aa, Guid ab, Guid ac)
        {
            var ad = default(ProcedureActionAdapter);
            try
            {
                ad = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                ad.Transaction = ad.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)ad).DeleteCommand.Transaction = ad.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)ad).DeleteCommand, StringTable.VX(), RecordHelper.ToDbValue(aa));
                DbAdapterHelper.AddValueParameter(((AdapterBase)ad).DeleteCommand, StringTable.VW(), RecordHelper.ToDbValue(ab));
                DbAdapterHelper.AddValueParameter(((AdapterBase)ad).DeleteCommand, StringTable.vC(), RecordHelper.ToDbValue(ac));
                ((AdapterBase)ad).DeleteCommand.ExecuteNonQuery();
                ad.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ae = ex;
                // ad is still null if the adapter constructor threw, and its Transaction is null if
                // BeginTransaction threw, so there is no transaction to roll back.
                if (ad != null && ad.Transaction != null)
                {
                    ad.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.vd(), ae);
            }
        }

        /// <summary>
        /// Returns true only when the page lookup for ac finds at least one item and no link for aa
        /// and ab already has SourceId equal to ac. On a duplicate, ad receives a message and
        /// nothing is written. When no pages are found, it returns false and leaves ad unchanged.
        /// </summary>
        public static bool TryAddRecord(Guid aa, Guid ab, Guid ac, ref string ad)
        {
            var ae = new KeyFilter();
            ae.Key = ac;
            var af = FetchRecordsWithTransaction(aa, ab);
            bool ag = false;
            if (PageGateway.LoadPagesById(ae.Key).A.j > 0)
            {
                if (af.Documents.LongCount(ae.IsSameKey) > 0L)
                {
                    ad = StringTable.vE();
                }
                else if (FetchRecordsWithTransaction(aa, ab).Documents.Where(ae.IsSameKeyInTable).Count() > 0)
                {
                    // Both checks use the same SourceId test, so this branch is reached only when
                    // a matching link shows up in the fresh read but not in the first one.
                    ad = StringTable.ve();
                }
                else
                {
                    InsertRecord(aa, ab, ae.Key, true);
                    ag = true;
                }
            }
            return ag;
        }

        /// <summary>
        /// Holds the key for the LINQ predicates. Both methods match on SourceId alone.
        /// </summary>
        sealed class KeyFilter
        {
            public Guid Key;
            internal bool IsSameKey(ActionDocumentDataSet.ContractLink aa)
            {
                return aa.SourceId == Key;
            }

            internal bool IsSameKeyInTable(ActionDocumentDataSet.ContractLink aa)
            {
                return aa.SourceId == Key;
            }
        }
    }
}
