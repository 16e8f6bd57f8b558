/*
 * Serializable column rule for summary settings that resolves its parsers through the shared
 * SummaryResolver instance, so 'G' yields a new TrimmedTextCollector.
 */
using System;
using App.Import2;

namespace App.Forms3
{
    [Serializable]
    public class SummaryColumnFormat : Rule
    {
        public SummaryColumnFormat()
        {
        }

        public SummaryColumnFormat(string aa, System.Collections.ArrayList ab, bool ac) : base(aa, ab, ac)
        {
        }

        public override ITextDocument CreateParser(char aa)
        {
            SummaryResolver ab = SummaryResolver.GetRegistry();
            return ab.FindColumn(aa);
        }
    }
}
