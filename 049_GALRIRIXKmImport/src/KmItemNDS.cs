namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for KmItemNDS.
    /// </summary>
    public class KmItemNDS : KmItem
    {
        #region Methods

        public KmItemNDS() : base() { }

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.NDS;
            }

        } // TypeKM

        /// <summary>
        /// Always 0 and always in roubles, since VAT is held as a sum only.
        /// </summary>
        public override double Count
        {
            get { return 0; }

        } // Count

        public override string CountUnit
        {
            get { return "рубль"; }
        } // CountUnit
        #endregion
    }

}
