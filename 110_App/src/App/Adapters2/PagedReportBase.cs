/*
 * Base for progress-reporting writers that walk a sequence of records, holding that sequence with
 * its expected total and supplying the labels shown while work proceeds. Subclasses implement
 * Write. They pass CreateCountLabel when progress begins, CreateRowLabel for each record and
 * CreateEmptyLabel at the end. Each label builds its text only when GetName is called, from a
 * StringTable format.
 */
using System.Collections.Generic;

using App.Binding;
using App.Core2;
using App.Forms3;
using App.Resources;
using App.Schema;

namespace App.Adapters2
{
    public abstract class PagedReportBase : ProgressWorker
    {
        protected System.Collections.IEnumerable items;

        /// <summary>
        /// Progress total; with the IEnumerable constructor it is whatever the caller passes and
        /// need not equal the number of items enumerated.
        /// </summary>
        protected int count;

        public abstract override void Write();

        public PagedReportBase(System.Collections.IEnumerable aa, int ab)
        {
            this.items = aa;
            this.count = ab;
        }

        public PagedReportBase(System.Collections.IList aa)
        {
            this.items = aa;
            this.count = aa.Count;
        }

        public PagedReportBase(IDocument aa)
        {
            System.Collections.IList ab = aa.GetEntries();
            this.items = ab;
            this.count = ab.Count;
        }

        protected INamedValue CreateRowLabel(IReportable2 aa, int ab)
        {
            return new RowLabel(aa, ab);
        }

        protected INamedValue CreateEmptyLabel()
        {
            return new EmptyLabel();
        }

        /// <summary>
        /// Virtual so file exporters can return a start label that also names the output file.
        /// </summary>
        protected virtual INamedValue CreateCountLabel()
        {
            return new CountLabel(this.count);
        }

        private class RowLabel : INamedValue
        {
            private IReportable2 record;
            private int index;

            public RowLabel(IReportable2 aa, int ab)
            {
                this.record = aa;
                this.index = ab;
            }

            public string GetName()
            {
                return (string.Format(StringTable.Eyo(), this.index, PartyDispatcher.FormatPartyTrimmed(this.record)));
            }
        }

        private class EmptyLabel : INamedValue
        {
            public EmptyLabel()
            {
            }

            public string GetName()
            {
                string aa = StringTable.EyP();
                return (aa);
            }
        }

        private class CountLabel : INamedValue
        {
            private int total = 0;

            public CountLabel(int aa)
            {
                this.total = aa;
            }

            public string GetName()
            {
                // The total is used twice: once as the number and once in the plural helper, which
                // picks the word form for that count.
                return (string.Format(StringTable.Eyp(), total, App.CreditorDemands.PluralForm.QuaternaryForms().Pluralize(total)));
            }
        }
    }
}
