using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{
	/// <summary>
	/// Класс описывающий КМ - ОС
	/// </summary>
	public class KmItemOS : KmItem, IKmItemOS
	{
		/// <summary>
		/// конструктор КМ - ОС
		/// </summary>
		public KmItemOS() : this(string.Empty, string.Empty, 0, 0)
		{
		}
		/// <summary>
		/// конструктор КМ - ОС
		/// </summary>
		/// <param name="InventoryNumber">инвентарный номер</param>
		/// <param name="Name">имя ОС</param>
		public KmItemOS(string InventoryNumber, string Name) : this(InventoryNumber, Name, 0, 0)
		{
		}
		/// <summary>
		/// конструктор КМ - ОС
		/// </summary>
		/// <param name="InventoryNumber">инвентарный номер</param>
		/// <param name="Name">имя ОС</param>
		/// <param name="Cost">первоначальная стоимость</param>
		public KmItemOS(string InventoryNumber, string Name, double Cost) : this(InventoryNumber, Name, Cost, 0)
		{
		}
		/// <summary>
		/// конструктор КМ - ОС
		/// </summary>
		/// <param name="InventoryNumber">инвентарный номер</param>
		/// <param name="Name">имя ОС</param>
		/// <param name="Cost">первоначальная (балансовая) стоимость</param>
		/// <param name="EndCost">остаточная сумма</param>
		public KmItemOS(string InventoryNumber, string Name, double Cost, double EndCost) : base(InventoryNumber, Name, Cost)
		{
			// new DateTime(0) equals DateTime.MinValue, which the import treats as "no date".
			m_EndCost = EndCost;
			m_IdentifierGroupOS = string.Empty;
			m_DateCreate = new DateTime(0);
			// Assigned through the virtual setter, so every fixed asset starts with a count of 1.
			Count = 1;
		}
		/// <summary>
		/// остаточная сумма
		/// </summary>
		public double	EndCost
		{
			get { return m_EndCost; }
			set { m_EndCost = value; }
		}
		/// <summary>
		/// Полный идентификатор группы ОС (строковой)
		/// </summary>
		/// <exception cref="NullReferenceException">нельзя присвоить null</exception>
		public string	IdentifierGroupOS
		{
			get { return m_IdentifierGroupOS; }
			set { if( value == null ) throw new NullReferenceException("Названию, группы ОС, нельзя присвоить null", new ArgumentNullException("value")); m_IdentifierGroupOS = value; }
		}
		/// <summary>
		/// Числовой идентификатор группы ОС
		/// </summary>
		public int IdGroupOS
		{
			get { return m_IdGroupOS; }
			set { m_IdGroupOS = value; }
		}
		/// <summary>
		/// Свойство дата создания (приобретения, изготовления)
		/// </summary>
		public DateTime	DateCreate
		{
			get { return m_DateCreate; }
			set { m_DateCreate = value; }
		}
		/// <summary>
		/// Тип КМ - ОС
		/// </summary>
		public override typeKM	TypeKM { get { return typeKM.OS; } }
		/// <summary>
		/// единица измерения
		/// </summary>
		public override string	CountUnit { get { return "шт."; } }
		/// <summary>
		/// действительное количество
		/// </summary>
		public int ActualCount
		{
			get { return m_ActualCount; }
			set { m_ActualCount = value; }
		}
		/// <summary>
		/// действительная цена
		/// </summary>
		public double ActualPrice
		{
			get { return m_ActualPrice; }
			set { m_ActualPrice = value; }
		}
        /// <summary>
        /// Преобразование в объект КМ-ОС в строковое представление
        /// </summary>
        /// <returns></returns>
		public override string ToString()
		{
			// Shows the group id and the group identifier separated by a tab, e.g. "ИД.3" then the
			// identifier.
			return string.Format("ИД.{0}\t{1}", IdGroupOS, IdentifierGroupOS);
		}
		/// <summary>
		/// остаточная сумма
		/// </summary>
		private double m_EndCost;
		/// <summary>
		/// Полный идентификатор группы ОС (строковой)
		/// </summary>
		private string m_IdentifierGroupOS;
		/// <summary>
		/// Свойство дата создания (приобретения, изготовления)
		/// </summary>
		private DateTime m_DateCreate;
		/// <summary>
		/// Числовой идентификатор группы ОС
		/// </summary>
		private int m_IdGroupOS;
		/// <summary>
		/// действительное количество
		/// </summary>
		private int m_ActualCount;
		/// <summary>
		/// действительная цена
		/// </summary>
		private double m_ActualPrice;
	}
}
