/*
 * Json.NET model of a former marriage, including optional marriage-contract details, with every
 * date kept as a plain string rather than a parsed date.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Информация о бывшем браке
    /// </summary>
    public class Marriage
    {
        [JsonProperty("dateOfMarriage")]
        public string DateOfMarriage { get; set; }

        [JsonProperty("dateOfDivorce")]
        public string DateOfDivorce { get; set; }

        [JsonProperty("existContract")]
        public bool ExistContract { get; set; }

        [JsonProperty("contractName")]
        public string ContractName { get; set; }

        [JsonProperty("contractDate")]
        public string ContractDate { get; set; }

        [JsonProperty("contractNumber")]
        public string ContractNumber { get; set; }

        /// <summary>
        /// Compares all six fields with ordinal string equality. A null argument throws on member
        /// access inside the try, and the catch returns false. This overloads object.Equals rather
        /// than overriding it.
        /// </summary>
        public bool Equals(Marriage marriage)
        {
            try
            {
                return this.DateOfMarriage == marriage.DateOfMarriage
                    && this.DateOfDivorce == marriage.DateOfDivorce
                    && this.ContractName == marriage.ContractName
                    && this.ContractDate == marriage.ContractDate
                    && this.ContractNumber == marriage.ContractNumber
                    && this.ExistContract == marriage.ExistContract;
            }
            catch
            {
                return false;
            }
        }
    }
}
