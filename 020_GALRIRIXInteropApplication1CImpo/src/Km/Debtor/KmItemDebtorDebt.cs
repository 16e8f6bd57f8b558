/*
 * Debtor item that adds address, INN, debt date and an account string to the base fields. It
 * reports its type as Debtor, an empty count unit and a fixed count.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
	/// <summary>
	/// Summary description for KmItemDebtorDebt.
	/// </summary>
	public class KmItemDebtorDebt : KmItem, IKmItemDebtorDebt
	{
		private string			m_Adress;
		private string			m_INN;
		private DateTime		m_DebtDate;
		private string			m_BuhAccount;

		public KmItemDebtorDebt():base()
		{
			
		}

		#region IKmItemDebtorDebt Members

		public string Adress
		{
			get
			{
				return m_Adress;
			}
			set
			{
				m_Adress = value;
			}
		}

		public string BuhAccount
		{
			get
			{
				return m_BuhAccount;
			}
			set
			{
				m_BuhAccount = value;
			}
		}

		public string INN
		{
			get
			{
				return m_INN;
			}
			set
			{
				m_INN = value;
			}
		}

		public DateTime DebtDate
		{
			get
			{
				return m_DebtDate;
			}
			set
			{
				m_DebtDate = value;
			}
		}

		public override GALRIRIX.Interop.Application1C.Import.Km.typeKM TypeKM
		{
			get
			{
				return typeKM.Debtor;
			}
		}

		public override string CountUnit
		{
			get
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Always 1: only the getter is overridden, so any value stored through the inherited
		/// setter is ignored.
		/// </summary>
		public override double Count
		{
			// безразмерная величина
			get
			{
				return 1;
			}
		}

		#endregion
	}
}
