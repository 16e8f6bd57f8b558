/*
 * Pairs a flag with a CreditorBankRequisites reference for JSON exchange, and Requisites is null
 * until assigned. The JSON key "isBankRequisites" is spelled differently from the property, so
 * only the attribute sets the name used in JSON.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Creditor
{
    public class CreditorRequisiteResponse
    {
        private bool isBankRequistites;

        private CreditorBankRequisites requisites;

        [JsonProperty("isBankRequisites")]
        public bool IsBankRequistites
        {
            get { return this.isBankRequistites; }
            set { this.isBankRequistites = value; }
        }

        [JsonProperty("requisites")]
        public CreditorBankRequisites Requisites
        {
            get { return this.requisites; }
            set { this.requisites = value; }
        }
    }
}
