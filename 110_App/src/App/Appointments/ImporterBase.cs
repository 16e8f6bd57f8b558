/*
 * Shared state and bookkeeping for importers that turn incoming records into new rows for one
 * client. A subclass constructor fills rowSequence, lookupData and outputData. SetMessageLog must
 * be called before Import or Finish, because both subclasses write to messageLog for every record
 * and for the closing totals. Callers then pass each record to Import and call Finish once at the
 * end.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using DataAccess;
using CreditorRegistry;
using App.Data4;
using App.Resources;
using App.Access;

namespace App.Appointments
{
    [ComVisible(true)]
    public abstract class ImporterBase
    {
        /// <summary>
        /// Identifies the client; both subclasses stamp every row they create with this id.
        /// </summary>
        protected readonly Guid clientId;

        protected DataSet lookupData;

        protected DataSet outputData;

        protected global::AmaCore.LogFileWriter messageLog;

        /// <summary>
        /// Number given to the next accepted row; the subclasses advance it only after a row is
        /// added.
        /// </summary>
        protected int rowSequence;

        protected int processedCount;

        protected int errorCount;

        public abstract void Import(IRecordSource source);

        public abstract void Finish();

        public ImporterBase(Guid id)
        {
            clientId = id;
        }

        [SpecialName]
        public int GetProcessedCount()
        {
            return processedCount;
        }

        [SpecialName]
        public void SetProcessedCount(int value)
        {
            processedCount = value;
        }

        [SpecialName]
        public int GetErrorCount()
        {
            return errorCount;
        }

        [SpecialName]
        public void SetErrorCount(int value)
        {
            errorCount = value;
        }

        [SpecialName]
        protected virtual int ReadLastSequence()
        {
            // Starts at 1 and adds the integer read from the first loaded row, so a stored 41
            // gives 42 and an empty result gives 1. The checked block makes an overflow throw
            // instead of wrapping.
            checked
            {
                int sequence = 1;
                DebtAccount account = RecordRepository2.LoadWithTransaction(clientId, null);
                if (account.A.ae != 0)
                {
                    DebtAccount.ItemListRow row = account.A[0];
                    sequence += RecordHelper.GetRowInt(row, StringTable.akT(), 0);
                    account.Clear();
                }

                account.Dispose();
                return sequence;
            }
        }

        [SpecialName]
        public void SetMessageLog(global::AmaCore.LogFileWriter log)
        {
            messageLog = log;
        }
    }
}
