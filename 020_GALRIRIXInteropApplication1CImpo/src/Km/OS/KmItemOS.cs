/*
 * OS item that adds a group identifier and number, end cost, creation date, actual count and price
 * to the base fields, plus a Staff string that is not part of the interface. The OS import fills
 * only name, code, balance, Staff and group number, so the other fields keep their defaults.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{
	/// <summary>
	/// Сводка Имеющихся на конец периода групп ОС(деление основных средств по группам)
	/// </summary>
	internal class KmItemOS: KmItem, IKmItemOS
	{
		private string m_identifierGroupOS;
		private int m_idGroupOS;
		private double m_EndCost;

		private DateTime m_dateCreate;

		private string m_staff;

		private int m_actualCount;
		private double m_actualPrice;

		public KmItemOS():base()
		{
		}

		

		#region IKmItemOS Members


		public string IdentifierGroupOS
		{
			get
			{
				return m_identifierGroupOS;
			}
			set
			{
				m_identifierGroupOS = value;
			}
		}

		public int IdGroupOS
		{
			get
			{
				return m_idGroupOS;
			}
			set
			{
				m_idGroupOS = value;
			}
		}

		public double EndCost
		{
			get
			{
				return m_EndCost;
			}
			set
			{
				m_EndCost = value;
			}
		}

		public DateTime DateCreate
		{
			get
			{
				return m_dateCreate;
			}
			set
			{
				m_dateCreate = value;
			}
		}

		public int ActualCount
		{
			get
			{
				return m_actualCount;
			}
			set
			{
				m_actualCount = value;
			}
		}

		public double ActualPrice
		{
			get
			{
				return m_actualPrice;
			}
			set
			{
				m_actualPrice = value;
			}
		}

		#endregion

		/// <summary>
		/// Set from the subconto value when the subconto type matches the staff constant, and left
		/// null otherwise.
		/// </summary>
		public string Staff
		{
			get
			{
				return m_staff;
			}
			set
			{
				m_staff = value;
			}
		}
	}
}
