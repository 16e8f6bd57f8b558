/*
 * Turns report item rows into Address2 entries. GetEntries loads the rows for a process through
 * ActionRepository, and GetEntriesFrom reads them from a PersonalPropertyContext. Both apply the
 * same filter and mapping.
 */
namespace Reports2
{
    using App.Core;
    using App.Forms2;
    using AppointmentSync;
    using DataSync;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    internal class Exporter
    {
        public static Address2[] GetEntries(Guid processId, DateTime date)
        {
            var list = new List<Address2>();
            foreach (ReportDataSet.ReportItemRow elt in ActionRepository.FindActionsByProcessOn(processId, null).A)
            {
                // A row is kept only when E() is false, B is not blank after trimming, and either
                // G() is true or C is on or before date. C is compared with its time part, so a
                // row later on the same day as date is dropped.
                if (!elt.E() && elt.B.Trim() != string.Empty && (elt.G() || elt.C <= date))
                {
                    // When G() is true the Street text is left empty; otherwise C becomes a short
                    // date string in the current culture.
                    var item1 = elt.G() ? string.Empty : elt.C.ToShortDateString();
                    var item = new Address2
                    {
                        Street = item1,
                        City = elt.B
                    };
                    list.Add(item);
                }
            }
            return list.ToArray();
        }

        public static Address2[] GetEntriesFrom(PersonalPropertyContext context, DateTime date)
        {
            var list = new List<Address2>();
            foreach (ReportDataSet.ReportItemRow elt1 in context.Invoices.A)
            {
                if (!elt1.E() && elt1.B.Trim() != string.Empty && (elt1.G() || elt1.C <= date))
                {
                    var item = new Address2
                    {
                        Street = elt1.G() ? string.Empty : elt1.C.ToShortDateString(),
                        City = elt1.B
                    };
                    list.Add(item);
                }
            }
            return list.ToArray();
        }
    }
}
