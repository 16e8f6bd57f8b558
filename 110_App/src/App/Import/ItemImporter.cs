/*
 * Imports document-header records as new rows in a DebtorsDataSet for one client. The constructor
 * numbers new rows after the client's existing count and loads the client's existing rows for
 * duplicate checks. Import forwards each record to Lookup, which counts it, validates it and adds
 * a row on success. Finish inserts all accepted rows in one call and logs the processed, error and
 * inserted totals. Validate writes one log line per record, whether the record passes or not.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using AmaCore;
using DataAccess;
using CreditorRegistry;
using App.Data4;
using App.Appointments;
using App.Access;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Csv;

namespace App.Import
{
    [ComVisible(true)]
    public class ItemImporter : ImporterBase
    {
        public ItemImporter(Guid id)
            : base(id)
        {
            // Calls the override below, so numbering continues after the stored count: with 5
            // existing rows, the first new row gets 6.
            rowSequence = ReadLastSequence();
            lookupData = OrderDataAccess.FetchByIdWithFlag(id, false);
            outputData = new DebtorsDataSet();
        }

        /// <summary>
        /// Skips the insert when nothing was accepted, but still logs all three totals.
        /// </summary>
        public override void Finish()
        {
            if (((DebtorsDataSet)outputData).Debtors.ac > 0)
            {
                OrderDataAccess.InsertAdded((DebtorsDataSet)outputData, null);
            }

            messageLog.AppendLine(StringTable.dgU() + GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dgu() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dgV() + ((DebtorsDataSet)outputData).Debtors.ac.ToString());
        }

        public override void Import(IRecordSource source)
        {
            // The cast throws InvalidCastException if the source does not implement
            // IDocumentHeader.
            this.Lookup((IDocumentHeader)source);
        }

        public void Lookup(IDocumentHeader header)
        {
            // The record is counted before validation, so rejected records are included in the
            // processed total.
            SetProcessedCount(checked(GetProcessedCount() + 1));
            if (this.Validate(header))
            {
                DebtorsDataSet.DebtorsRow row = OrderDataAccess.CreateLineRow((DebtorsDataSet)outputData);
                row.Sequence = (long)rowSequence;
                row.ReferenceId = clientId;
                row.Code = header.a();
                row.Name = header.GetHeader();
                row.Notes = header.GetFooter();
                // The value from b() is stored through its string form rather than through a typed
                // property.
                RecordHelper.SetRowValue((DataRow)row, StringTable.bLQ(), header.b().ToString(), RecordHelper.h.b);
                row.City = header.D();
                row.Fee = 0.0;
                row.IsFlagged = false;
                row.Principal = 0.0;
                row.Status = (byte)0;
                checked
                {
                    ((DebtorsDataSet)outputData).Debtors.Rows.Add(row);
                    // Advanced only for accepted rows, so the added rows are numbered
                    // consecutively.
                    rowSequence++;
                }
            }
        }

        public bool Validate(IDocumentHeader header)
        {
            // The checks run in a fixed order and keep going after a failure, so one log line can
            // list several problems. The dgx separator is added only before the first problem
            // found after a valid code. The duplicate check runs only when every earlier check
            // passed. For example, an empty code with b() of 0 logs both messages with no
            // separator and adds one error.
            StringBuilder message = new StringBuilder();
            bool flag = true;
            message.Append(StringTable.dgv());
            if (header.A() != null && header.A().Length > 0)
            {
                message.AppendFormat(StringTable.dgW(), header.A());
            }

            if (Information.IsNothing(header.a()) || header.a().Length == 0)
            {
                message.Append(StringTable.dgw());
                flag = false;
            }
            else
            {
                message.AppendFormat(StringTable.dgX(), header.a());
            }

            if (Information.IsNothing(header.GetHeader()) || header.GetHeader().Length == 0)
            {
                if (flag)
                {
                    message.Append(StringTable.dgx());
                }

                message.Append(StringTable.dgY());
                flag = false;
            }

            // Negative and zero values produce different messages; only positive values pass.
            if (header.b() < 0.0)
            {
                if (flag)
                {
                    message.Append(StringTable.dgx());
                }

                message.Append(StringTable.dgy());
                flag = false;
            }

            if (header.b() == 0.0)
            {
                if (flag)
                {
                    message.Append(StringTable.dgx());
                }

                message.Append(StringTable.dgZ());
                flag = false;
            }

            // An empty footer is allowed, but a non-empty one must pass the check-digit test.
            if (!Information.IsNothing(header.GetFooter()) && header.GetFooter().Length > 0 && !FormValidation.ControlValidator.IsCheckDigitsValid(header.GetFooter()))
            {
                if (flag)
                {
                    message.Append(StringTable.dgx());
                }

                message.AppendFormat(StringTable.dgz(), header.GetFooter());
                flag = false;
            }

            // Rejects a code that already appears among the client's rows loaded in the
            // constructor.
            if (flag && ((DebtorsDataSet)lookupData).Debtors.Select(string.Format(StringTable.dHA(), header.a())).Length > 0)
            {
                message.Append(StringTable.dgx());
                message.Append(StringTable.dHa());
                flag = false;
            }

            // The error count rises once per rejected record, however many problems that record
            // has.
            if (!flag)
            {
                SetErrorCount(checked(GetErrorCount() + 1));
            }

            messageLog.AppendLine(message.ToString());
            return flag;
        }

        [SpecialName]
        protected override int ReadLastSequence()
        {
            return checked((int)OrderDataAccess.CountById(clientId, null) + 1);
        }
    }
}
