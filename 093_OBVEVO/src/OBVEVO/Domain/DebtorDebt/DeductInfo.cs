/*
 * Pairs a double amount with a text note, serialized under the JSON names amount and notes.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorDebt
{
    public class DeductInfo
    {
        private double amount;
        private string notes;


        [JsonProperty("amount")]
        public double Amount { get => amount; set => amount = value; }
        [JsonProperty("notes")]
        public string Notes { get => notes; set => notes = value; }
    }
}
