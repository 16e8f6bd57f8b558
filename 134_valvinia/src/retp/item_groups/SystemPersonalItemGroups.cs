using valvinia;
using gartaro;

using valvinia.retp.item_groups;

namespace valvinia.retp.item_groups {
	/// <summary>
	/// Системные группировки имущества гражданина
	/// </summary>
	public enum SystemPersonalItemGroups {
		/// <summary>
		/// Недвижимое имущество
		/// </summary>
		[CodeAndDescription("ImmovableProperty", "Недвижимое имущество")]
		[EnumGuid("{00000016-0000-0000-0000-000000000000}")]
		ImmovableProperty = 1,
		/// <summary>
		/// Движимое имущество
		/// </summary>
		[CodeAndDescription("MovableProperty", "Движимое имущество")]
		[EnumGuid("{00000017-0000-0000-0000-000000000000}")]
		MovableProperty = 2,
		/// <summary>
		/// Денежные средства
		/// </summary>
		[CodeAndDescription("Cash", "Денежные средства")]
		[EnumGuid("{00000018-0000-0000-0000-000000000000}")]
		Cash = 3,
		/// <summary>
		/// Акции и иное участие в коммерческих организациях
		/// </summary>
		[CodeAndDescription("Shares", "Акции и иное участие в коммерческих организациях")]
		[EnumGuid("{00000019-0000-0000-0000-000000000000}")]
		Shares = 4,
		/// <summary>
		/// Иные ценные бумаги
		/// </summary>
		[CodeAndDescription("OtherSecurities", "Иные ценные бумаги")]
		[EnumGuid("{0000001A-0000-0000-0000-000000000000}")]
		OtherSecurities = 5,
		/// <summary>
		/// Ценное имущество
		/// </summary>
		[CodeAndDescription("ValuableProperty", "Ценное имущество")]
		[EnumGuid("{0000001B-0000-0000-0000-000000000000}")]
		ValuableProperty = 6,
		/// <summary>
		/// Дебиторская задолженность
		/// </summary>
		[CodeAndDescription("Receivables", "Дебиторская задолженность")]
		[EnumGuid("{0000001C-0000-0000-0000-000000000000}")]
		Receivables = 7,
		/// <summary>
		/// Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации
		/// </summary>
		[CodeAndDescription("MeansOfIndividualization", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации")]
		[EnumGuid("{0000001D-0000-0000-0000-000000000000}")]
		MeansOfIndividualization = 8,
	}
}
