/*
 * Adds the source spreadsheet row number, serialized as "lineNumber", so validation dialogs can
 * point users back to rows.
 */
using GARTARO.Data.CS.Debtor.Model.Serialization;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ImportBankAccount.Model.Serialization
{
    public class ImportedDebtorAccount : DebtorAccount
    {
        private int _lineNumber;

        [JsonProperty("lineNumber")]
        public int LineNumber
        {
            get
            {
                return this._lineNumber;
            }

            set
            {
                this._lineNumber = value;
            }
        }
    }
}
