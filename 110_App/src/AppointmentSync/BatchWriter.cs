/*
 * Runs one batch of database writes for a process record inside a single ReadCommitted transaction
 * on the shared connection, then returns the process id ae it was given. Four commands of one
 * adapter run in turn, then process actions are inserted through the same transaction, and the
 * whole batch is committed or rolled back together.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BatchWriter
    {
        public static Guid SaveRecordBatch(Guid aa, Guid ab, Guid ac, Guid ad, Guid ae)
        {
            var af = default(IDbTransaction);
            r ag;
            Exception ah;
            try
            {
                // Loaded before the transaction starts, so a failure here reaches the catch with
                // af still null and nothing is rolled back.
                ag = ProcessRepository.GetByIdInTransaction(ae, null);
                DocumentCleanupAdapter aj = new DocumentCleanupAdapter(ref DbConnectionManager.Connection);
                af = aj.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                aj.InsertCommand.Transaction = af;
                // Each command has its own parameter collection, so aa is added to the insert,
                // update and delete commands separately.
                DbAdapterHelper.AddValueParameter(aj.InsertCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(aa));
                aj.InsertCommand.ExecuteNonQuery();
                aj.UpdateCommand.Transaction = af;
                DbAdapterHelper.AddValueParameter(aj.UpdateCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(aa));
                aj.UpdateCommand.ExecuteNonQuery();
                aj.DeleteCommand.Transaction = af;
                DbAdapterHelper.AddValueParameter(aj.DeleteCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(aa));
                aj.DeleteCommand.ExecuteNonQuery();
                aj.SelectCommand.Transaction = af;
                // The select command is bound to all four remaining ids rather than to aa.
                DbAdapterHelper.AddValueParameter(aj.SelectCommand, StringTable.VX(), ae);
                DbAdapterHelper.AddValueParameter(aj.SelectCommand, StringTable.CachedString746(), ab);
                DbAdapterHelper.AddValueParameter(aj.SelectCommand, StringTable.vF(), ac);
                DbAdapterHelper.AddValueParameter(aj.SelectCommand, StringTable.vf(), ad);
                aj.SelectCommand.ExecuteNonQuery();
                // Runs inside af, so these inserts commit or roll back together with the four
                // commands above.
                ActionRepository.InsertProcessActions(af, ag, aa);
                af.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ah = ex;
                af?.Rollback();
                throw new DataAccessException(StringTable.vG(), ah);
            }

            Guid ai = ae;
            return ai;
        }
    }
}
