using GALRIRIX.KmImport;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Unfinished construction item: always 1 piece, whatever the base Count holds.
    /// </summary>
    public class KmItemWorkInProc : KmItem
    {
        #region Methods

        public KmItemWorkInProc() : base() { }

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.WorkInProcess;
            }

        } // TypeKM

        /// <summary>
        /// Кол-во по умолчанию равно 1
        /// </summary>
        public override double Count
        {
            get
            {

                return 1;

            }
        }// Count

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

        #endregion
    }

}
