using valvinia;
using gartaro;

using valvinia.retp.item_groups;

namespace valvinia.retp.item_groups {
	/// <summary>
	/// Системные группировки имущества
	/// </summary>
	public enum SystemItemGroups {
		/// <summary>
		/// ShowAll
		/// </summary>
		[CodeAndDescription("ShowAll", "ShowAll")]
		[EnumGuid("{00000001-0000-0000-0000-000000000000}")]
		ShowAll = 1,
		/// <summary>
		/// Здания
		/// </summary>
		[CodeAndDescription("Buildings", "Здания")]
		[EnumGuid("{00000002-0000-0000-0000-000000000000}")]
		Buildings = 2,
		/// <summary>
		/// Сооружения
		/// </summary>
		[CodeAndDescription("Constructions", "Сооружения")]
		[EnumGuid("{00000003-0000-0000-0000-000000000000}")]
		Constructions = 3,
		/// <summary>
		/// Транспортные средства
		/// </summary>
		[CodeAndDescription("Transport", "Транспортные средства")]
		[EnumGuid("{00000004-0000-0000-0000-000000000000}")]
		Transport = 4,
		/// <summary>
		/// Машины и оборудование
		/// </summary>
		[CodeAndDescription("Equipment", "Машины и оборудование")]
		[EnumGuid("{00000005-0000-0000-0000-000000000000}")]
		Equipment = 5,
		/// <summary>
		/// Прочие
		/// </summary>
		[CodeAndDescription("Others", "Прочие")]
		[EnumGuid("{00000006-0000-0000-0000-000000000000}")]
		Others = 6,
		/// <summary>
		/// Нематериальные активы
		/// </summary>
		[CodeAndDescription("IntangibleAssets", "Нематериальные активы")]
		[EnumGuid("{00000007-0000-0000-0000-000000000000}")]
		IntangibleAssets = 7,
		/// <summary>
		/// Долгосрочные финансовые вложения
		/// </summary>
		[CodeAndDescription("LongInvestments", "Долгосрочные финансовые вложения")]
		[EnumGuid("{00000008-0000-0000-0000-000000000000}")]
		LongInvestments = 8,
		/// <summary>
		/// Запасы
		/// </summary>
		[CodeAndDescription("Resources", "Запасы")]
		[EnumGuid("{00000009-0000-0000-0000-000000000000}")]
		Resources = 9,
		/// <summary>
		/// Краткосрочные финансовые вложения
		/// </summary>
		[CodeAndDescription("ShortInvestments", "Краткосрочные финансовые вложения")]
		[EnumGuid("{0000000A-0000-0000-0000-000000000000}")]
		ShortInvestments = 10,
		/// <summary>
		/// НДС (Налог на добавленную стоимость)
		/// </summary>
		[CodeAndDescription("NDS", "НДС (Налог на добавленную стоимость)")]
		[EnumGuid("{0000000B-0000-0000-0000-000000000000}")]
		NDS = 11,
		/// <summary>
		/// Денежные средства
		/// </summary>
		[CodeAndDescription("CashAssets", "Денежные средства")]
		[EnumGuid("{0000000C-0000-0000-0000-000000000000}")]
		CashAssets = 12,
		/// <summary>
		/// Незавершенное строительство
		/// </summary>
		[CodeAndDescription("IncomplConstr", "Незавершенное строительство")]
		[EnumGuid("{0000000D-0000-0000-0000-000000000000}")]
		IncomplConstr = 13,
		/// <summary>
		/// Незавершенное производство
		/// </summary>
		[CodeAndDescription("IncomplProduct", "Незавершенное производство")]
		[EnumGuid("{0000000E-0000-0000-0000-000000000000}")]
		IncomplProduct = 14,
		/// <summary>
		/// Дебиторская задолженность
		/// </summary>
		[CodeAndDescription("DeptorsDebt", "Дебиторская задолженность")]
		[EnumGuid("{0000000F-0000-0000-0000-000000000000}")]
		DeptorsDebt = 15,
		/// <summary>
		/// Основные средства
		/// </summary>
		[CodeAndDescription("OS", "Основные средства")]
		[EnumGuid("{00000010-0000-0000-0000-000000000000}")]
		OS = 16,
		/// <summary>
		/// Прочие оборотные активы
		/// </summary>
		[CodeAndDescription("FloatingOthers", "Прочие оборотные активы")]
		[EnumGuid("{00000011-0000-0000-0000-000000000000}")]
		FloatingOthers = 17,
		/// <summary>
		/// Готовая продукция
		/// </summary>
		[CodeAndDescription("FinishedProduct", "Готовая продукция")]
		[EnumGuid("{00000012-0000-0000-0000-000000000000}")]
		FinishedProduct = 18,
		/// <summary>
		/// Прочие внеоборотные активы
		/// </summary>
		[CodeAndDescription("ExtrafloatingOthers", "Прочие внеоборотные активы")]
		[EnumGuid("{00000013-0000-0000-0000-000000000000}")]
		ExtrafloatingOthers = 19,
		/// <summary>
		/// Земельный участок
		/// </summary>
		[CodeAndDescription("LandPlot", "Земельный участок")]
		[EnumGuid("{00000014-0000-0000-0000-000000000000}")]
		LandPlot = 20,
		/// <summary>
		/// Изолированное помещение
		/// </summary>
		[CodeAndDescription("InsulatedSpace", "Изолированное помещение")]
		[EnumGuid("{00000015-0000-0000-0000-000000000000}")]
		InsulatedSpace = 21,
		/// <summary>
		/// Недвижимое имущество
		/// </summary>
		[CodeAndDescription("RealEstate", "Недвижимое имущество")]
		[EnumGuid("{00000016-0000-0000-0000-000000000000}")]
		RealEstate = 22,
		/// <summary>
		/// Движимое имущество
		/// </summary>
		[CodeAndDescription("Movable", "Движимое имущество")]
		[EnumGuid("{00000017-0000-0000-0000-000000000000}")]
		Movable = 23,
		/// <summary>
		/// Денежные средства2
		/// </summary>
		[CodeAndDescription("CashAssets2", "Денежные средства2")]
		[EnumGuid("{00000018-0000-0000-0000-000000000000}")]
		CashAssets2 = 24,
		/// <summary>
		/// Акции и иное учатсие в коммерческих организациях
		/// </summary>
		[CodeAndDescription("Stock", "Акции и иное учатсие в коммерческих организациях")]
		[EnumGuid("{00000019-0000-0000-0000-000000000000}")]
		Stock = 25,
		/// <summary>
		/// Иные ценные бумаги
		/// </summary>
		[CodeAndDescription("OtherSecurities", "Иные ценные бумаги")]
		[EnumGuid("{0000001A-0000-0000-0000-000000000000}")]
		OtherSecurities = 26,
		/// <summary>
		/// Ценное имущество
		/// </summary>
		[CodeAndDescription("ValuableProperty", "Ценное имущество")]
		[EnumGuid("{0000001B-0000-0000-0000-000000000000}")]
		ValuableProperty = 27,
		/// <summary>
		/// Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации
		/// </summary>
		[CodeAndDescription("IntellectualPropertyRights", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации")]
		[EnumGuid("{0000001D-0000-0000-0000-000000000000}")]
		IntellectualPropertyRights = 28,
	}
}
