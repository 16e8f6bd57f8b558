/*
 * Output type names for the Massa import: the general Massa name and one for each kind, covering
 * object, cash, NDS and debtors' debt.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.Xls;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class OutType : OutTypeBase
    {
        public const string Massa = "Massa";
        public const string MassaObject = "MassaObject";
        public const string MassaCash = "MassaCash";
        public const string MassaNDS = "MassaNDS";
        public const string MassaDeptorsDebt = "MassaDeptorsDebt";
    }
}
