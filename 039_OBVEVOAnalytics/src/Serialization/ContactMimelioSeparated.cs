/*
 * Carries a flattened contact record as string auto-properties, with no attributes or logic, so
 * any name-based mapping relies on these exact lowercase names.
 */
namespace OBVEVO.Analytics.Serialization {
	public class ContactMimelioSeparated {
		public string ogrn{ set; get; }
		public string type{ set; get; }
		public string title{ set; get; }
		public string stitle{ set; get; }
		public string reg_num{ set; get; }
		public string inn{ set; get; }
		public string address{ set; get; }
		public string addressf{ set; get; }
		public string phone{ set; get; }
		public string email{ set; get; }
		public string kpp{ set; get; }
		public string fio{ set; get; }
		public string city{ set; get; }
		public string region{ set; get; }
		public string date_reg{ set; get; }
		/// <summary>
		/// Here okved is a single string, whereas ContactFull holds it as a list; the coordinates
		/// and liquidation fields below are strings too.
		/// </summary>
		public string okved{ set; get; }
		public string okopf{ set; get; }
		public string status{ set; get; }
		public string liquidated{ set; get; }
		public string liquidation_date{ set; get; }
		public string longitude{ set; get; }
		public string latitude{ set; get; }
		public string region_code_fias{ set; get; }
		public string selected_name{ set; get; }
	}
}
