using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Заготовка, для расширения презентативной логики в подсистеме импортирования.
	/// Точнее, это маркер для общих для дополнительных интерфейсов IEconomicItem
	/// в текущей версии не используется
	/// </summary>
	public interface IEconomicItem
	{
		/// <summary>
		/// Type reports the item's runtime kind for presentation logic.
		/// </summary>
		Type Type {get;}
	}
}
