namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{


	using Newtonsoft.Json;
	using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
	using System.Text;

	/// <summary>
	/// Ценное имущество в потоке нотариуса
	/// </summary>
	public class ValueableItem : PersonalPropertySale, IReportable
	{
		/// <summary>
		/// тип имущества: Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши
		/// </summary>
		public const string ITEM_TYPE_0 = "0";
		/// <summary>
		/// тип имущества: Предметы искусства
		/// </summary>
		public const string ITEM_TYPE_1 = "1";
		/// <summary>
		/// тип имущества: Имущество, необходимое для профессиональных занятий
		/// </summary>
		public const string ITEM_TYPE_2 = "2";
		/// <summary>
		/// тип имущества: Иное ценное имущество
		/// </summary>
		public const string ITEM_TYPE_3 = "3";

		/// <summary>
		/// Тип хранения (адрес или банковская ячейка):
		/// </summary>
		[JsonProperty(PropertyName = "storage_type", NullValueHandling = NullValueHandling.Ignore)]
		public ValueableStorageType StorageType { get; set; }

		/// <summary>
		/// Наименование кредитной организации
		/// </summary>
		[JsonProperty(PropertyName = "storage_credit_institution")]
		public string StorageCreditInstitution { get; set; }

		/// <summary>
		/// Реквизиты банковской ячейки
		/// </summary>
		[JsonProperty(PropertyName = "storage_requisitet")]
		public string StorageRequisitet { get; set; }

		/// <summary>
		/// Адрес хранения имущества
		/// </summary>
		[JsonProperty("storage_address")]
		public AddressEng StorageAddress { get; set; }
		/// <summary>
		/// Возвращает отображаемое значение для типа имущества
		/// </summary>
		/// <returns></returns>
		public string GetItemTypeText()
		{
			// ItemType holds one of the ITEM_TYPE_* codes as a string, so the match is exact and
			// case-sensitive; stored values must be "0".."3" exactly.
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
			}
			// Any other code, including null or empty, yields an empty string rather than an
			// error, so unknown types show as blank text.
			return string.Empty;
		}

		/// <summary>
		/// Получить строковое представление имущества для отчета
		/// </summary>
		/// <returns>наименование имущества</returns>
		public string GetReportString()
		{
			StringBuilder item = new StringBuilder();
			// The report shows only Name; type and storage details are left out, and a null Name
			// gives an empty string.
			item.Append(this.Name);
			return item.ToString();
		}

		/// <summary>
		/// Возвращает отображаемое значение для типа хранения имущества
		/// </summary>
		/// <returns></returns>
		public string GetStorageTypeText()
		{
			// Any value other than Address, including a default or unset StorageType, is shown as
			// a bank cell, so adding a new storage kind needs a branch here.
			if (StorageType != ValueableStorageType.Address)
				return "Банковская ячейка";
			return "Адрес";
		}
	}
}
