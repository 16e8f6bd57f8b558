/*
 * Holds one imported enum item as three settable strings, with ToString preferring the
 * presentation over the identifier.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
	/// <summary>
	/// Summary description for EnumItem.
	/// </summary>
	internal class EnumItem: IEnumItem
	{
		private string _Identifier;
		private string _Present;
		private string _Description;

		public EnumItem()
		{
		}

		#region IEnumItem Members

		public string Identifier
		{
			get
			{
				return _Identifier;
			}
			set
			{
				_Identifier = value;
			}
		}

		public string Present
		{
			get
			{
				return _Present;
			}
			set
			{
				_Present = value;
			}
		}

		public string Description
		{
			get
			{
				return _Description;
			}
			set
			{
				_Description = value;
			}
		}

		#endregion

		/// <summary>
		/// Returns Present when it is non-null and non-empty. Otherwise it returns the identifier,
		/// which may itself be null, so an item with Present "" and Identifier "X" shows "X".
		/// </summary>
		public override string ToString()
		{
			if (Present != null && Present.Length != 0)
				return Present;

			return _Identifier;
		}
	}
}
