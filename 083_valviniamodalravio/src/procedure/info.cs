using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.procedure
{
	/// <summary>
	/// информация о процедуре как средства регламентирующего действия АУ в текущей процедуре
	/// </summary>
	[System.Serializable()]
	public class info : Процедура
	{
		/// <summary>
		/// Номер дела о несостоятельности (банкротстве)
		/// </summary>
		public string номер_дела;

		/// <summary>
		/// Дата введения процедуры банкротства
		/// </summary>
		public string дата_введения_процедуры;

		/// <summary>
		/// Основание процедуры (статья 213.4 прил. к ФЗ РФ "О несостоятельности..." №127)
		/// </summary>
		public string основание_процедуры;

		/// <summary>
		/// Наименование суда
		/// </summary>
		public string наименование_суда;
	}
}
