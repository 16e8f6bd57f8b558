/*
 * Bank details split into separate fields, with IsStructed set to true, that report one validation
 * rule through IDataErrorInfo.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class StructedBankDetails : BankDetails, System.ComponentModel.IDataErrorInfo
    {
        public StructedBankDetails()
        {
            IsStructed = true;
        }

        /// <summary>
        /// Checks only CurrentAccount and PersonalAccount. It returns an error text when both are
        /// non-blank and equal, for example both "123". If either is blank, if they differ, or for
        /// any other column, it returns null, meaning valid.
        /// </summary>
        public string this[string columnName]
        {
            get
            {
                if (columnName == "CurrentAccount" || columnName == "PersonalAccount")
                    if (PersonalAccount != CurrentAccount
                        || string.IsNullOrWhiteSpace(PersonalAccount)
                        || string.IsNullOrWhiteSpace(CurrentAccount))
                        return null;
                    else
                        return "Личный и расчетный счёт не должны быть равны";
                return null;
            }
        }

        public string Name { get; set; }

        public string BranchName { get; set; }

        /// <summary>
        /// Банковский Идентификационный Код
        /// </summary>
        public string BIK { get; set; }

        public string CorrespondentAccount { get; set; }

        public string CurrentAccount { get; set; }

        public string PersonalAccount { get; set; }

        /// <summary>
        /// The object-level error is always empty, so only the per-column check applies.
        /// </summary>
        public string Error => string.Empty;
    }
}
