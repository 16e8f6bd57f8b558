/*
 * Abstract base for imported items, with plain get/set storage for inventory number, name, count,
 * balance, count unit and comment. TypeKM is left to each subclass, and Count and CountUnit are
 * virtual so a subclass can replace them, as the debtor item does.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// toped level object for material items, money and os from 1C 
	/// </summary>
	public abstract class KmItem: IKmItem
	{
		private string m_inventoryNumber;
		private string m_name;
		private double m_count;
		private double m_BalancePrice;
		private string m_comment;
		private string m_countUnit;

		public KmItem()
		{
		}

		#region Проксис для классов наследников

		#region Реализация IKmItem

		public virtual double Count
		{
			get
			{
				return m_count;
			}
			set
			{
				m_count = value;
			}
		}

		public string InventoryNumber
		{
			get
			{
				return m_inventoryNumber;
			}
			set
			{
				m_inventoryNumber = value;
			}
		}

		public string Name
		{
			get
			{
				return m_name;
			}
			set
			{
				m_name = value;
			}
		}

		/// <summary>
		/// Import code accumulates into this with +=, so it relies on starting at 0 for each new
		/// item.
		/// </summary>
		public double PriceBalance
		{
			get
			{
				return m_BalancePrice;
			}
			set
			{
				m_BalancePrice = value;
			}
		}

		/// <summary>
		/// Each subclass returns its own fixed kind here.
		/// </summary>
		public abstract GALRIRIX.Interop.Application1C.Import.Km.typeKM TypeKM
		{
			get;
		}

		public virtual string CountUnit
		{
			get
			{
				return m_countUnit;
			}
			set
			{
				m_countUnit = value;
			}
		}

		public string Comment
		{
			get
			{
				return m_comment;
			}
			set
			{
				m_comment = value;
			}
		}

		public virtual object Clone()
		{
			return null;
		}

		#endregion
		#endregion
	}
}
