/*
 * Imports transaction documents as new rows in a DebtAccount for one client, and stamps each row
 * with a linked id as well. The flow matches the item importer. The constructor sets the next
 * sequence and loads existing rows for duplicate checks. Import hands each document to
 * ImportTransaction, and Finish inserts the accepted rows and logs the totals.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Text;
using DataAccess;
using CreditorRegistry;
using App.Data4;
using App.Appointments;
using App.Access;
using App.Adapters2;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Csv;

namespace App.Import
{
    [ComVisible(true)]
    public class TransactionImporter : ImporterBase
    {
        private Guid linkedId;

        private global::App.Core2.ProgressState progress;

        public TransactionImporter(Guid id, Guid linked)
            : base(id)
        {
            linkedId = linked;
            // Uses the inherited ReadLastSequence, which reads a stored value from the client's
            // first row instead of counting rows.
            rowSequence = ReadLastSequence();
            lookupData = RecordRepository2.LoadByKey(id);
            outputData = new DebtAccount();
        }

        public override void Finish()
        {
            if (((DebtAccount)outputData).A.ae > 0)
            {
                RecordRepository2.InsertRecords((DebtAccount)outputData, null);
            }

            messageLog.AppendLine(StringTable.dHB() + GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dHb() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dgV() + ((DebtAccount)outputData).A.ae.ToString());
        }

        public override void Import(IRecordSource source)
        {
            // Throws InvalidCastException if the source is not a Document2; Validate then reads
            // the document through ITitled.
            this.ImportTransaction((Document2)source);
        }

        public void ImportTransaction(Document2 document)
        {
            // The document is counted before validation, so rejected documents appear in the
            // processed total.
            SetProcessedCount(checked(GetProcessedCount() + 1));
            if (this.Validate((ITitled)document))
            {
                DebtAccount.ItemListRow row = RecordRepository2.CreateRecord((DebtAccount)outputData);
                row.b = (long)rowSequence;
                row.a = clientId;
                row.B = linkedId;
                row.h = document.D();
                row.C = document.a();
                RecordHelper.SetRowValue((DataRow)row, StringTable.bLz(), document.b().ToString(), RecordHelper.h.b);
                // This value is written only when it is positive; otherwise this method leaves the
                // column unset.
                if (document.B() > 0.0)
                {
                    RecordHelper.SetRowValue((DataRow)row, StringTable.akz(), Conversions.ToString(document.B()), RecordHelper.h.B);
                }

                RecordHelper.SetRowValue((DataRow)row, StringTable.aLA(), document.Value().ToString(), RecordHelper.h.b);
                row.k = document.c();
                row.c = document.A();
                row.F = 0.0;
                row.f = 0.0;
                row.G = false;
                row.g = false;
                row.H = false;
                row.K = 0.0;
                row.o = false;
                row.J = false;
                row.m = false;
                row.p = 0;
                row.O = (row.ak() ? false : (row.e > 0.0));
                checked
                {
                    ((DebtAccount)outputData).A.A(row);
                    // Advanced only after a row is added, so accepted rows are numbered
                    // consecutively.
                    rowSequence++;
                }
            }
        }

        /// <summary>
        /// The name check and the duplicate check always run, so both can be reported together. The
        /// two negative-value checks run only while nothing has failed, so at most one of them is
        /// reported. For example, an empty name with an A() already present logs two messages,
        /// skips the value checks and adds one error.
        /// </summary>
        private bool Validate(ITitled item)
        {
            bool flag = true;
            StringBuilder message = new StringBuilder();
            message.Append(StringTable.dHC());
            if (Information.IsNothing(item.a()) || item.a().Length == 0)
            {
                message.AppendFormat(StringTable.dHc(), item.A());
                flag = false;
            }
            else
            {
                message.AppendFormat(StringTable.dHD(), item.a(), item.A());
            }

            // Compares A() against the rows that LoadByKey returned for the client in the
            // constructor.
            if (((DebtAccount)lookupData).A.Select(string.Format(StringTable.dHd(), item.A())).Length > 0)
            {
                message.Append(StringTable.dHE());
                flag = false;
            }

            if (flag && item.B() < 0.0)
            {
                message.Append(StringTable.dHe());
                flag = false;
            }

            if (flag && item.b() < 0.0)
            {
                message.Append(StringTable.dHF());
                flag = false;
            }

            if (!flag)
            {
                SetErrorCount(checked(GetErrorCount() + 1));
            }

            messageLog.AppendLine(message.ToString());
            return flag;
        }
    }
}
