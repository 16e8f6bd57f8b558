/*
 * Shared, lazily created registry of summary column parsers. 'G' always yields a new
 * TrimmedTextCollector, and any other character is looked up in the registry's columns.
 * GetModuleTypes supplies thirteen column parser types to the base class.
 */
using System;

using App.Adapters2;
using App.Formats;
using App.Import2;
using PersonalPropertyReports;

namespace App.Forms3
{
    public class SummaryResolver : ModuleProvider
    {
        private static SummaryResolver instance;

        #region Singleton

        public static SummaryResolver GetRegistry()
        {
            if (SummaryResolver.instance == null)
            {
                SummaryResolver.instance = new SummaryResolver();
            }

            return SummaryResolver.instance;
        }

        #endregion

        public override ITextDocument FindColumn(char aa)
        {
            switch (aa)
            {
                case 'G':
                    {
                        ITextDocument ab = new TrimmedTextCollector();
                        return ab;
                    }
                default:
                    {
                        return base.GetRegistry().Columns()[aa];
                    }
            }
        }

        protected override Type[] GetModuleTypes()
        {
            // LabelColumn appears in this list and NoteColumn does not, even though both are
            // constructed with 'n'.
            return new[] { typeof(DateTimeColumn), typeof(CategoryColumn), typeof(CodeColumn), typeof(DescriptionColumn), typeof(DateColumn), typeof(SafeTextColumn), typeof(RateColumn), typeof(PercentColumn), typeof(NegativeRateColumn), typeof(SubjectColumn), typeof(MemoColumn), typeof(ValueColumn), typeof(LabelColumn) };
        }
    }
}
