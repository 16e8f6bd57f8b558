using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	/// <summary>
	/// Сведения о драгоценностях, предметах искусства, иных ценностях и имуществе
	/// </summary>
	public class ValueableItem : PersonalPropertySale, IReportable
	{
		/// <summary>
		/// Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши
		/// </summary>
		public const string ITEM_TYPE_0 = "0";
		/// <summary>
		/// Предметы искусства
		/// </summary>
		public const string ITEM_TYPE_1 = "1";
		/// <summary>
		/// Имущество, необходимое для профессиональных занятий
		/// </summary>
		public const string ITEM_TYPE_2 = "2";
		/// <summary>
		/// Иное ценное имущество
		/// </summary>
		public const string ITEM_TYPE_3 = "3";

		/// <summary>
		/// Тип места хранения. null-по умолчанию значение не входит
		/// </summary>
		[JsonProperty (PropertyName = "storage_type", NullValueHandling = NullValueHandling.Ignore)]
		public ValueableStorageType StorageType { get; set; }

		/// <summary>
		/// Наименование кредитной организации, где имеется банковская ячейка
		/// </summary>
		[JsonProperty(PropertyName = "storage_credit_institution")]
		public string StorageCreditInstitution { get; set; }

		/// <summary>
		/// Реквизиты банковской ячейки
		/// </summary>
		[JsonProperty(PropertyName = "storage_requisitet")]
		public string StorageRequisitet { get; set; }

		/// <summary>
		/// Место хранения-Адрес
		/// </summary>
		[JsonProperty("storage_address")]
		public AddressEng StorageAddress { get; set; }

		/// <summary>
		/// Returns the Russian category name for ItemType; any code outside "0"–"3", including
		/// null, gives an empty string.
		/// </summary>
		public string GetItemTypeText()
		{
			switch (ItemType)
			{
				case ITEM_TYPE_0:
					return "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши";
				case ITEM_TYPE_1:
					return "Предметы искусства";
				case ITEM_TYPE_2:
					return "Имущество, необходимое для профессиональных занятий";
				case ITEM_TYPE_3:
					return "Иное ценное имущество";
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Only Name goes into the report line; a null Name gives an empty string.
		/// </summary>
		public string GetReportString()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append(Name);

			return sb.ToString();
		}

		/// <summary>
		/// Every value other than Address, including the default, is reported as a bank safe box.
		/// </summary>
		public string GetStorageTypeText()
		{
			switch(StorageType)
			{
				case ValueableStorageType.Address:
					return "Адрес";
				default:
					return "Банковская ячейка";
			}
		}
	}
}
