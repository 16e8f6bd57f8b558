/*
 * Holds a worker category and three sum values as strings. Every sum passes through
 * GetSumValueForJson when it is set, so a value such as "12345,67" is stored as "12345.67".
 * WorkerCategory is kept exactly as given.
 */
using System;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class DebtorPersonParamsFAModel
    {
        private string _livingWageForDebtor;
        private string _livingWageForDependent;
        private string _currentDepositValue;

        public string WorkerCategory { get; set; }

        public string LivingWageForDebtor
        {
            get => _livingWageForDebtor;
            set => _livingWageForDebtor = GetSumValueForJson(value);
        }

        public string LivingWageForDependent
        {
            get => _livingWageForDependent;
            set => _livingWageForDependent = GetSumValueForJson(value);
        }

        public string CurrentDepositValue
        {
            get => _currentDepositValue;
            set => _currentDepositValue = GetSumValueForJson(value);
        }

        /// <summary>
        /// Returns null or empty input unchanged, so Replace is never called on null. In any other
        /// string every comma becomes a dot, with no further check: "1,2,3" becomes "1.2.3".
        /// </summary>
        private string GetSumValueForJson(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            return value.Replace(",", ".");
        }
    }
}
