/*
 * Gives the shared column-format step the account-transaction Predefined singleton as the source
 * of its predefined formats.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	public class Step_FormatForColumns : GALRIRIX.Economic.Import.Step_FormatForColumnsBase {
		public override PredefinedBase PredefinedIns {
			get { return GALRIRIX.Economic.Objects.Import.AccountTransactions.Predefined.Instance; }
		}
	} //	Step_FormatForColumns
} //	GALRIRIX.Economic.Objects.Import.AccountTransactions
