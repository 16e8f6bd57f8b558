/*
 * Field parser that adds a NamedField with its Text label to IListProvider targets, at most once
 * per label; other targets are ignored.
 */
using System;

using App.Formats2;
using App.Import2;

namespace App.Adapters2
{
    public class TrimmedTextCollector : DefaultFieldParser
    {
        public TrimmedTextCollector()
        {
        }

        public TrimmedTextCollector(string aa) : base(aa)
        {
            this.Text = aa;
        }

        public override void Apply(string aa, ITypeProvider ab)
        {
            IListProvider ac = ab as IListProvider;
            if (ac != null)
            {
                foreach (object ad in (ac.GetProcessedCount()))
                {
                    IDisplayTextProvider ae = (IDisplayTextProvider)ad;
                    if (ae.DisplayText() == this.Text)
                    {
                        return;
                    }
                }

                // Only the column value is trimmed. The label is compared exactly, so labels that
                // differ only in spacing count as separate entries.
                ac.GetProcessedCount().Add(new NamedField(this.Text, aa.Trim()));
            }
        }
    }
}
