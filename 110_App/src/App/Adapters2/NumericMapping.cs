/*
 * Supplies one shared resolver, built on first request, that lists the three shared columns plus a
 * nested parser which reads column 'c' as a double and stores it through SetSpeed.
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
	public class NumericMapping : FormatResolver
	{
		private static NumericMapping instance;
		[global::System.Runtime.CompilerServices.SpecialName]
		public static NumericMapping GetRegistry()
		{
			if (NumericMapping.instance == null)
			{
				NumericMapping.instance = new NumericMapping();
			}
			return NumericMapping.instance;
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		protected override Type[] GetModuleTypes()
		{
			return new Type[]
			{
				typeof(AmountColumn),
				typeof(TitleColumn),
				typeof(NumericMapping.NumericField),
				typeof(NoteColumn)
			};
		}
		/// <summary>
		/// Any target must implement IMetricsRecord, or the cast in ApplyDouble throws
		/// InvalidCastException.
		/// </summary>
		public class NumericField : DoubleFieldParser
		{
			public NumericField() : base('c', StringTable.GetString5697(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IMetricsRecord)target).SetSpeed(value);
			}
		}
	}
}
