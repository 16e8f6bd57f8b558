/*
 * Holds one bank account read from the 1C directory: its name, code, account number and owning
 * bank.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// класс описывает объект справочника
	/// </summary>
	#region Класс BankAccount
	internal class BankAccountRefItem : IBankAccountRefItem
	{
		
		public BankAccountRefItem()
		{
		}
		
		#region Атрибуты

		private string _name;
		private string _BankAccount;
		private string _code;
		/// <summary>
		/// Set by BankMoneyImportFrom1C from the account's bank attribute.
		/// </summary>
		private IBankRefItem _Bank;
		public string name
		{
			get { return _name;}
			set { _name = value;}
		}

		public string code
		{
			get { return _code;}
			set { _code = value;}
		}
		public string Account
		{
			get { return _BankAccount; }
			set { _BankAccount = value; }
		}
		public IBankRefItem Bank
		{
			get { return _Bank; }
			set { _Bank = value; }
		}
		#endregion
	}
    # endregion
}
