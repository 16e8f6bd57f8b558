/*
 * Fetches arbitration court records from a directory service at base_url itself, selecting the
 * operation with an action parameter. Each request asks only for courts whose Revision is greater
 * than a given number, in portions of a chosen size.
 */
using System;
using System.Web.Script.Serialization;

namespace gartaro.valvinia.rras //Справочник судов
{
	public class Арбитражный_суд
	{
		public string Name; //Полное_наименование_суда
		public string ShortName;

		public string Address;//Физический_почтовый_стрит_адрес_суда
		public string NumberPrefix;

		public Int32 Revision;

		public string INN;
		public string OGRN;
		public string KPP;
		public string HeadFIO;

		public string post_index;
		public string region;
		public string city;
		public string a_address;
	}
	
	public class Client : RestClient, IClient
	{
		protected override String ServiceName() { return "Справочник судов"; }

		public Client(String base_url=null):base(base_url) { }

		public Арбитражный_суд[] Загрузить_изменения_арбитражных_судов(int RevisionGreaterThan = 0, int PortionSize = 200)
		{
			// By default it asks for changes after revision 0 in portions of 200. Both numbers go
			// into the query unchanged, and the reply is read as a bare array.
			string url = String.Format("{0}?action=courts.get-changed&revision-greater-than={1}&portion-size={2}", base_url, RevisionGreaterThan, PortionSize);

			return HttpGet_DeserializeOkResponse<Арбитражный_суд[]>(url);
		}
	}
}
