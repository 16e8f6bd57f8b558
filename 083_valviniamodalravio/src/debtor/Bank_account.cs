using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.debtor
{
	/// <summary>
	/// информация о банковских счетах должника 
	/// </summary>
	[System.Serializable()]
	public class Bank_account
	{

		/// <summary>
		/// номер банковского счета
		/// </summary>
		public string Номер_счёта;

		/// <summary>
		/// БИК банка
		/// </summary>
		public string БИК_банка;

		/// <summary>
		///  идентификатор банка в корреспондентской системе
		/// </summary>
		public string Корр_счет;
			

		/// <summary>
		/// Расчетный (0), Депозитный (1), Корреспондентский (2)
		/// </summary>
		public string Форма_счета;


		/// <summary>
		/// Тип_счета (смотри КСФ)
		/// ('0801', '0803', '40301', '40302', '40307', '40308', '40313', '40604', 
		/// '40701', '40703', '40803', '40810', '40813', '40814', '40817', '40820', 
		/// '40823', '40825', '40902', '40903', '40911')
		/// </summary>
		public int Тип_счета;


		/// <summary>
		/// официальное наименование банка в соответствии с учредительными документами 
		/// </summary>
		public string Наименование_банка;
	}
}
