/*
 * Supplies one shared resolver, built on first request, that maps single-letter column keys to
 * parsers which fill a record through IRecordFields. GetModuleTypes lists the three shared columns
 * and fifteen nested parsers. Each nested parser passes its key and two string-table values to its
 * base, then overrides one Apply method that casts the target and stores the parsed value. The
 * nested keys are distinct within this resolver, and the casts require every target to implement
 * IRecordFields, or ConfigTarget for the path parser.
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
	public class ExtendedMapping : FormatResolver
	{
		private static ExtendedMapping instance;
		/// <summary>
		/// Creates the instance on the first call and returns that same instance on every later
		/// call.
		/// </summary>
		[global::System.Runtime.CompilerServices.SpecialName]
		public static ExtendedMapping GetRegistry()
		{
			if (ExtendedMapping.instance == null)
			{
				ExtendedMapping.instance = new ExtendedMapping();
			}
			return ExtendedMapping.instance;
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		protected override Type[] GetModuleTypes()
		{
			return new Type[]
			{
				typeof(AmountColumn),
				typeof(TitleColumn),
				typeof(ExtendedMapping.TitleField),
				typeof(ExtendedMapping.OrderField),
				typeof(ExtendedMapping.WeightField),
				typeof(ExtendedMapping.CodeField),
				typeof(ExtendedMapping.ScaleField),
				typeof(ExtendedMapping.DepthField),
				typeof(ExtendedMapping.HeightField),
				typeof(ExtendedMapping.StartDateField),
				typeof(ExtendedMapping.NoteField),
				typeof(ExtendedMapping.WidthField),
				typeof(ExtendedMapping.SourceField),
				typeof(ExtendedMapping.EndDateField),
				typeof(NoteColumn),
				typeof(ExtendedMapping.FlagField),
				typeof(ExtendedMapping.ActiveField),
				typeof(ExtendedMapping.PathField)
			};
		}
		/// <summary>
		/// Column 'i' text becomes the record description through SetDescription.
		/// </summary>
		public class TitleField : StringFieldParser
		{
			public TitleField() : base('i', StringTable.GetString24199(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetDescription(value);
			}
		}
		/// <summary>
		/// Column 'o' is parsed as an int and stored through SetRank.
		/// </summary>
		public class OrderField : IntFieldParser
		{
			public OrderField() : base('o', StringTable.GetString19310(), StringTable.GetString24195())
			{
			}
			protected override void ApplyInt(int value, ITypeProvider target)
			{
				((IRecordFields)target).SetRank(value);
			}
		}
		/// <summary>
		/// Column 'c' is parsed as a double and also stored through SetRank, the same setter name
		/// OrderField uses.
		/// </summary>
		public class WeightField : DoubleFieldParser
		{
			public WeightField() : base('c', StringTable.GetString7053(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IRecordFields)target).SetRank(value);
			}
		}
		/// <summary>
		/// Column 'a' text is stored through SetCaption.
		/// </summary>
		public class CodeField : StringFieldParser
		{
			public CodeField() : base('a', StringTable.GetString24200(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetCaption(value);
			}
		}
		/// <summary>
		/// Column 's' is parsed as a double and stored through SetWidth; it passes a different
		/// third string-table value to the base than most fields here.
		/// </summary>
		public class ScaleField : DoubleFieldParser
		{
			public ScaleField() : base('s', StringTable.GetString19298(), StringTable.GetString24201())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IRecordFields)target).SetWidth(value);
			}
		}
		/// <summary>
		/// Column 'd' is parsed as a double and stored through SetHeight.
		/// </summary>
		public class DepthField : DoubleFieldParser
		{
			public DepthField() : base('d', StringTable.GetString19299(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IRecordFields)target).SetHeight(value);
			}
		}
		/// <summary>
		/// Column 'f' is parsed as a double and stored through SetDepth.
		/// </summary>
		public class HeightField : DoubleFieldParser
		{
			public HeightField() : base('f', StringTable.GetString20018(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IRecordFields)target).SetDepth(value);
			}
		}
		/// <summary>
		/// Column 'g' is parsed as a DateTime and stored through SetCreatedOn.
		/// </summary>
		public class StartDateField : DateFieldParser
		{
			public StartDateField() : base('g', StringTable.GetString19289(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDate(DateTime value, ITypeProvider target)
			{
				((IRecordFields)target).SetCreatedOn(value);
			}
		}
		/// <summary>
		/// Column 'h' text is stored through SetLabel.
		/// </summary>
		public class NoteField : StringFieldParser
		{
			public NoteField() : base('h', StringTable.GetString19319(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetLabel(value);
			}
		}
		/// <summary>
		/// Column 'j' is parsed as a double and stored through SetRatio.
		/// </summary>
		public class WidthField : DoubleFieldParser
		{
			public WidthField() : base('j', StringTable.GetString19291(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDouble(double value, ITypeProvider target)
			{
				((IRecordFields)target).SetRatio(value);
			}
		}
		/// <summary>
		/// Column 'k' text is stored through SetCode.
		/// </summary>
		public class SourceField : StringFieldParser
		{
			public SourceField() : base('k', StringTable.GetString19315(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetCode(value);
			}
		}
		/// <summary>
		/// Column 'l' is parsed as a DateTime and stored through SetModifiedOn.
		/// </summary>
		public class EndDateField : DateFieldParser
		{
			public EndDateField() : base('l', StringTable.GetString19313(), StringTable.GetString24195())
			{
			}
			protected override void ApplyDate(DateTime value, ITypeProvider target)
			{
				((IRecordFields)target).SetModifiedOn(value);
			}
		}
		/// <summary>
		/// Column 'b' sets IsDefault: the flag is cleared first so an earlier value never survives,
		/// then set only when the lowercased text equals a fixed string-table value; any other
		/// text, including empty, leaves it false.
		/// </summary>
		public class FlagField : StringFieldParser
		{
			public FlagField() : base('b', StringTable.GetString20008(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetIsDefault(false);
				if (value.ToLower() == StringTable.GetString7405())
				{
					((IRecordFields)target).SetIsDefault(true);
				}
			}
		}
		/// <summary>
		/// Column 'y' sets IsHidden by the same clear-then-match rule as FlagField, compared
		/// against the same string-table value.
		/// </summary>
		public class ActiveField : StringFieldParser
		{
			public ActiveField() : base('y', StringTable.GetString24202(), StringTable.GetString24195())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((IRecordFields)target).SetIsHidden(false);
				if (value.ToLower() == StringTable.GetString7405())
				{
					((IRecordFields)target).SetIsHidden(true);
				}
			}
		}
		/// <summary>
		/// Column 'p' text becomes the item name; the target is cast to ConfigTarget and then to
		/// INamedItem, so any other target type throws InvalidCastException. Like ScaleField, it
		/// passes the other third string-table value to the base.
		/// </summary>
		public class PathField : StringFieldParser
		{
			public PathField() : base('p', StringTable.GetString5960(), StringTable.GetString24201())
			{
			}
			protected override void ApplyText(string value, ITypeProvider target)
			{
				((INamedItem)(ConfigTarget)target).Name(value);
			}
		}
	}
}
