/*
 * Holds one organisation's full record as plain public fields, with no logic of its own;
 * QueryContact pairs it with an id. Nearly every value is a string, including dates and the yearly
 * money figures, so callers must parse numbers and dates themselves.
 */
namespace OBVEVO.Analytics.Serialization {
	public class ContactFull {
		public string ogrn;
		public string inn;
		public string okpo;
		public string kpp;
		public string stitle;
		public string title;
		public string stitle2;
		public string fio;
		public string head_inn;
		public string date_reg;
		public string address;
		public string addressf;
		public string phone;
		public string fax;
		public string www;
		public string email;
		public string okato;
		/// <summary>
		/// This is a non-generic IList, so the element type is not fixed here and readers must cast
		/// each item; liqul further down works the same way.
		/// </summary>
		public System.Collections.IList okved;
		/// <summary>
		/// The money, active and profit series run from 2006 to 2012, seven fields each. Credit,
		/// debet, stock, main_funds and active_total start at 2008, five fields each. Code that
		/// walks the years must keep to these different ranges.
		/// </summary>
		public string money2006;
		public string money2007;
		public string money2008;
		public string money2009;
		public string money2010;
		public string money2011;
		public string money2012;
		public string active2006;
		public string active2007;
		public string active2008;
		public string active2009;
		public string active2010;
		public string active2011;
		public string active2012;
		public string profit2006;
		public string profit2007;
		public string profit2008;
		public string profit2009;
		public string profit2010;
		public string profit2011;
		public string profit2012;
		public string credit2008;
		public string credit2009;
		public string credit2010;
		public string credit2011;
		public string credit2012;
		public string debet2008;
		public string debet2009;
		public string debet2010;
		public string debet2011;
		public string debet2012;
		public string stock2008;
		public string stock2009;
		public string stock2010;
		public string stock2011;
		public string stock2012;
		public string main_funds2008;
		public string main_funds2009;
		public string main_funds2010;
		public string main_funds2011;
		public string main_funds2012;
		public string active_total2008;
		public string active_total2009;
		public string active_total2010;
		public string active_total2011;
		public string active_total2012;
		public string okfs;
		public string okopf;
		public string okogu;
		public string post;
		public string region;
		public string branch;
		public System.Collections.IList liqul;
		public string id;
		public string bank_name;
		public string bank_bik;
		public string bank_korrschet;
		public string ifns_code;
		public string court_code;
	}
}
