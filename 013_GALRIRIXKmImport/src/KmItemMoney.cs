/*
 * Money item carrying the kind of money (cash, bank or other), the currency name, the account-type
 * identifier and an optional bank account. It reports typeKM.Money regardless of its field values.
 * The cash and bank importers fill it; BankAccount stays null for cash.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable]
	public class KmItemMoney: KmItem, IKmItemMoney
	{
		private MoneyAccountType m_MoneyType;
		private string m_Valuta;
       	private string m_TypeAccount;
		private IBankAccountRefItem m_BankAccount;

		public KmItemMoney()
		{
		}

		#region IKmItem Members
		/// <summary>
		/// Fixed value; it does not depend on MoneyType.
		/// </summary>
		public override typeKM TypeKM
		{
			get
			{
				return typeKM.Money;
			}
		}
		#endregion

		#region IKmItemMoney Members
		public MoneyAccountType MoneyType
		{
			get
			{
				return m_MoneyType;
			}
			set
			{
				m_MoneyType = value;
			}
		}
		public string Valuta
		{
			set
			{
				m_Valuta = value;
			}
			get
			{
				return m_Valuta;
			}
		}

		public IBankAccountRefItem BankAccount
		{
			get
			{
				return m_BankAccount;
			}
			set
			{
				m_BankAccount = value;
			}
		}
		public string TypeAccount
		{
			get
			{
				return m_TypeAccount;

			}
			set
			{
				m_TypeAccount = value;
			}
		}
		#endregion
	}
}
