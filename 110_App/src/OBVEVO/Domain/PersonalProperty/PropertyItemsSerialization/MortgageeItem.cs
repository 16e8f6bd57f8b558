/*
 * Holds a mortgagee record and its address, and formats them for reports. GetMortgageeReport joins
 * name, agreement and full address with commas and skips empty parts; the INN is not part of that
 * text. ClaimId keeps the claim identifier as a string for JSON, while ClaimId_Val exposes it as a
 * Guid.
 */
using System;
using Newtonsoft.Json;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class MortgageeItem
	{
		[JsonProperty(PropertyName = "name")]
		public string Name { get; set; }

		[JsonProperty(PropertyName = "inn")]
		public string Inn { get; set; }

		[JsonProperty(PropertyName = "agreement")]
		public string Agreement { get; set; }

		[JsonProperty(PropertyName = "address")]
		public MortgageeAddress Address { get; set; }

		[JsonProperty(PropertyName = "claimId")]
		public string ClaimId { get; set; }

		[JsonIgnore]
		public Guid ClaimId_Val
		{
			get
			{
				// Parsing uses the Guid constructor, so a non-empty ClaimId that is not a valid
				// Guid string throws FormatException; null or empty maps to Guid.Empty.
				if (!string.IsNullOrEmpty(ClaimId))
				{
					return new Guid(ClaimId);
				}
				return Guid.Empty;
			}
			set
			{
				ClaimId = value.ToString();
			}
		}

		/// <summary>
		/// Получить данные залогодержателя для отчета.
		/// </summary>
		/// <returns>Данные залогодержателя для отчета.</returns>
		public string GetMortgageeReport()
		{
			StringBuilder sb = new StringBuilder();

			if (!string.IsNullOrEmpty(Name))
			{
				sb.Append(Name);
			}
				
			if (!string.IsNullOrEmpty(Agreement))
			{
				if (!string.IsNullOrEmpty(sb.ToString()))
				{
					sb.Append(", ");
				}
				sb.Append(Agreement);
			}

			// Address is dereferenced without a check, so it must be non-null; the constructor
			// supplies an empty one.
			if (!string.IsNullOrEmpty(Address.полныйАдрес))
			{
				if (!string.IsNullOrEmpty(sb.ToString()))
				{
					sb.Append(", ");
				}
				sb.Append(Address.полныйАдрес);
			}

			return sb.ToString();
		}

		public MortgageeItem()
		{
			Name = string.Empty;
			Inn = string.Empty;
			Agreement = string.Empty;
			Address = new MortgageeAddress();
			ClaimId_Val = Guid.Empty;
		}
	}

	/// <summary>
	/// Has no JsonProperty attributes, so Json.NET maps its properties by their own names. The
	/// constructor sets every field to an empty string, so the report checks see empty strings
	/// rather than null.
	/// </summary>
	public class MortgageeAddress
	{
		public string Регион { get; set; }

		public string Район { get; set; }

		public string Город { get; set; }

		public string Улица { get; set; }

		public string Дом { get; set; }

		public string Корпус { get; set; }

		public string Квартира { get; set; }

		public string Индекс { get; set; }

		public string полныйАдрес { get; set; }

		public MortgageeAddress()
		{
			Регион = string.Empty;
			Район = string.Empty;
			Город = string.Empty;
			Улица = string.Empty;
			Дом = string.Empty;
			Корпус = string.Empty;
			Квартира = string.Empty;
			Индекс = string.Empty;
			полныйАдрес = string.Empty;
		}
	}
}
