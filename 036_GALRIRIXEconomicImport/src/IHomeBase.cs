using OBVEVO.Common.CS.BLL;
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// The home combines the item storage, custom fields and custom field creation.
	/// </summary>
	public interface IHomeBase : IHome, ICustomFields, ICustomFieldsManipulation
	{
		/// <summary>
		/// The non-generic list holds the economic items.
		/// </summary>
		System.Collections.IList EconomicItems {get;}
		/// <summary>
		/// AddedItems is a separate list from EconomicItems.
		/// </summary>
		System.Collections.IList AddedItems {get;}
		/// <summary>
		/// Возвращает первый экземпляр объекта, найденный в рамках системы, значения какого либо из полей которого совпадает с соответствующим значением переднного объекта.
		/// Используеться для обнаружения конфликтов при регистрации новых объектов нафундаментом и связаных с ними методов
		/// </summary>
		/// <param name="em">Экземпляр объекта который надо найти в системе</param>
		/// <returns></returns>
		IEconomicItem FindDuplicate(IEconomicItem em);

		/// <summary>
		/// Called with a single row of the preview.
		/// </summary>
		void PreviewRow(PreviewRowBase row);
		
		/// <summary>
		/// Changes the fields of an existing item.
		/// </summary>
		void ChangeFields(IEconomicItem item);
	}
}
