/*
 * A Rule whose CreateParser finds the parser for a column key in the resolver that
 * FormatResolver.ForType returns for the static SinkType, IRecordFields by default.
 */
using System;
using System.Collections;
using App.Commit;
using App.Import2;

namespace App.Forms3
{
	[Serializable]
	public class ColumnFormat : Rule
	{
		public ColumnFormat()
		{
		}
		public ColumnFormat(string name, ArrayList parsers, bool enabled) : base(name, parsers, enabled)
		{
		}
		public override ITextDocument CreateParser(char column)
		{
			return FormatResolver.ForType(ColumnFormat.SinkType).FindColumn(column);
		}
		public static Type SinkType = typeof(IRecordFields);
	}
}
