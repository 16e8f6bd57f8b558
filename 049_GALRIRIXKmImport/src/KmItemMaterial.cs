namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Stock item carrying both a current price and a first price, plus a full unit name.
    /// </summary>
    public class KmItemMaterial : KmItem, IKmItemMaterial
    {
        #region Data

        private string m_FullUnitName;
        /// <summary>
        /// The importer does not fill this value, so it stays 0 unless set elsewhere.
        /// </summary>
        private double m_PricePermanent;

        #endregion

        #region Methods

        public KmItemMaterial(){ }

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.Material;
            }

        } // TypeKM

        /// <summary>
        /// Полное наименование единицы измерения количества.
        /// </summary>
        public string FullUnitName
        {
            get
            {
                return this.m_FullUnitName;
            }
            set
            {
                this.m_FullUnitName = value;
            }

        }// FullUnitName

        /// <summary>
        /// Первоначальная цена (Текущая цена = PriceBalance)
        /// </summary>
        public double PricePermanent
        {
            get
            {
                return this.m_PricePermanent;
            }
            set
            {
                this.m_PricePermanent = value;
            }

        }// PricePermanent

        #endregion
    }

}
