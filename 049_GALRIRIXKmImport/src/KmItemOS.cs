using System;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for KmItemOS.
    /// </summary>
    public class KmItemOS : KmItem, IKmItemOS
    {
        #region Data 

        /// <summary>
        /// Holds first cost minus the credit of account 02, set when account 01 is found.
        /// </summary>
        private double m_EndCost;
        private string m_IdentifierGroupOS;
        private DateTime m_DateCreate;
        private int m_IdGroupOS;
        private int m_ActualCount;
        private double m_Actualprice;

        #endregion Data

        #region Methods

        /// <summary>
        /// Count starts at 1, since one record usually stands for one asset.
        /// </summary>
        public KmItemOS() : this(string.Empty, string.Empty, 0){}
        public KmItemOS(string InventoryNumber, string Name) : this(InventoryNumber, Name, 0){}
        public KmItemOS(string InventoryNumber, string Name, double Cost) : this(InventoryNumber, Name, Cost, 0) { } 
        public KmItemOS(string InventoryNumber, string Name, double Cost, double EndCost) : base(InventoryNumber, Name, Cost)
        {
            m_EndCost = EndCost;

            m_IdentifierGroupOS = string.Empty;
            // Ticks 0 (0001-01-01) means the date is not set until the importer fills it.
            m_DateCreate = new DateTime(0);
            this.Count = 1;
        }
        /// <summary>
        /// Текущая амортизация (амортизация за все время эксплуатации, меняется
        /// при проведении регламентной операции "Начисление амортизации".
        /// </summary>
        public double EndCost {
            get { return this.m_EndCost; }
            set { this.m_EndCost = value; }
        }//EndCost 


        /// <summary>
        /// Идентификатор группы (например от какой амортизационной группы произошла амортизация)
        /// </summary>
        public string IdentifierGroupOS {
            get { return m_IdentifierGroupOS; }
            // Null is refused so that ToString always has a group identifier to print.
            set { 
           
                if(value == null)
                    throw new NullReferenceException("Названию, группы ОС, нельзя присвоить null", new ArgumentNullException("value"));
                
                m_IdentifierGroupOS = value; 
            }
        }

        /// <summary>
        /// Enum number of the group taken from 1C; the EnumGroupOS values 1–5 can be matched
        /// against it.
        /// </summary>
        public int IdGroupOS {
            get { return this.m_IdGroupOS; }
            set { this.m_IdGroupOS = value; }
        } //IdGroupOS

        public DateTime DateCreate {
            get { return this.m_DateCreate; }
            set { this.m_DateCreate = value; }
        }//DateCreate

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.OS;
            }

        }// TypeKM

        /// <summary>
        /// Единица измерения количества для объекта конкурсной массы
        /// </summary>
        public override string CountUnit
        {
            get
            {
                return "шт.";
            }
            
        } // CountUnit

        /// <summary>
        /// Фактическое количество, объекта конкурсной массы (4 ОСа попали в одну регистрационную запись)
        /// </summary>
        public int ActualCount
        {
            // Not filled by the importer, so it stays 0 and does not follow Count.
            get { return this.m_ActualCount; }
            set { this.m_ActualCount = value; }

        }// ActualCount
        /// <summary>
        /// Фактическая цена (не всегда необходимо указывать)
        /// </summary>
        public double ActualPrice
        {
            get { return this.m_Actualprice; }
            set { this.m_Actualprice = value; }

        }// ActualPrice

        #endregion Methods

        #region Override methods

        /// <summary>
        /// Shows only the group number and identifier separated by a tab, not the item's name.
        /// </summary>
        public override string ToString()
        {
            return String.Format("ИД.{0}\t{1}",
                                IdGroupOS,
                                IdentifierGroupOS);
        }

        #endregion Override methods
    }

}
