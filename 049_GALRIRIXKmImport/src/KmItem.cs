/*
 * Abstract base for the imported items: holds inventory number, name, count, current price, unit
 * and comment, and leaves the item kind to TypeKM in each subclass. Inventory number and name
 * refuse null through their setters, and Clone returns a shallow copy.
 */
using System;

namespace GALRIRIX.KmImport
{
    public abstract class KmItem : ICloneable, IKmItem
    {
        #region Data 

        /// <summary>
        /// Инвентарный номер
        /// </summary>
        private string m_InventoryNumber;
        /// <summary>
        /// Наименование
        /// </summary>
        private string m_Name;
        /// <summary>
        /// Количество
        /// </summary>
        private double m_Count;
        /// <summary>
        /// Текущая цена
        /// </summary>
        private double m_PriceBalance;
        private string m_CountUnit;
        private string m_Comment;

        #endregion Data

        #region Methods

        /// <summary>
        /// Constructors write the fields directly, so the null checks in the setters do not apply
        /// here; the default chain gives empty strings and price 0.
        /// </summary>
        public KmItem() : this(string.Empty, string.Empty) { }
        public KmItem(string InventoryNumber, string Name) : this(InventoryNumber, Name, 0) { }
        public KmItem(string InventoryNumber, string Name, double Cost){
            m_InventoryNumber = InventoryNumber;
            m_Name = Name;
            m_PriceBalance = Cost;
        }

        /// <summary>
        /// Инвентарный номер объекта конкурсной массы
        /// </summary>
        public string InventoryNumber
        {
            get{ return this.m_InventoryNumber; }
            set {
            
                // Null is rejected with NullReferenceException; an empty string is accepted.
                if (value == null)
                    throw new NullReferenceException("Идентификатору, объекта конкурсной массы, нельзя присвоить null");
                
                m_InventoryNumber = value; 
            }
            
        } // InventoryNumber

        /// <summary>
        /// Наименование объекта конкурсной массы
        /// </summary>
        public string Name
        {
            get { return this.m_Name; }
            set {
                
                // Same null rule as InventoryNumber, with an ArgumentNullException as inner
                // exception.
                if (value == null)
                    throw new NullReferenceException("Названию, объекта конкурсной массы, нельзя присвоить null", new ArgumentNullException("value"));

                m_Name = value; 
            }

        } // Name

        /// <summary>
        /// Текущая цена (Результат последней дооценки) 
        /// </summary>
        public double PriceBalance
        {

            // Importers accumulate into this with +=, starting from the 0 set by the constructor.
            get { return this.m_PriceBalance; }
            set { this.m_PriceBalance = value; }

        }// PriceBalance     

        /// <summary>
        /// Показатель "количества" (не определен для всех типов, объектов классификации)
        /// </summary>
        public virtual double Count {
            // Subclasses that override only the getter keep this setter, which then writes m_Count
            // that their getter ignores.
            get
            {
                return m_Count;
            }
            set
            {
                m_Count = value;
            }
        }// Count

        public object Clone() {
            // Shallow copy: reference fields, such as a money item's BankAccount, are shared with
            // the original.
            return this.MemberwiseClone();
        }


        /// <summary>
        /// Virtual so subclasses can fix the unit; the setter still writes m_CountUnit.
        /// </summary>
        public virtual string CountUnit
        {
            get { return this.m_CountUnit; }
            set { this.m_CountUnit = value; }
        }// CountUnit

        /// <summary>
        /// Краткий комментарий к объекту
        /// </summary>
        public string Comment
        {
            get { return this.m_Comment; }
            set { this.m_Comment = value; }
        }// Comment

        public abstract typeKM TypeKM { get; }

        #endregion

    }

}
