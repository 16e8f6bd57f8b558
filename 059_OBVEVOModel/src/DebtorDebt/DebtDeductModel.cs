/*
 * Holds a list of deductions, each an amount with notes, read and written with Json.NET under
 * camelCase keys. The total is not stored but summed from the list on every read, and
 * GetDebtDeduct turns a JSON string, or nothing, into a model.
 */
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using OBVEVO.Data.BO;

namespace OBVEVO.Model.DebtorDebt
{
	/// <summary>
	/// Модель таблицы debt_deduct.
	/// </summary>
	public class DebtDeductModel
	{
		[JsonProperty("deductList")]
		public List<DeductInfo> DeductList
		{
			get { return deductList; }
			set { deductList = value; }
		}
		[JsonIgnore]
		private List<DeductInfo> deductList = new List<DeductInfo>();

		[JsonProperty("totalAmount")]
		public double TotalAmount
		{
			// An empty list gives 0; the value is written to JSON but, having no setter, is not
			// read back.
			get { return DeductList.Sum(m => m.Amount); }
		}

		#region "Methods"

		public static DebtDeductModel GetDebtDeduct(string deductJson)
		{
			return string.IsNullOrEmpty(deductJson) ? new DebtDeductModel() : JsonConvert.DeserializeObject<DebtDeductModel>(deductJson);
		}

		#endregion // "Methods"
	} // end od class DebtDeductModel

	public class DeductInfo
	{
		[JsonProperty("amount")]
		public double Amount { get; set; }
		[JsonProperty("notes")]
		public string Notes { get; set; }
	} // end of class DeductInfo
} // end of namespace OBVEVO.Model.DebtorDebt
