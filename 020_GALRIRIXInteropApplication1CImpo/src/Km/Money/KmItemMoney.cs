/*
 * Money item that adds an account type, a currency string, an optional bank account and an
 * account-type string to the base fields, with its type fixed as Money.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// Summary description for KmItemMoney.
	/// </summary>
	internal class KmItemMoney: KmItem, IKmItemMoney
	{
		/// <summary>
		/// Holds CASH, the enum's first member, until it is set.
		/// </summary>
		private MoneyAccountType _MoneyType;
		private string _Valuta;
		private string _TypeAccount;
		private IBankAccountRefItem _bank;

		public KmItemMoney():base()
		{

		}

		#region IKmItemMoney Members

		public override typeKM TypeKM
		{
			get{ return typeKM.Money;}
		}

		public MoneyAccountType MoneyType
		{
			get
			{
				return _MoneyType;
			}
			set
			{
				_MoneyType = value;
			}
		}

		public string Valuta
		{
			get
			{
				return _Valuta;
			}
			set
			{
				_Valuta = value;
			}
		}


		/// <summary>
		/// Null for cash items, because the cash import sets it that way.
		/// </summary>
		public IBankAccountRefItem BankAccount 
		{
			get{ return _bank;}
			set{ _bank = value;}
		}


		public string TypeAccount
		{
			get
			{
				return _TypeAccount;
			}
			set
			{
				_TypeAccount = value;
			}
		}

		#endregion

	}
}
