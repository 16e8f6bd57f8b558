/*
 * Picks a column-parser registry from the interfaces a record type implements. For a parser
 * character it returns a new ColumnOptions for 'G' and otherwise looks the character up in the
 * registry's columns. The file also declares MassaNames, a set of string field-name constants.
 */
using System;
using System.Linq;

using App.Adapters2;
using App.Commit;
using App.Import2;
using PersonalPropertyReports;

namespace App.Forms3
{
    public abstract class FormatResolver : ModuleProvider
    {
        public override ITextDocument FindColumn(char aa)
        {
            switch (aa)
            {
                case 'G':
                    {
                        ITextDocument ab = new ColumnOptions();
                        return ab;
                    }
                default:
                    {
                        return this.GetRegistry().Columns()[aa];
                    }
            }
        }

        public static FormatResolver ForType(Type aa)
        {
            Type[] ab = aa.GetInterfaces();
            // The checks run in a fixed order, so a type with several of these interfaces gets the
            // first matching registry. A type with none of them gets the same registry as
            // IRecordFields.
            if (ab.Contains(typeof(IRecordFields)))
            {
                return ExtendedMapping.GetRegistry();
            }
            if (ab.Contains(typeof(IMetricsRecord)))
            {
                return NumericMapping.GetRegistry();
            }
            if (ab.Contains(typeof(ChangeEventArgs)))
            {
                return DoubleMapping.GetRegistry();
            }
            if (ab.Contains(typeof(ITextRecord)))
            {
                return ProfileMapping.GetRegistry();
            }
            return ExtendedMapping.GetRegistry();
        }
    }
}

namespace App.Forms3
{
    public class MassaNames : PersonalPropertyReports.CustomFieldNames
    {
        public const string Massa = "Massa";

        public const string MassaObject = "MassaObject";

        public const string MassaCash = "MassaCash";

        public const string MassaNds = "MassaNDS";

        public const string MassaDeptorsDebt = "MassaDeptorsDebt";
    }
}
