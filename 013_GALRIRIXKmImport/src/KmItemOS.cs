using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable()]
	public class KmItemOS: KmItem, IKmItemOS
	{
		private double m_EndCost;
		private string m_IdentifierGroupOS;
		private DateTime m_DateCreate;
		private int m_IdGroupOS;
        /// <summary>
        /// Backs ActualCount and is separate from Count in the base class.
        /// </summary>
        private int m_Count;
        private double m_Price;

        public KmItemOS() : this(string.Empty, string.Empty, 0) // величина + к пойменованию???
		{}

		public KmItemOS(string InventoryNumber, string Name) : this(InventoryNumber, Name, 0)
		{}

		public KmItemOS(string InventoryNumber, string Name, double Cost) : this(InventoryNumber, Name, Cost, 0)
		{}

		public KmItemOS(string InventoryNumber, string Name, double Cost, double EndCost) : base(InventoryNumber, Name, Cost)
		{
			m_EndCost = EndCost;

			m_IdentifierGroupOS = string.Empty;
			// Tick 0 stands for "no date" until the importer sets a value.
			m_DateCreate = new DateTime(0);
			
			// A fixed asset starts as one unit; unlike receivables, Count stays settable.
			Count = 1;
		}

		# region Методы

		#endregion

		# region Свойства
		#region IKmItemOS Members
		public double EndCost
		{
			set
			{
				m_EndCost = value;
			}
			get
			{
				return m_EndCost;
			}
		}

		public string IdentifierGroupOS
		{
			set
			{
                if (value == null)
					throw(new NullReferenceException("Названию, группы ОС, нельзя присвоить null", new System.ArgumentNullException(nameof(value))));

				m_IdentifierGroupOS = value;
			}
			get
			{
				return m_IdentifierGroupOS;
			}
		}

		public int IdGroupOS
		{
			set
			{
				m_IdGroupOS = value;
			}
			get
			{
				return m_IdGroupOS;
			}
		}

		public DateTime DateCreate
		{
			set
			{
				m_DateCreate = value;
			}
			get
			{
				return m_DateCreate;
			}
		}
		#endregion

		#region IKmItem Members

        public override typeKM TypeKM
		{
			get
			{
				return typeKM.OS;
			}
		}

		public override string CountUnit
		{
			get
			{
				return "шт.";
			}
        }
		#endregion

        /// <summary>
        /// ОС может быть оформлено несколькими объектами в 1С, например 100 столов могут быть заведены одним объектом с инвентарным номером 5678 в Комнату №5 Офиса 54. Но при этом этих столов может не быть в помещении. Поэтому пользователь вводить в объект конкурсной массы (КМ) фактическое количество ОС на момент составления плана. В этом случае лот должен быть оформлен так, что при импорте объекта 5678 в КМ, пользователем вводится количество: 35 штук 
        /// имея: Count - 100
        /// получаем: ActualCount = 35 
        /// а также остаточная стоимость для 35 объектов: PriceBalance = 35
        /// </summary>
        public int ActualCount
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

        public double ActualPrice
        {
            get
            {
                return m_Price;
            }
            set
            {
                m_Price = value;
            }
        }


        /// <summary>
        /// Shows group number and group identifier, not the asset itself.
        /// </summary>
        public override string ToString()
        {
            return string.Format("ИД.{0}\t{1}",this.IdGroupOS, this.IdentifierGroupOS);
        }
        #endregion
	}
}
