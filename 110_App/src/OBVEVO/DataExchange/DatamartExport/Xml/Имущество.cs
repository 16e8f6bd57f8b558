/*
 * Plain data holder for the datamart XML export, where Стоимость is a nested object and the other
 * properties are scalars.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
	public class Имущество
	{
		public long Номер { get; set; }
		public string Наименование { get; set; }
		public Стоимость Стоимость { get; set; }
		public string Третье_лицо { get; set; }
		public string Доп_информация { get; set; }
	}
}
