using System;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// параметры передоваемые из события AppendItemKm
	/// </summary>
	public class AppendItemKmArgs : System.EventArgs
	{
		/// <summary>
		/// Holds the copy made by OnAppendKmItem via Clone, not the entry stored in the list.
		/// </summary>
		private IKmItem _item;
        /// <summary>
        /// В качестве параметра передает КМ
        /// </summary>
        /// <param name="Item"></param>
		public AppendItemKmArgs( IKmItem Item )
		{
			_item = Item;
		}
        /// <summary>
        /// Получение объекта КМ
        /// </summary>
		public IKmItem KmItem { get { return _item; } }
	}
}
