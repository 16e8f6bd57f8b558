/*
 * Holds a debtor's worker category and three numeric values kept as strings. The three numeric
 * setters pass input through parceNum, so these values read back with a dot as the decimal
 * separator.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class DebtorPersonParamsFAModel
    {
        public string WorkerCategory { get => _WorkerCategory; set => _WorkerCategory = value; }
        public string LivingWageForDebtor { get => _LivingWageForDebtor; set => _LivingWageForDebtor = parceNum(value); }
        public string LivingWageForDependent { get => _LivingWageForDependent; set => _LivingWageForDependent = parceNum(value); }
        public string CurrentDepositValue { get => _CurrentDepositValue; set => _CurrentDepositValue = parceNum(value); }

        private string _WorkerCategory;
        private string _LivingWageForDebtor;
        private string _LivingWageForDependent;
        private string _CurrentDepositValue;


        /// <summary>
        /// Replaces every comma with a dot, turning "12345,67" into "12345.67". Null or empty input
        /// is returned unchanged.
        /// </summary>
        private string parceNum(string _CourtHearingTime) => string.IsNullOrEmpty(_CourtHearingTime) ? _CourtHearingTime : _CourtHearingTime.Replace(",", ".");
    }
}
