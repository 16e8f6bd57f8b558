/*
 * Field parser that stores a column value as a NamedField on targets that implement IListProvider,
 * labelled with its Text; any other target is left unchanged.
 */
using System;

using App.Formats2;
using App.Import2;

namespace App.Adapters2
{
    public class ColumnOptions : DefaultFieldParser
    {
        public ColumnOptions()
        {
        }

        public ColumnOptions(string aa) : base(aa)
        {
            this.Text = aa;
        }

        public override void Apply(string aa, ITypeProvider ab)
        {
            IListProvider ac = ab as IListProvider;
            if (ac != null)
            {
                foreach (object ad in ((ac.GetProcessedCount())))
                {
                    IDisplayTextProvider ae = (IDisplayTextProvider)ad;
                    // A matching display text means this label already has an entry, so the first
                    // value stored under a label is kept and later ones are dropped.
                    if (ae.DisplayText() == this.Text)
                    {
                        return;
                    }
                }

                ac.GetProcessedCount().Add(new NamedField(this.Text, aa.Trim()));
            }
        }
    }
}
