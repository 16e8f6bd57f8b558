/*
 * Declares where exposure data comes from. One interface enumerates digests of all KM objects of a
 * procedure or fetches a single object by ID. An extended interface adds fetching a batch by a
 * list of IDs and preparing an upload document for an object from a file name. A tab contract
 * loads and saves exposure tab data for a KM object.
 */
using gartaro.valvinia.amap;

namespace gartaro.datamart
{

	public interface IИсточник_имущества_в_LORDATEC_для_экспозиции
	{
		System.Collections.Generic.IEnumerator<ОбъектКМ_для_экспозиции_digest> Читать_все_объекты_КМ(Процедура_над_должником процедура);
		ОбъектКМ_для_экспозиции Получить_объект_КМ(Процедура_над_должником процедура, string ID_Object);

	}
	public interface IИсточник_имущества_в_LORDATEC_для_экспозиции2: IИсточник_имущества_в_LORDATEC_для_экспозиции
	{
		System.Collections.Generic.List<ОбъектКМ_для_экспозиции> Получить_объекты_КМ(Процедура_над_должником процедура, System.Collections.Generic.IList<string> ID_Objects);
		Документ_для_экспозиции_на_загрузку Подготовить_документ_для_загрузки(Процедура_над_должником процедура, string ID_Object, string filename);
	}
	public interface IВкладка_экспозиция_объекта_КМ
	{
		void DataLoad(Данные_вкладки_экспозиция_объекта_КМ e);
		void DataSave(Данные_вкладки_экспозиция_объекта_КМ e);
	}
}
