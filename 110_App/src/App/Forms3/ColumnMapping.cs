/*
 * Takes pairs of items carried by a RecoveryException and either records a column binding for them
 * or forwards them to a record mapper. Each pair is accepted only when both sides agree on whether
 * the Type returned by GetErrorCount is a FieldDescriptor. Source(RecoveryException) adds a
 * RecordBinder to results, built from the secondary's selected columns plus a text binding for
 * each processed entry of a list-providing primary. Bind passes the pair to the IRecordMapper
 * instead.
 */
using System;

using App.Access;
using App.Adapters2;
using App.Core2;
using App.Formats;
using App.Formats2;
using App.Import2;
using PersonalPropertyReports;

namespace App.Forms3
{
    public class ColumnMapping : IAccessorSource
    {
        private IRegistryCatalog source;
        public System.Collections.ArrayList results;
        public IRegistryCatalog Source()
        {
            return (this.source);
        }

        public void Source(IRegistryCatalog aa)
        {
            this.source = aa;
        }

        public ColumnMapping(IRegistryCatalog aa)
        {
            this.source = aa;
            this.results = new System.Collections.ArrayList();
        }

        public void Source(RecoveryException aa)
        {
            if (this.results != null)
            {
                Type ad = typeof(FieldDescriptor);
                bool ab = ad.IsAssignableFrom((aa.GetPrimary().GetErrorCount()));
                bool ac = ad.IsAssignableFrom((aa.GetSecondary().GetErrorCount()));
                // A pair where exactly one side's type is a FieldDescriptor is ignored.
                if (ab == ac)
                {
                    IControlHost[] ah = App.Lists.ColumnSets.SelectColumns((IReportable2)aa.GetSecondary());
                    IListProvider ae = aa.GetPrimary() as IListProvider;
                    if (ae != null)
                    {
                        IControlHost[] af = new IControlHost[ae.GetProcessedCount().Count];
                        int i;
                        for (i = 0; i < ae.GetProcessedCount().Count; i++)
                        {
                            af[i] = new App.Controls.TextValueBinding((ae.GetProcessedCount()[i] as IDisplayTextProvider).DisplayText());
                        }
                        // The array grows to hold both sets, and the list bindings are copied in
                        // after the selected columns; for example, 3 selected columns and 2 list
                        // entries give 5 slots, with the list bindings at indexes 3 and 4.
                        Array.Resize(ref ah, af.Length + ah.Length);
                        int ag = 0;
                        i = ah.Length - af.Length;
                        while (i < ah.Length)
                        {
                            ah[i] = af[ag];
                            i++;
                            ag++;
                        }
                    }
                    this.results.Add(new RecordBinder((IReportable2)aa.GetSecondary(), (IReportable2)aa.GetPrimary(), ah));
                }
            }
        }

        public void Bind(INode aa, RecoveryException ab, IRecordMapper ac)
        {
            Type af = typeof(FieldDescriptor);
            bool ad = af.IsAssignableFrom((ab.GetPrimary().GetErrorCount()));
            bool ae = af.IsAssignableFrom((ab.GetSecondary().GetErrorCount()));
            if (ad == ae)
            {
                ac.Map(aa, ab.GetSecondary(), ab.GetPrimary());
            }
        }
    }
}
