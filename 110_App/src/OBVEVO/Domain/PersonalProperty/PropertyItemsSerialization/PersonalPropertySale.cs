using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	/// <summary>
	/// Base for saleable property items: contract, sale and valuation amounts, pledge holder data
	/// and whether the item was kept by the pledge holder.
	/// </summary>
	public class PersonalPropertySale : BasePropertyItem
	{
		[JsonProperty("object_sale_data_dogovor")]
		public string DocumentDate { get; set; }

		[JsonProperty("object_sale_number_dogovor")]
		public string DocumentNumber { get; set; }
		
		[JsonProperty("object_sale_value")]
		public string SaleAmount { get; set; }
		
		[JsonProperty("object_is_sale")]
		public bool IsSold { get; set; }

		[JsonProperty("cost")]
		public string Price { get; set; }

		[JsonProperty("cost_FU")]
		public string PriceByManager { get; set; }

		[JsonProperty("cost_appraiser")]
		public string PriceByAppraiser { get; set; }

		/// <summary>
		/// Shares the JSON key "object_not_sale" with IsCreditorClaimMade in DebtorsDebtItem.
		/// </summary>
		[JsonProperty("object_not_sale")]
		public bool IsFailedToSell { get; set; }

		/// <summary>
		/// Id залогодержателя.
		/// </summary>
		[JsonProperty("mortgageeId")]
		public Guid? MortgageeId { get; set; }

		/// <summary>
		/// Договор залога.
		/// </summary>
		[JsonProperty("agreement")]
		public string MortgageAgreement { get; set; }

		/// <summary>
		/// Размер доли в собственности.
		/// Если тип собственности "0" - индивидуальная, то свойство равно String.empty.
		/// Если тип собственности "1" - долевая, то свойство равно 1/20, 1/3 и т.д.
		/// Если тип собственности "2" - совместная, то свойство равно 1.
		/// </summary>
		[JsonProperty("ownership")]
		public string OwnershipAmount { get; set; }

		/// <summary>
		/// Залогодержатель.
		/// Часть json - строки ,который хранится в базе данных.
		/// </summary>
		[JsonProperty("mortgagee")]
		public MortgageeItem MortgageeItem { get; set; }

		/// <summary>
		/// Залогодержатель для отчета.
		/// </summary>
		[JsonProperty("morgagee_report")]
		public string MortgageeReport { get; set; }

		/// <summary>
		/// Имущество залогодержателю
		/// </summary>
		[JsonProperty("owned_by_mortgagee")]
		public bool OwnedByMortgagee { get; set; }
		
		/// <summary>
		/// Цена оставления за залогодержателем
		/// </summary>
		[JsonProperty("owned_by_price")]
		public string OwnedByPrice { get; set; }

		/// <summary>
		/// Группа наименований причин оставления за залогодержателем
		/// </summary>
		[JsonProperty("owned_by_reason")]
		public string OwnedByReason { get; set; }

		/// <summary>
		/// All strings start empty and MortgageeItem starts as an object, so readers can skip null
		/// checks unless JSON sets them to null.
		/// </summary>
		public PersonalPropertySale()
		{
			DocumentDate = string.Empty;
			DocumentNumber = string.Empty;
			SaleAmount = string.Empty;
			IsSold = false;
			Price = string.Empty;
			PriceByManager = string.Empty;
			PriceByAppraiser = string.Empty;
			IsFailedToSell = false;
			MortgageAgreement = string.Empty;
			MortgageeId = null;
			MortgageeItem = new MortgageeItem();
			MortgageeReport = string.Empty;
			OwnershipAmount = string.Empty;
			OwnedByMortgagee = false;
			OwnedByPrice = string.Empty;
			OwnedByReason = string.Empty;
		}
	}
}
