/*
 * Supplies one shared resolver, built on first request, that lists the three shared column parsers
 * plus one nested parser. That parser reads column 'c' as a double and passes it to SetScore, so
 * any target it receives must be a ChangeEventArgs or the cast throws InvalidCastException.
 */
using System;
using App.Commit;
using App.Formats;
using App.Forms3;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Adapters2
{
	public class DoubleMapping : FormatResolver
	{
		private static DoubleMapping instance;
		[global::System.Runtime.CompilerServices.SpecialName]
		public static DoubleMapping GetRegistry()
		{
			if (DoubleMapping.instance == null)
			{
				DoubleMapping.instance = new DoubleMapping();
			}
			return DoubleMapping.instance;
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		protected override Type[] GetModuleTypes()
		{
			return new Type[]
			{
				typeof(AmountColumn),
				typeof(TitleColumn),
				typeof(DoubleMapping.DoubleFieldSetting),
				typeof(NoteColumn)
			};
		}
		public class DoubleFieldSetting : DoubleFieldParser
		{
			public DoubleFieldSetting() : base('c', StringTable.GetString5697(), StringTable.GetString24198())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((ChangeEventArgs)target).SetScore(value);
			}
		}
	}
}
