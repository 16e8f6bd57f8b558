/*
 * Carries the enum item that an import has just added to handlers of the AppendEnumItem event,
 * exposing it through one read-only property.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
	public delegate void AppendEnumItem(object sender, AppendEnumItemArgs args);


	/// <summary>
	/// Summary description for AppendEnumItemArgs.
	/// </summary>
	public class AppendEnumItemArgs: EventArgs
	{
		private IEnumItem _EnumItem;

		public AppendEnumItemArgs(IEnumItem AppendEnumItem)
		{
			_EnumItem = AppendEnumItem;
		}

		public IEnumItem AppendEnumItem
		{
			get
			{
				return _EnumItem;
			}
		}
	}
}
