namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
	/// <summary>
	/// описание объекта Kм. Объектов Материалы.
	/// </summary>
	public interface IKmItemMaterial: IKmItem
	{
		/// <summary>
		/// Full unit name, next to the short one in CountUnit.
		/// </summary>
		string FullUnitName{get;}
	}
}
