/*
 * Turns dated rows into date/amount label pairs, either from an account's transactions loaded by
 * id or from a context's filtered policy items. Both methods keep rows dated on or before a
 * cutoff, plus undated rows, and order them oldest first with undated rows leading. Each kept row
 * becomes one pair: its short date string as key and its absolute amount as value. A failing row
 * is logged and skipped; a failure outside the row loop is logged and returns the pairs collected
 * so far.
 */
using System;
using System.Collections.Generic;

using System.Linq;
using App.Core;
using App.Resources;
using AppointmentSync;
using BankCards;
using CreditorRegistry;
using DataSync;

namespace Reports2
{
    class RecordExporter
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(RecordExporter));

        public static LabelPair[] ExportByGuid(System.Guid hid, DateTime? befD = null)
        {
            List<LabelPair> ls = new List<LabelPair>();
            try
            {
                AccountDataSet ha = AccountRepository2.LoadClosingRows(hid);
                // No transactions yields an empty array.
                if (!(ha.Transactions.Count > 0))
                    return ls.ToArray();

                // The cutoff defaults to the current time and is inclusive.
                var ych = befD ?? DateTime.Now;
                // With a cutoff of 10 March, rows dated 1 March, 12 March and undated keep the
                // undated row and 1 March, in that order, since undated rows sort as
                // DateTime.MinValue.
                var docsDates = ha.Transactions.Where(d => d.IsDateNull() || (d.IsDateNull() == false && d.Date <= ych))
                    .OrderBy(x => x.IsDateNull() ? DateTime.MinValue : x.Date);

                foreach (AccountDataSet.TransactionRow a in docsDates)
                {
                    try
                    {
                        LabelPair s = new LabelPair();
                        // The sign is dropped, so a fee of -25 becomes "25".
                        s.Value = Math.Abs(a.Fee).ToString();
                        s.Key = a.Date.ToShortDateString();
                        ls.Add(s);
                    }
                    catch (Exception e)
                    {
                        log.ErrorFormat(StringTable.ItemExportError(), e);
                    }
                }
            }
            catch (Exception e)
            {
                log.ErrorFormat(StringTable.ExportError(), e);
            }

            return ls.ToArray();
        }

        public static LabelPair[] ExportBySource(PersonalPropertyContext a, DateTime? befD = null)
        {
            List<LabelPair> ls = new List<LabelPair>();
            try
            {
                var e = a.GetFilteredPolicyItems();
                // An empty item sequence yields an empty array.
                if (e.Count() == 0)
                    return ls.ToArray();

                var ych = befD ?? DateTime.Now;
                var docsDates = e.Where(d => d.IsUpdatedAtNull() || (d.IsUpdatedAtNull() == false && d.UpdatedAt <= ych))
                    .OrderBy(x => x.IsUpdatedAtNull() ? DateTime.MinValue : x.UpdatedAt);

                foreach (InternalDataSet.InternalDataRow an in docsDates)
                {
                    try
                    {
                        LabelPair s = new LabelPair();
                        // As with fees, only the magnitude of the unit price is kept.
                        s.Value = Math.Abs(an.UnitPrice).ToString();
                        s.Key = an.UpdatedAt.ToShortDateString();
                        ls.Add(s);
                    }
                    catch (Exception x)
                    {
                        log.ErrorFormat(StringTable.ItemExportError(), x);
                    }
                }
            }
            catch (Exception e)
            {
                log.ErrorFormat(StringTable.ExportError(), e);

            }

            return ls.ToArray();
        }
    }
}
