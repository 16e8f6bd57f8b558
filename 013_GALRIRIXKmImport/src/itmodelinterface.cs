using System;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Kind of inventory item; each KmItem subclass returns one fixed value.
    /// </summary>
    public enum typeKM 
	{
		None, // Неизвестный тип объекте конкурсной массы.
		OS, // Объект объекте конкурсной массы как основные средства.
		Material, // Объект объекте конкурсной массы как материал.
		Money, // Объект объекте конкурсной массы как денежные средства.
		DebtorDepts, // Объект объекте конкурсной массы как дебиторская задолжность.
		WorkInProcess,  // Объект объекте конкурсной массы как незавершенное строительство.
        NDS
    };

    /// <summary>
    /// Explicit numbers starting at 1, so a zero value matches no group.
    /// </summary>
    public enum EnumGroupOS
    {
        Building = 1,
        Construction = 2,
        ControlMeans = 3,
        MachineryAndEquipment = 4,
        Cars = 5
    }

	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable()]
	public abstract class KmItem: IKmItem
	{
        #region Поля

		private string m_InventoryNumber;
        private string m_Name;
		private double m_PriceBalance;
        private double m_Count;

        #endregion

        #region Конструкторы

		/// <summary>
		/// Empty strings rather than null, so the null-rejecting setters hold from construction on.
		/// </summary>
		public KmItem() : this(string.Empty, string.Empty, 0) { }

		public KmItem(string InventoryNumber, string Name) : this(InventoryNumber, Name, 0) { }

		public KmItem(string InventoryNumber, string Name, double Cost)
        {
            m_InventoryNumber = InventoryNumber;
            m_Name            = Name;
            m_PriceBalance    = Cost;
        }
		#endregion

        #region Методы



        #endregion

        #region Свойства

        #region IKmItem Members
        public string InventoryNumber
        {
            set
            {
                // Null is refused here; importers assign string.Empty where there is no number.
                if (value == null)
                    throw(new NullReferenceException("Идентификатору, объекта конкурсной массы, нельзя присвоить null"));

                m_InventoryNumber = value;
            }
            get
            {
                return m_InventoryNumber;
            }
        }

        public string Name
        {
            set
            {
                if (value == null)
                    throw(new NullReferenceException("Названию, объекта конкурсной массы, нельзя присвоить null", new System.ArgumentNullException(nameof(value))));

                m_Name = value;
            }
            get
            {
                return m_Name;
            }
        }

        public double PriceBalance
        {
            set
            {
                m_PriceBalance = value;
            }
            get
            {
                return m_PriceBalance;
            }
        }

        /// <summary>
        /// Virtual: several kinds override it with a fixed value, and their setter then has no
        /// effect on what is read.
        /// </summary>
        public virtual double Count
        {
            get
            {
                return m_Count;
            }
            set
            {
                m_Count = value;
            }
        }

        /// <summary>
        /// Shallow copy: reference members such as a bank account are shared with the clone.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        public virtual string CountUnit
        {
            set;
            get;
        }

        public string Comment
        {
            get;
            set;
        }
        #endregion

        #endregion

		#region IKmItem Members
		public abstract typeKM TypeKM { get; }
		#endregion
	}

	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable]
	public class KmItemDebtorDebt : KmItem, IKmItemDebtorDebt
	{
		private string m_Adress;
		private string m_INN;
		private DateTime m_DebtDate;
		private string debAccount;

		public KmItemDebtorDebt()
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
				return debAccount;
			}
			set
			{
				debAccount = value;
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
		#endregion

		#region IKmItem Members
		public override typeKM TypeKM
		{
			get
			{
				return typeKM.DebtorDepts;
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
		/// A receivable always counts as one unit, whatever was assigned.
		/// </summary>
		public override double Count
		{
			get
			{
				return 1;
			}
		}
		#endregion
	}

	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable]
	public class KmItemMaterial: KmItem, IKmItemMaterial
	{
		private string m_FullUnitName;
		private double m_PricePermanent;

		public KmItemMaterial() : base()
		{  }

		#region IKmItem Members
		public override typeKM TypeKM
		{
			get
			{
				return typeKM.Material;
			}
		}
		#endregion

		#region IKmItemMaterial Members
		public string FullUnitName
		{
			set
			{
				m_FullUnitName = value;
			}
			get
			{
				return m_FullUnitName;
			}
		}

		public double PricePermanent
		{
			get
			{
				return m_PricePermanent;
			}
			set
			{
				m_PricePermanent = value;
			}
		}

		#endregion
    }

    /// <summary>
    /// Wrapper for working with borrower debts.
    /// </summary>
    public interface IKmItemDebtorDebt: IKmItem
    {
        string Adress { get; }
        string INN { get; }
        DateTime DebtDate { get; }
    }

    public interface IKmItem: ICloneable
    {
        string InventoryNumber { get; }
        string Name { get; }
        double Count { get; }
        double PriceBalance { get; }
        typeKM TypeKM { get; }
        string CountUnit { get; }
        string Comment { get; }
    }

    /// <summary>
    /// Wrapper for working with materiale.
    /// </summary>
    public interface IKmItemMaterial: IKmItem
    {
        string FullUnitName { get; }
    }

    /// <summary>
    /// Cash importers set CASH and bank importers set BANK; OTHER is not set by any importer shown.
    /// </summary>
    public enum MoneyAccountType
    {
        CASH,
        BANK,
        OTHER
    }

    public interface IBankAccountRefItem
    {
        string name { get; }
        string code { get; }
        string Account { get; }
        IBankRefItem Bank { get; }
    }

    public interface IBankRefItem
    {
        string name { get; }
        string code { get; }
        string bik { get; }
        string legaladdress { get; }
        string phone { get; }
        string corr { get; }
    }

    /// <summary>
    /// Wrapper for working with money.
    /// </summary>
    public interface IKmItemMoney
    {
        MoneyAccountType MoneyType { get; }
        string Valuta { get; }
        IBankAccountRefItem BankAccount { get; }
        string TypeAccount { get; }
    }

    /// <summary>
    /// Wrapper for working with fixed assets.
    /// </summary>
    public interface IKmItemOS: IKmItem
    {
        string IdentifierGroupOS { get; }

        /// <summary>
        /// Идентификатор группы ОС.
        /// </summary>
        int IdGroupOS { get; }
        /// <summary>
        /// Residual value: original cost on account 01 less accumulated depreciation on account 02.
        /// </summary>
        double EndCost { get; }

        /// <summary>
        /// Дата создания ОС.
        /// </summary>
        DateTime DateCreate { get; }

        /// <summary>
        /// ОС может быть оформлено несколькими объектами в 1С, например 100 столов могут быть заведены одним объектом с инвентарным номером 5678 в Комнату №5 Офиса 54. 
        /// Но при этом этих столов может не быть в помещении. Поэтому пользователь вводить в объект конкурсной массы (КМ) фактическое количество ОС на момент составления плана. 
        /// В этом случае лот должен быть оформлен так, что при импорте объекта 5678 в КМ, пользователем вводится количество: 35 штук 
        /// имея: 
        /// Count - 100
        /// получаем: 
        /// ActualCount = 35 
        /// а также остаточная стоимость для 35 объектов:
        /// PriceBalance = 35
        /// </summary>
        int ActualCount { get; }

        /// <summary>
        /// Цена объекта основных средств.
        /// </summary>
        double ActualPrice { get; }
    }
}
