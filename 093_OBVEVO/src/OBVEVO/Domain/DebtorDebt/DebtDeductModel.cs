/*
 * Keeps a list of DeductInfo entries with a derived total and builds the model from a JSON string.
 */
using Newtonsoft.Json;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.Domain.DebtorDebt
{
    public class DebtDeductModel
    {
        [JsonIgnore]
        private List<DeductInfo> deductList = new List<DeductInfo>();

        [JsonProperty("deductList")]
        public List<DeductInfo> DeductList { get => deductList; set => deductList = value; }

        [JsonProperty("totalAmount")]
        public double TotalAmount => DeductList.Sum(_CourtHearingTime => _CourtHearingTime.Amount);

        public static DebtDeductModel GetDebtDeduct(string deductJson)
        {
            // Null or empty input skips the deserializer and yields a model with an empty list.
            if (!string.IsNullOrEmpty(deductJson))
            {
                return JsonConvert.DeserializeObject<DebtDeductModel>(deductJson);
            }
            return new DebtDeductModel();
        }
    }
}
