/*
 * Wraps a DataRow and gives the text shown for it, filling a format string from the named columns,
 * with separate texts for empty and error rows.
 */
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace Dialogs2
{
	[ComVisible(true)]
	public class ResultRow
	{
		private bool _hasError;

		private bool _isEmpty;

		private DataRow _row;

		/// <summary>
		/// With no format, only the first key is used, so at least one key is needed.
		/// </summary>
		private readonly string[] _displayKeys;

		private readonly string _displayFormat;

		public bool HasError
		{
			get
			{
				return _hasError;
			}
			set
			{
				_hasError = value;
			}
		}

		public bool IsEmpty
		{
			get
			{
				return _isEmpty;
			}
			set
			{
				_isEmpty = value;
			}
		}

		public DataRow Row
		{
			get
			{
				return _row;
			}
			set
			{
				_row = value;
			}
		}

		public ResultRow(DataRow d, string[] disKeys, string displayFormat)
		{
			Row = d;
			_displayKeys = disKeys;
			_displayFormat = displayFormat;
		}

		/// <summary>
		/// Checks run in order, so an empty flag beats an error flag. With format "{0} {1}" and
		/// keys A, B where B is DBNull, the result is the value of A followed by a space. An
		/// error-only row shows the create-link text.
		/// </summary>
		public override string ToString()
		{
			if (!HasError && !IsEmpty)
			{
				return (!string.IsNullOrEmpty(_displayFormat)) ? string.Format(_displayFormat, _displayKeys.Select((string key) => RuntimeHelpers.GetObjectValue(Interaction.IIf(!Information.IsDBNull(Row[key]), RuntimeHelpers.GetObjectValue(Row[key]), string.Empty))).Cast<object>().ToArray()) : Row[_displayKeys[0]].ToString();
			}
			if (IsEmpty)
			{
				return string.Empty;
			}
			return "+ создание";
		}
	}
}
