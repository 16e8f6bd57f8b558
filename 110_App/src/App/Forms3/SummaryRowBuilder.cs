/*
 * Builds one summary row. It first chooses CreditEntry or DebitEntry from the row's amount
 * columns, creates and names that entity, and then passes each mapped cell to every parser in its
 * column's rule so the parsers fill the entity. GetNote returns the entity's reference, and
 * GetLabel returns one of two labels depending on the entity type.
 */
using System;
using System.Linq;

using App.Adapters2;
using App.Formats;
using App.Import2;
using App.Items;
using App.Resources;

namespace App.Forms3
{
    class SummaryRowBuilder : ReportRow
    {
        private EntityHandle entity;

        public override ITypeProvider GetStatus()
        {
            return this.entity;
        }

        public override string GetNote()
        {
            return this.entity.GetReference();
        }

        public override string GetLabel()
        {
            // Any entity that is not a CreditEntry, DebitEntry included, gets the first label.
            if (!(this.entity is CreditEntry)) return StringTable.doH();
            return StringTable.doh();
        }

        public SummaryRowBuilder(Document2 aa, System.Data.DataRow ab, int[] ac, int ad, string ae)
        {
            this.Row = ab;
            this.ColumnIndexes = ac;
            this.State = ReportRow.ResultState.Neutral;
            this.ValueType = this.ResolveType(ab, aa.Groups, ac, typeof(CreditEntry));
            this.entity = (Activator.CreateInstance(this.ValueType) as EntityHandle);
            ((INameHolder)this.entity).Name4(ae);
            foreach (int ah in this.ColumnIndexes)
            {
                Rule g = (Rule)aa.Groups[ah];
                string ai = this.Row[ah].ToString();

                foreach (object aj in g.Elements)
                {
                    ((ITextDocument)aj).Append(ai, (ITypeProvider)this.entity);
                }
            }
        }

        /// <summary>
        /// Columns are scanned in order. A parseable rate cell selects CreditEntry and a parseable
        /// percent cell selects DebitEntry, with later matches overriding earlier ones. The first
        /// NegativeRateColumn decides at once: DebitEntry if its cell is negative, otherwise
        /// CreditEntry. For example, a parseable percent cell followed by a negative-rate cell of 5
        /// gives CreditEntry.
        /// </summary>
        private Type ResolveType(System.Data.DataRow aa, System.Collections.ArrayList ab, int[] ac, Type ad)
        {
            Type ae = ad;
            foreach (int ah in ac)
            {
                Rule ap = ab[ah] as Rule;
                string ai = aa[ah].ToString();

                foreach (ITextDocument aj in ap.Elements)
                {
                    RateColumn ak = aj as RateColumn;
                    if (ak != null && ak.CreateCulture(ai))
                    {
                        ae = typeof(CreditEntry);
                    }

                    PercentColumn al = aj as PercentColumn;
                    if (al != null && al.CreateCulture(ai))
                    {
                        ae = typeof(DebitEntry);
                    }

                    NegativeRateColumn am = aj as NegativeRateColumn;
                    if (am != null)
                    {
                        if (am.CreateCulture(ai))
                        {
                            return typeof(DebitEntry);
                        }
                        else
                        {
                            return typeof(CreditEntry);
                        }
                    }
                }
            }
            return ae;
        }
    }
}
