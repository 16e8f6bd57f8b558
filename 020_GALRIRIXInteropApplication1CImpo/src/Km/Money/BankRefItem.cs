/*
 * Bank record with settable string fields name, bik, legaladdress, phone, corr and code, each
 * stored as given with no checks. IBankRefItem exposes the same fields read-only.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// Summary description for BankRefItem.
	/// </summary>
	public class BankRefItem: IBankRefItem
	{
		private string _name;
		private string _bik;
		private string _legaladdress;
		private string _phone;
		private string _corr;
		private string _code;


		/// <summary>
		/// Every field stays null until it is set.
		/// </summary>
		public BankRefItem()
		{

		}

		#region Реализация IBankRefItem

		public string name
		{
			get{ return _name;}
			set{ _name = value;}
		}

		public string bik
		{
			get{ return _bik;}
			set{ _bik = value;}
		}

		public string legaladdress
		{
			get{ return _legaladdress;}
			set{ _legaladdress = value;}
		}

		public string phone
		{
			get{ return _phone;}
			set{ _phone = value;}
		}

		public string corr
		{
			get{ return _corr;}
			set{ _corr = value;}
		}

		public string code
		{
			get{ return _code;}
			set{ _code = value;}
		}

		#endregion
	}
}
