/*
 * Supplies one shared resolver, built on first request, whose column parsers fill a record through
 * ITextRecord. Besides AmountColumn and NoteColumn it lists six nested parsers but not
 * TitleColumn. Each nested parser passes the same third string-table value to its base and stores
 * its parsed value through a single setter.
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
	public class ProfileMapping : FormatResolver
	{
		private static ProfileMapping instance;
		[global::System.Runtime.CompilerServices.SpecialName]
		public static ProfileMapping GetRegistry()
		{
			if (ProfileMapping.instance == null)
			{
				ProfileMapping.instance = new ProfileMapping();
			}
			return ProfileMapping.instance;
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		protected override Type[] GetModuleTypes()
		{
			return new Type[]
			{
				typeof(AmountColumn),
				typeof(ProfileMapping.LabelTextField),
				typeof(ProfileMapping.NameTextField),
				typeof(ProfileMapping.ValueTextField),
				typeof(ProfileMapping.CountField),
				typeof(ProfileMapping.DateField),
				typeof(ProfileMapping.RateField),
				typeof(NoteColumn)
			};
		}
		/// <summary>
		/// Column 'l' text is stored through SetComment.
		/// </summary>
		public class LabelTextField : StringFieldParser
		{
			public LabelTextField() : base('l', StringTable.GetString6996(), StringTable.GetString24196())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((ITextRecord)target).SetComment(value);
			}
		}
		/// <summary>
		/// Column 'x' text is stored through SetSource.
		/// </summary>
		public class NameTextField : StringFieldParser
		{
			public NameTextField() : base('x', StringTable.GetString19282(), StringTable.GetString24196())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((ITextRecord)target).SetSource(value);
			}
		}
		/// <summary>
		/// Column 'v' text is stored through SetReference.
		/// </summary>
		public class ValueTextField : StringFieldParser
		{
			public ValueTextField() : base('v', StringTable.GetString7771(), StringTable.GetString24196())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((ITextRecord)target).SetReference(value);
			}
		}
		/// <summary>
		/// Column 'c' is parsed as a double and stored through SetAmount.
		/// </summary>
		public class CountField : DoubleFieldParser
		{
			public CountField() : base('c', StringTable.GetString5697(), StringTable.GetString24196())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((ITextRecord)target).SetAmount(value);
			}
		}
		/// <summary>
		/// Column 'b' is parsed as a DateTime and stored through SetExpiry.
		/// </summary>
		public class DateField : DateFieldParser
		{
			public DateField() : base('b', StringTable.GetString24197(), StringTable.GetString24196())
			{
			}
			protected override void ApplyDate(DateTime value, ITypeProvider target)
			{
				((ITextRecord)target).SetExpiry(value);
			}
		}
		/// <summary>
		/// Column 'm' is parsed as a double and stored through SetLimit.
		/// </summary>
		public class RateField : DoubleFieldParser
		{
			public RateField() : base('m', StringTable.GetString20018(), StringTable.GetString24196())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((ITextRecord)target).SetLimit(value);
			}
		}
	}
}
