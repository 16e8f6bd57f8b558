/*
 * Points the column-format step at the shared Predefined formats for account transactions.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class Step_FormatForColumns : Step_FormatForColumnsBase
    {
        public override PredefinedBase PredefinedIns => Predefined.Instance;
    }
}
