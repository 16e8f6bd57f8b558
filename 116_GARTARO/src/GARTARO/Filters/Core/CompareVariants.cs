/*
 * Defines the comparison choices offered for number, string and date filter fields. Each value
 * carries a CompareVariant attribute whose arguments are a list label, a description pattern and
 * an SQL-style condition template; string choices add a fourth pattern that wraps the value for
 * LIKE. The editor controls fill their combo boxes in declaration order and cast SelectedIndex
 * straight back to these enums, so values must stay consecutive from zero in declaration order.
 */
using GARTARO.Filters.GUI;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	#region CompareNumberVariants
	public enum CompareNumberVariants {
		[CompareVariant("равно", "равно {0}", "{0} = {1}")]
		Equal = 0,
		[CompareVariant("больше", "больше {0}", "{0} > {1}")]
		More = 1,
		[CompareVariant("больше или равно", "больше или равно {0}", "{0} >= {1}")]
		MoreOrEqual = 2,
		[CompareVariant("меньше", "меньше {0}", "{0} < {1}")]
		Less = 3,
		[CompareVariant("меньше или равно", "меньше или равно {0}", "{0} <= {1}")]
		LessOrEqual = 4,
		/// <summary>
		/// Interval's templates take one more placeholder for the second bound; EditNumberValue
		/// shows its second box only at index 5.
		/// </summary>
		[CompareVariant("в интервале", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
		Interval = 5,
		[CompareVariant("не равно", "не равно {0}", "{0} <> {1}")]
		NotEqual= 6
	}
	#endregion
	#region CompareStringVariants
	public enum CompareStringVariants {
		[CompareVariant("содержит значение", "содержит '{0}'", "{0} LIKE {1}", "%{0}%")]
		Like = 0,
		[CompareVariant("начинается с", "начинается с '{0}'", "{0} LIKE {1}", "{0}%")]
		StartWith = 1,
		[CompareVariant("заканчивается на", "заканчивается на '{0}'", "{0} LIKE {1}", "%{0}")]
		EndWith = 2,
		[CompareVariant("равно", "равно '{0}'", "{0}={1}", "{0}")]
		Equal = 3
	}
	#endregion
	#region CompareDataVariants
	public enum CompareDateVariants {
		[CompareVariant("точная дата", "равно {0}", "{0} = {1}")]
		Equal = 0,
		[CompareVariant("позже или равно определенной дате", "позже или равно {0}", "{0} >= {1}")]
		MoreEqual = 1,
		[CompareVariant("раньше или равно определенной дате", "раньше или равно {0}", "{0} <= {1}")]
		LessEqual = 2,
		/// <summary>
		/// Index 3 is what EditDateValue tests to show its second date row.
		/// </summary>
		[CompareVariant("в интервале дат", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
		Interval = 3
	}
	#endregion
}
