using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Sale, valuation, pledge and ownership-share fields shared by the personal property item
    /// types. Amounts and dates are kept as the strings received in JSON.
    /// </summary>
    public class PersonalPropertySale : BasePropertyItem
    {
		/// <summary>
		/// Дата документа	
		/// </summary>
		[JsonProperty("object_sale_data_dogovor")]
		public string DocumentDate { get; set; }

		/// <summary>
		/// Номер документа продажи	
		/// </summary>
		[JsonProperty("object_sale_number_dogovor")]
		public string DocumentNumber { get; set; }

		/// <summary>
		/// Сумма продажи	
		/// </summary>
		[JsonProperty("object_sale_value")]
		public string SaleAmount { get; set; }

		/// <summary>
		/// Признак реализации имущества	
		/// </summary>
		[JsonProperty("object_is_sale")]
		public bool IsSold { get; set; }

		/// <summary>
		/// Стоимость	
		/// </summary>
		[JsonProperty("cost")]
		public string Price { get; set; }

		/// <summary>
		/// Стоимость (заключение управляющего)
		/// </summary>
		[JsonProperty("cost_FU")]
		public string PriceByManager { get; set; }

		/// <summary>
		/// Стоимость (заключение оценщика)
		/// </summary>
		[JsonProperty("cost_appraiser")]
		public string PriceByAppraiser { get; set; }

		/// <summary>
		/// Признак нереализованного имущества	
		/// </summary>
		[JsonProperty("object_not_sale")]
		public bool IsFailedToSell { get; set; }

		/// <summary>
		/// Null means no pledgee is linked by id. Any details are in MortgageeItem, which the
		/// constructor never leaves null.
		/// </summary>
		[JsonProperty("mortgageeId")]
		public Guid? MortgageeId { get; set; }

		/// <summary>
		/// Договор залога
		/// </summary>
		[JsonProperty("agreement")]
		public string MortgageAgreement { get; set; }

		/// <summary>
		/// Доля в имуществе
		/// </summary>
		[JsonProperty("ownership")]
		public string OwnershipAmount { get; set; }

		/// <summary>
		/// Залогодержатель
		/// </summary>
		[JsonProperty("mortgagee")]
		public MortgageeItem MortgageeItem { get; set; }

		/// <summary>
		/// Сведения, выявленные по залоговому имуществу	
		/// </summary>
		[JsonProperty("morgagee_report")]
		public string MortgageeReport { get; set; }

		/// <summary>
		/// Together with OwnedByPrice and OwnedByReason this describes the item passing to the
		/// pledgee. The price and reason stay strings and are empty by default.
		/// </summary>
		[JsonProperty("owned_by_mortgagee")]
		public bool OwnedByMortgagee { get; set; }

		[JsonProperty("owned_by_price")]
		public string OwnedByPrice { get; set; }

		[JsonProperty("owned_by_reason")]
		public string OwnedByReason { get; set; }

		/// <summary>
		/// Strings start empty rather than null, so the IsNullOrEmpty checks in report builders see
		/// missing data as empty.
		/// </summary>
		public PersonalPropertySale()
		{
			this.DocumentDate = string.Empty;
			this.DocumentNumber = string.Empty;
			this.SaleAmount = string.Empty;
			this.IsSold = false;
			this.Price = string.Empty;
			this.PriceByManager = string.Empty;
			this.PriceByAppraiser = string.Empty;
			this.IsFailedToSell = false;
			this.MortgageAgreement = string.Empty;
			this.MortgageeId = null;
			this.MortgageeItem = new MortgageeItem();
			this.MortgageeReport = string.Empty;
			this.OwnershipAmount = string.Empty;
			this.OwnedByMortgagee = false;
			this.OwnedByPrice = string.Empty;
			this.OwnedByReason = string.Empty;
		}
	}
}
