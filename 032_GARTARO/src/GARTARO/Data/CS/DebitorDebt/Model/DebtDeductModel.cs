/*
 * Keeps the list of deduction entries for a debtor debt, which is stored as JSON in the row's
 * deduct_json column, and totals their amounts on each read. The string factory deserializes that
 * JSON, or returns an empty model when the text is null or empty. The row factory calls the string
 * factory and adds one entry for sum_debited when the list is empty and sum_debited is positive.
 * GetJson serializes the model again, and the output includes the computed total.
 */
using Newtonsoft.Json;
using OBVEVO.Data;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebtDeductModel
    {
        [JsonIgnore]
        private List<DeductInfo> _deductList = new List<DeductInfo>();

        [JsonProperty("deductList")]
        public List<DeductInfo> DeductList
        {
            get
            {
                return _deductList;
            }
            set
            {
                _deductList = value;
            }
        }

        [JsonProperty("totalAmount")]
        public double TotalAmount => DeductList.Sum(x => x.Amount);

        public static DebtDeductModel GetDebtDeduct(string deductJson)
        {
            if (!string.IsNullOrEmpty(deductJson))
            {
                return JsonConvert.DeserializeObject<DebtDeductModel>(deductJson);
            }           
            return new DebtDeductModel();
        }

        public static DebtDeductModel GetDebtDeduct(DeptorsDebtDS.DeptorsDebtRow debtRow)
        {
            DebtDeductModel debtDeductModel = GetDebtDeduct(debtRow.deduct_json);

            // A null sum_debited counts as 0, so no entry is added. For example, an empty list
            // with sum_debited 1500 gains one entry of 1500 with empty notes, while a list that
            // already has entries ignores sum_debited.
            double sum_debited = debtRow.Issum_debitedNull() ? 0 : debtRow.sum_debited;
            if (!debtDeductModel.DeductList.Any() && sum_debited > 0)
            {
                debtDeductModel.DeductList.Add(new DeductInfo()
                {
                    Amount = sum_debited,
                    Notes = string.Empty,
                });
            }
            return debtDeductModel;
        }
    }

    public static class DebtDeductModelExtension
    {
        public static string GetJson(this DebtDeductModel debtDeductModel)
        {
            return JsonConvert.SerializeObject(debtDeductModel);
        }
    }


    public class DeductInfo
    {
        private double _amount;
        [JsonProperty("amount")]
        public double Amount
        {
            get
            {
                return _amount;
            }

            set
            {
                _amount = value;
            }
        }

        private string _notes;
        [JsonProperty("notes")]
        public string Notes
        {
            get
            {
                return _notes;
            }

            set
            {
                _notes = value;
            }
        }

        /// <summary>
        /// Amounts must match exactly and notes by ordinal string equality. A null argument throws
        /// inside the try and yields false. This overload does not override object.Equals, so
        /// collections that use default equality do not call it.
        /// </summary>
        public bool Equals(DeductInfo deductInfo)
        {
            try
            {
                return (Amount == deductInfo.Amount) && 
                       (Notes == deductInfo.Notes);
            }
            catch
            {
                return false;
            }
        }
    }
}
