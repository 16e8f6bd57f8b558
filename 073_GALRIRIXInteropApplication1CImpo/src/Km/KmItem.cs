using System;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// класс реализует базовые свойства и методы КМ
	/// </summary>
	public abstract class KmItem : IKmItem
	{
		/// <summary>
		/// имя, заголовок БД
		/// </summary>
		private string m_name;
		/// <summary>
		/// идентификационный номер
		/// </summary>
		private string m_inventory_number;
		/// <summary>
		/// баланс
		/// </summary>
		private double m_price_balance;
		/// <summary>
		/// количество
		/// </summary>
		private double m_count;
		/// <summary>
		/// единица измерения количества
		/// </summary>
		private string	m_CountUnit;
		/// <summary>
		/// комментарий
		/// </summary>
		private string	m_comment;
		/// <summary>
		/// Конструктор объекта КМ
		/// </summary>
		public KmItem():this(string.Empty, string.Empty, 0)
		{
		}
		/// <summary>
		/// Конструктор объекта КМ
		/// </summary>
		/// <param name="InventoryNumber">идентификация</param>
		/// <param name="Name">название КМ</param>
		public KmItem( string InventoryNumber, string Name ):this(InventoryNumber, Name, 0)
		{
		}
		/// <summary>
		/// Конструктор объекта КМ
		/// </summary>
		/// <param name="InventoryNumber">идентификация</param>
		/// <param name="Name">название КМ</param>
		/// <param name="Cost">стоимость баланса</param>
		public KmItem( string InventoryNumber, string Name, double Cost )
		{
			// The constructor accepts null values. Only the property setters reject null.
			m_inventory_number = InventoryNumber;
			m_name = Name;
			m_price_balance	 = Cost;
		}
		/// <summary>
		/// свойство идентификационный номер
		/// </summary>
		/// <exception cref="NullReferenceException"></exception>
		public string	InventoryNumber
		{
			get { return m_inventory_number; }
			// Throws NullReferenceException rather than an argument exception when given null.
			set { if( value == null ) throw new NullReferenceException("Идентификатору, объекта конкурсной массы, нельзя присвоить null"); m_inventory_number = value; }
		}
		/// <summary>
		/// свойство - имя КМ
		/// </summary>
		/// <exception cref="NullReferenceException"></exception>
		public string	Name
		{
			get { return m_name; }
			set { if( value == null ) throw new NullReferenceException("Названию, объекта конкурсной массы, нельзя присвоить null", new ArgumentNullException("value"));m_name = value; }
		}
		/// <summary>
		/// свойство - баланс КМ
		/// </summary>
		public double	PriceBalance 
		{
			get { return m_price_balance; }
			set { m_price_balance = value; }
		}
		/// <summary>
		/// свойство - количество ма балансе
		/// </summary>
		public virtual double	Count
		{
			// Defaults to 0 in the base class. Derived items either override the value or assign
			// it in their constructor.
			get { return m_count; }
			set { m_count = value; }
		}
		/// <summary>
		/// клонирует объект
		/// </summary>
		/// <returns></returns>
		public object Clone()
		{ 
			///сильно поверхностная копия
			return MemberwiseClone(); 
		}
        /// <summary>
        /// Получить типа объекта
        /// </summary>
		public abstract typeKM TypeKM { get; }
        /// <summary>
        /// Получить еденицу измерения
        /// </summary>
		public virtual string	CountUnit
		{
			// Null unless a derived class overrides it or a value is assigned.
			get { return m_CountUnit; }
			set { m_CountUnit = value; }
		}
        /// <summary>
        /// комментарий к КМ
        /// </summary>
        public string	Comment
        {
            get { return m_comment;  }
            set { m_comment = value; }
        }
	}
}
