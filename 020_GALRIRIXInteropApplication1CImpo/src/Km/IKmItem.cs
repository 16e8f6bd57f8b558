using System;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// Raised once for each item added to the list.
	/// </summary>
	public delegate void AppendItemKm(object sender, AppendItemKmArgs e);
	/// <summary>
	/// описание типа в котором передается информация о материалах и т.д
	/// </summary>
	public interface IKmItem: ICloneable
	{
		/// <summary>
		/// Items are read-only to consumers; the concrete classes add setters.
		/// </summary>
		string InventoryNumber {get;}
		string Name {get;}
		double Count {get;}
		double PriceBalance {get;}
		typeKM TypeKM{get;}
		string CountUnit{get;}
		string Comment{get;}
	}

	public delegate void ImportKm(object sender, EventArgs e);

	/// <summary>
	/// Values are explicit so stored numbers keep their meaning.
	/// </summary>
	public enum typeKM
	{
		None = 0,
		OS = 1,
		Material = 2,
		Money = 3,
		Debtor = 4,
		WorkInProcess = 5,
		NDS = 6
	}
}
