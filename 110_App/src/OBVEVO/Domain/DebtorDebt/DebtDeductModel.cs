/*
 * Holds a list of deductions and exposes their total. GetDebtDeduct turns a stored JSON string
 * into the model and returns an empty model for null or empty input. TotalAmount is recomputed
 * from the list on every read.
 */
using Newtonsoft.Json;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.Domain.DebtorDebt
{
    public class DebtDeductModel
    {
        [JsonProperty("deductList")]
        public List<DeductInfo> DeductList { 
            get => deductList;
            set => deductList = value;
        }
        [JsonProperty("totalAmount")]
        public double TotalAmount { 
            // For example, amounts 100.5 and 20 read as 120.5, and an empty list gives 0.
            get => DeductList.Sum(x => x.Amount);
        }
        [JsonIgnore]
        private List<DeductInfo> deductList = new List<DeductInfo>();

        public static DebtDeductModel GetDebtDeduct(string deductJson)
        {
            if (!string.IsNullOrEmpty(deductJson))
                return JsonConvert.DeserializeObject<DebtDeductModel>(deductJson);
            return new DebtDeductModel();
        }
    }

    public class DeductInfo
    {
        [JsonProperty("amount")]
        public double Amount { get; set; }
        [JsonProperty("notes")]
        public string Notes { get; set; }
    }
}
