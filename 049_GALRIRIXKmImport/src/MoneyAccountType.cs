using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// CASH is 0, so it is the default for a new KmItemMoney.
    /// </summary>
    public enum MoneyAccountType
    {

        /// <summary>
        /// Наличные средства
        /// </summary>
        CASH = 0,

        /// <summary>
        /// Банковские средства
        /// </summary>
        BANK = 1,

        /// <summary>
        /// Not set by any importer.
        /// </summary>
        OTHER = 2
    }// enum MoneyAccountType

}
