using valvinia;
using gartaro;

namespace valvinia.retp.item_groups {
	/// <summary>
	/// Код классификатора и его значение в соответствии классификатором https://bo.nalog.ru/classifier-card/?id=3217
	/// </summary>
	public enum EfrsbClassifier {
		/// <summary>
		/// Материальные активы
		/// </summary>
		[CodeAndDescription("01", "Материальные активы")]
		TangibleAssets = 1,
		/// <summary>
		/// Завершенные здания и сооружения или их части
		/// </summary>
		[CodeAndDescription("0101", "Завершенные здания и сооружения или их части")]
		CompletedBuildingsAndStructures = 101,
		/// <summary>
		/// Жилые здания (помещения)
		/// </summary>
		[CodeAndDescription("0101016", "Жилые здания (помещения)")]
		ResidentialBuildings = 101016,
		/// <summary>
		/// Предприятия, как имущественный комплекс
		/// </summary>
		[CodeAndDescription("0102", "Предприятия, как имущественный комплекс")]
		EnterprisesAsPropertyComplex = 102,
		/// <summary>
		/// Незавершенное строительство - конструкции, сооружения, здания
		/// </summary>
		[CodeAndDescription("0103", "Незавершенное строительство - конструкции, сооружения, здания")]
		UnfinishedConstruction = 103,
		/// <summary>
		/// Оборудование, машины, инструмент и комплектующие
		/// </summary>
		[CodeAndDescription("0104", "Оборудование, машины, инструмент и комплектующие")]
		EquipmentMachineryToolsAndComponents = 104,
		/// <summary>
		/// Вентиляционное и климатическое оборудование
		/// </summary>
		[CodeAndDescription("0104001", "Вентиляционное и климатическое оборудование")]
		VentilationAndClimateEquipment = 104001,
		/// <summary>
		/// Грузоподъемное оборудование и комплектующие
		/// </summary>
		[CodeAndDescription("0104002", "Грузоподъемное оборудование и комплектующие")]
		LiftingEquipmentAndComponents = 104002,
		/// <summary>
		/// Измерительное оборудование, инструмент и комплектующие
		/// </summary>
		[CodeAndDescription("0104003", "Измерительное оборудование, инструмент и комплектующие")]
		MeasuringEquipmentToolsAndComponents = 104003,
		/// <summary>
		/// Клининговое оборудование, комплектующие, инструмент
		/// </summary>
		[CodeAndDescription("0104004", "Клининговое оборудование, комплектующие, инструмент")]
		CleaningEquipmentComponentsAndTools = 104004,
		/// <summary>
		/// Компьютерное оборудование, комплектующие и программное обеспечение
		/// </summary>
		[CodeAndDescription("0104005", "Компьютерное оборудование, комплектующие и программное обеспечение")]
		ComputerEquipmentComponentsAndSoftware = 104005,
		/// <summary>
		/// Котельное оборудование, инструмент, комплектующие
		/// </summary>
		[CodeAndDescription("0104006", "Котельное оборудование, инструмент, комплектующие")]
		BoilerEquipmentToolsAndComponents = 104006,
		/// <summary>
		/// Медицинское оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104007", "Медицинское оборудование, комплектующие и инструмент")]
		MedicalEquipmentComponentsAndTools = 104007,
		/// <summary>
		/// Металлообрабатывающее оборудование, комплектующие, инструмент
		/// </summary>
		[CodeAndDescription("0104008", "Металлообрабатывающее оборудование, комплектующие, инструмент")]
		MetalworkingEquipmentComponentsAndTools = 104008,
		/// <summary>
		/// Насосное оборудование, комплектующие, сопутствующие
		/// </summary>
		[CodeAndDescription("0104009", "Насосное оборудование, комплектующие, сопутствующие")]
		PumpEquipmentComponentsAndRelated = 104009,
		/// <summary>
		/// Оборудование для предприятий общественного питания, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104010", "Оборудование для предприятий общественного питания, комплектующие и инструмент")]
		CateringEquipmentComponentsAndTools = 104010,
		/// <summary>
		/// Оборудование, комплектующие и инструмент для ремонта и обслуживания транспорта
		/// </summary>
		[CodeAndDescription("0104011", "Оборудование, комплектующие и инструмент для ремонта и обслуживания транспорта")]
		VehicleRepairEquipmentComponentsAndTools = 104011,
		/// <summary>
		/// Офисная техника, оргтехника и комплектующие
		/// </summary>
		[CodeAndDescription("0104012", "Офисная техника, оргтехника и комплектующие")]
		OfficeEquipmentAndComponents = 104012,
		/// <summary>
		/// Пожарно-охранное оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104013", "Пожарно-охранное оборудование, комплектующие и инструмент")]
		FireSecurityEquipmentComponentsAndTools = 104013,
		/// <summary>
		/// Полиграфическое оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104014", "Полиграфическое оборудование, комплектующие и инструмент")]
		PrintingEquipmentComponentsAndTools = 104014,
		/// <summary>
		/// Производственное, промышленное оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104015", "Производственное, промышленное оборудование, комплектующие и инструмент")]
		ProductionIndustrialEquipmentComponentsAndTools = 104015,
		/// <summary>
		/// Санитарно-техническое оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104016", "Санитарно-техническое оборудование, комплектующие и инструмент")]
		SanitaryEquipmentComponentsAndTools = 104016,
		/// <summary>
		/// Спортивное, косметологическое оборудование, комплектующие
		/// </summary>
		[CodeAndDescription("0104017", "Спортивное, косметологическое оборудование, комплектующие")]
		SportsCosmetologyEquipmentAndComponents = 104017,
		/// <summary>
		/// Средства связи, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104018", "Средства связи, комплектующие и инструмент")]
		CommunicationEquipmentComponentsAndTools = 104018,
		/// <summary>
		/// Строительно-отделочное оборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104019", "Строительно-отделочное оборудование, комплектующие и инструмент")]
		ConstructionFinishingEquipmentComponentsAndTools = 104019,
		/// <summary>
		/// Торгово-складское оборудование, инструмент и комплектующие
		/// </summary>
		[CodeAndDescription("0104020", "Торгово-складское оборудование, инструмент и комплектующие")]
		TradeWarehouseEquipmentToolsAndComponents = 104020,
		/// <summary>
		/// Электрооборудование, комплектующие и инструмент
		/// </summary>
		[CodeAndDescription("0104021", "Электрооборудование, комплектующие и инструмент")]
		ElectricalEquipmentComponentsAndTools = 104021,
		/// <summary>
		/// Электродвигатели, генераторы и трансформаторы силовые
		/// </summary>
		[CodeAndDescription("0104022", "Электродвигатели, генераторы и трансформаторы силовые")]
		ElectricMotorsGeneratorsAndPowerTransformers = 104022,
		/// <summary>
		/// Машины и оборудование прочие, не включенные в другие группировки
		/// </summary>
		[CodeAndDescription("0104023", "Машины и оборудование прочие, не включенные в другие группировки")]
		OtherMachineryAndEquipment = 104023,
		/// <summary>
		/// Оружие спортивное, охотничье и военная техника двойного применения
		/// </summary>
		[CodeAndDescription("0104024", "Оружие спортивное, охотничье и военная техника двойного применения")]
		SportsHuntingWeaponsAndDualUseMilitaryEquipment = 104024,
		/// <summary>
		/// Техника электронно-вычислительная
		/// </summary>
		[CodeAndDescription("0104025", "Техника электронно-вычислительная")]
		ElectronicComputingEquipment = 104025,
		/// <summary>
		/// Приборы для научных исследований
		/// </summary>
		[CodeAndDescription("0104026", "Приборы для научных исследований")]
		ScientificResearchInstruments = 104026,
		/// <summary>
		/// Инвентарь производственный и хозяйственный, приборы бытовые
		/// </summary>
		[CodeAndDescription("0105", "Инвентарь производственный и хозяйственный, приборы бытовые")]
		ProductionHouseholdInventoryAndHouseholdAppliances = 105,
		/// <summary>
		/// Мебель специальная для производств
		/// </summary>
		[CodeAndDescription("0105001", "Мебель специальная для производств")]
		SpecialProductionFurniture = 105001,
		/// <summary>
		/// Приборы бытовые
		/// </summary>
		[CodeAndDescription("0105002", "Приборы бытовые")]
		HouseholdAppliances = 105002,
		/// <summary>
		/// Оборудование металлическое для сохранности ценностей
		/// </summary>
		[CodeAndDescription("0105003", "Оборудование металлическое для сохранности ценностей")]
		MetalSecurityEquipment = 105003,
		/// <summary>
		/// Оборудование учебное
		/// </summary>
		[CodeAndDescription("0105004", "Оборудование учебное")]
		EducationalEquipment = 105004,
		/// <summary>
		/// Инвентарь спортивный
		/// </summary>
		[CodeAndDescription("0105005", "Инвентарь спортивный")]
		SportsEquipment = 105005,
		/// <summary>
		/// Инвентарь для театрально-зрелищных учреждений и учреждений культуры
		/// </summary>
		[CodeAndDescription("0105006", "Инвентарь для театрально-зрелищных учреждений и учреждений культуры")]
		TheaterAndCulturalInstitutionsEquipment = 105006,
		/// <summary>
		/// Часы (кроме специальных)
		/// </summary>
		[CodeAndDescription("0105007", "Часы (кроме специальных)")]
		WatchesExceptSpecial = 105007,
		/// <summary>
		/// Тара функциональная, емкости, контейнеры
		/// </summary>
		[CodeAndDescription("0105008", "Тара функциональная, емкости, контейнеры")]
		FunctionalContainersTanksContainers = 105008,
		/// <summary>
		/// Инвентарь хозяйственно-бытового назначения
		/// </summary>
		[CodeAndDescription("0105009", "Инвентарь хозяйственно-бытового назначения")]
		HouseholdInventory = 105009,
		/// <summary>
		/// Средства транспортные
		/// </summary>
		[CodeAndDescription("0106", "Средства транспортные")]
		TransportVehicles = 106,
		/// <summary>
		/// Мотоциклы, мотороллеры, мопеды и прицепы к ним
		/// </summary>
		[CodeAndDescription("0106001", "Мотоциклы, мотороллеры, мопеды и прицепы к ним")]
		MotorcyclesScootersMopedsAndTrailers = 106001,
		/// <summary>
		/// Аппараты летательные космические
		/// </summary>
		[CodeAndDescription("0106002", "Аппараты летательные космические")]
		SpaceAircraft = 106002,
		/// <summary>
		/// Велосипеды и коляски инвалидные
		/// </summary>
		[CodeAndDescription("0106003", "Велосипеды и коляски инвалидные")]
		BicyclesAndWheelchairs = 106003,
		/// <summary>
		/// Прицепы и полуприцепы, фургоны
		/// </summary>
		[CodeAndDescription("0106004", "Прицепы и полуприцепы, фургоны")]
		TrailersSemiTrailersVans = 106004,
		/// <summary>
		/// Суда спортивные, туристские и прогулочные, водно-моторный транспорт
		/// </summary>
		[CodeAndDescription("0106005", "Суда спортивные, туристские и прогулочные, водно-моторный транспорт")]
		SportsTouristBoatsAndWaterMotorTransport = 106005,
		/// <summary>
		/// Средства транспортные железнодорожные
		/// </summary>
		[CodeAndDescription("0106006", "Средства транспортные железнодорожные")]
		RailwayTransport = 106006,
		/// <summary>
		/// Аппараты летательные воздушные
		/// </summary>
		[CodeAndDescription("0106007", "Аппараты летательные воздушные")]
		AirAircraft = 106007,
		/// <summary>
		/// Автомобили
		/// </summary>
		[CodeAndDescription("0106008", "Автомобили")]
		Cars = 106008,
		/// <summary>
		/// Суда торговые и пассажирские
		/// </summary>
		[CodeAndDescription("0106009", "Суда торговые и пассажирские")]
		CommercialAndPassengerShips = 106009,
		/// <summary>
		/// Средства транспортные прочие, не включенные в другие группировки
		/// </summary>
		[CodeAndDescription("0106010", "Средства транспортные прочие, не включенные в другие группировки")]
		OtherTransportVehicles = 106010,
		/// <summary>
		/// Автобусы, микроавтобусы
		/// </summary>
		[CodeAndDescription("0106011", "Автобусы, микроавтобусы")]
		BusesMinibuses = 106011,
		/// <summary>
		/// Автозапчасти и сопутствующие товары
		/// </summary>
		[CodeAndDescription("0106012", "Автозапчасти и сопутствующие товары")]
		AutoPartsAndRelatedGoods = 106012,
		/// <summary>
		/// Специализированная техника
		/// </summary>
		[CodeAndDescription("0106013", "Специализированная техника")]
		SpecializedEquipment = 106013,
		/// <summary>
		/// Животноводство. Растениеводство
		/// </summary>
		[CodeAndDescription("0107", "Животноводство. Растениеводство")]
		LivestockFarmingAndCropProduction = 107,
		/// <summary>
		/// Животные звероферм
		/// </summary>
		[CodeAndDescription("0107001", "Животные звероферм")]
		FurFarmAnimals = 107001,
		/// <summary>
		/// Продукция скотоводства
		/// </summary>
		[CodeAndDescription("0107002", "Продукция скотоводства")]
		CattleProducts = 107002,
		/// <summary>
		/// Животные зоопарков, цирков, служебные собаки
		/// </summary>
		[CodeAndDescription("0107003", "Животные зоопарков, цирков, служебные собаки")]
		ZooCircusAnimalsAndServiceDogs = 107003,
		/// <summary>
		/// Продукция птицеводства
		/// </summary>
		[CodeAndDescription("0107004", "Продукция птицеводства")]
		PoultryProducts = 107004,
		/// <summary>
		/// Продукция овцеводства, козоводства, кролиководства, коневодства, оленеводства, верблюдоводства
		/// </summary>
		[CodeAndDescription("0107005", "Продукция овцеводства, козоводства, кролиководства, коневодства, оленеводства, верблюдоводства")]
		SheepGoatRabbitHorseDeerCamelProducts = 107005,
		/// <summary>
		/// Продукция пчеловодства, шмелеводства, шелководства
		/// </summary>
		[CodeAndDescription("0107006", "Продукция пчеловодства, шмелеводства, шелководства")]
		BeekeepingBumblebeeKeepingSericultureProducts = 107006,
		/// <summary>
		/// Продукция рыбоводства
		/// </summary>
		[CodeAndDescription("0107007", "Продукция рыбоводства")]
		FishFarmingProducts = 107007,
		/// <summary>
		/// Удобрения растительного происхождения
		/// </summary>
		[CodeAndDescription("0107008", "Удобрения растительного происхождения")]
		PlantBasedFertilizers = 107008,
		/// <summary>
		/// Корма растительные
		/// </summary>
		[CodeAndDescription("0107009", "Корма растительные")]
		PlantFeeds = 107009,
		/// <summary>
		/// Растения. Луковицы, семена, саженцы, насаждения многолетние, культуры
		/// </summary>
		[CodeAndDescription("0107010", "Растения. Луковицы, семена, саженцы, насаждения многолетние, культуры")]
		PlantsBulbsSeedsSeedlingsPerennialPlantationsCrops = 107010,
		/// <summary>
		/// Природные активы
		/// </summary>
		[CodeAndDescription("0108", "Природные активы")]
		NaturalAssets = 108,
		/// <summary>
		/// Земельные участки
		/// </summary>
		[CodeAndDescription("0108001", "Земельные участки")]
		LandPlots = 108001,
		/// <summary>
		/// Участки недр
		/// </summary>
		[CodeAndDescription("0108002", "Участки недр")]
		SubsoilPlots = 108002,
		/// <summary>
		/// Естественные биологические и водные ресурсы
		/// </summary>
		[CodeAndDescription("0108003", "Естественные биологические и водные ресурсы")]
		NaturalBiologicalAndWaterResources = 108003,
		/// <summary>
		/// Сырье. Материалы для производства. Продукция промышленных производств
		/// </summary>
		[CodeAndDescription("0109", "Сырье. Материалы для производства. Продукция промышленных производств")]
		RawMaterialsProductionMaterialsIndustrialProducts = 109,
		/// <summary>
		/// Сырье топливно-энергетическое
		/// </summary>
		[CodeAndDescription("0109001", "Сырье топливно-энергетическое")]
		FuelAndEnergyRawMaterials = 109001,
		/// <summary>
		/// Сырье минеральное
		/// </summary>
		[CodeAndDescription("0109002", "Сырье минеральное")]
		MineralRawMaterials = 109002,
		/// <summary>
		/// Сырье органическое
		/// </summary>
		[CodeAndDescription("0109003", "Сырье органическое")]
		OrganicRawMaterials = 109003,
		/// <summary>
		/// Сырье искусственное и синтетическое
		/// </summary>
		[CodeAndDescription("0109004", "Сырье искусственное и синтетическое")]
		ArtificialAndSyntheticRawMaterials = 109004,
		/// <summary>
		/// Сырье вторичное. Отходы. Лом
		/// </summary>
		[CodeAndDescription("0109005", "Сырье вторичное. Отходы. Лом")]
		SecondaryRawMaterialsWasteScrap = 109005,
		/// <summary>
		/// Материалы для упаковки и хранения
		/// </summary>
		[CodeAndDescription("0109006", "Материалы для упаковки и хранения")]
		PackagingAndStorageMaterials = 109006,
		/// <summary>
		/// Материалы текстильные. Кожа. Фурнитура
		/// </summary>
		[CodeAndDescription("0109007", "Материалы текстильные. Кожа. Фурнитура")]
		TextileMaterialsLeatherAccessories = 109007,
		/// <summary>
		/// Полимерные материалы и изделия. Асбестотехнические изделия
		/// </summary>
		[CodeAndDescription("0109008", "Полимерные материалы и изделия. Асбестотехнические изделия")]
		PolymerMaterialsAndProductsAsbestosTechnicalProducts = 109008,
		/// <summary>
		/// Строительные материалы кроме железобетонных конструкций
		/// </summary>
		[CodeAndDescription("0109009", "Строительные материалы кроме железобетонных конструкций")]
		ConstructionMaterialsExceptReinforcedConcreteStructures = 109009,
		/// <summary>
		/// Материалы лакокрасочные, полупродукты, кино-, фото- и магнитные материалы и товары бытовой химии
		/// </summary>
		[CodeAndDescription("0109010", "Материалы лакокрасочные, полупродукты, кино-, фото- и магнитные материалы и товары бытовой химии")]
		PaintMaterialsSemiProductsPhotoMagneticMaterialsAndHouseholdChemicals = 109010,
		/// <summary>
		/// Чугун, ферросплавы, лигатуры, сталь
		/// </summary>
		[CodeAndDescription("0109011", "Чугун, ферросплавы, лигатуры, сталь")]
		CastIronFerroalloysLigaturesSteel = 109011,
		/// <summary>
		/// Металлоизделия промышленного назначения. Металлопродукция. Металлопрокат. Арматура трубопроводная
		/// </summary>
		[CodeAndDescription("0109012", "Металлоизделия промышленного назначения. Металлопродукция. Металлопрокат. Арматура трубопроводная")]
		IndustrialMetalProductsMetalProductsMetalRollingPipelineFittings = 109012,
		/// <summary>
		/// Прокат цветных металлов
		/// </summary>
		[CodeAndDescription("0109013", "Прокат цветных металлов")]
		NonFerrousMetalRolling = 109013,
		/// <summary>
		/// Реактивы химические и вещества высокочистые
		/// </summary>
		[CodeAndDescription("0109014", "Реактивы химические и вещества высокочистые")]
		ChemicalReagentsAndHighPuritySubstances = 109014,
		/// <summary>
		/// Продукция целлюлозно-бумажной промышленности
		/// </summary>
		[CodeAndDescription("0109015", "Продукция целлюлозно-бумажной промышленности")]
		PulpAndPaperIndustryProducts = 109015,
		/// <summary>
		/// Продукция лесозаготовительной и лесопильно-деревообрабатывающей промышленности, фанерного производства
		/// </summary>
		[CodeAndDescription("0109016", "Продукция лесозаготовительной и лесопильно-деревообрабатывающей промышленности, фанерного производства")]
		LoggingAndWoodProcessingIndustryProductsPlywoodProduction = 109016,
		/// <summary>
		/// Продукция химического и нефтяного машиностроения
		/// </summary>
		[CodeAndDescription("0109017", "Продукция химического и нефтяного машиностроения")]
		ChemicalAndPetroleumEngineeringProducts = 109017,
		/// <summary>
		/// Продукция общемашиностроительного применения
		/// </summary>
		[CodeAndDescription("0109018", "Продукция общемашиностроительного применения")]
		GeneralEngineeringProducts = 109018,
		/// <summary>
		/// Взрывные устройства и взрывчатые вещества народнохозяйственного назначения
		/// </summary>
		[CodeAndDescription("0109019", "Взрывные устройства и взрывчатые вещества народнохозяйственного назначения")]
		ExplosiveDevicesAndIndustrialExplosives = 109019,
		/// <summary>
		/// Химико-фармацевтическое сырье, продукция медицинского назначения
		/// </summary>
		[CodeAndDescription("0109020", "Химико-фармацевтическое сырье, продукция медицинского назначения")]
		ChemicalPharmaceuticalRawMaterialsMedicalProducts = 109020,
		/// <summary>
		/// Товары народного потребления
		/// </summary>
		[CodeAndDescription("0110", "Товары народного потребления")]
		ConsumerGoods = 110,
		/// <summary>
		/// Аудио-видео-фото техника и комплектующие
		/// </summary>
		[CodeAndDescription("0110001", "Аудио-видео-фото техника и комплектующие")]
		AudioVideoPhotoEquipmentAndComponents = 110001,
		/// <summary>
		/// Бытовая химия, моющие средства
		/// </summary>
		[CodeAndDescription("0110002", "Бытовая химия, моющие средства")]
		HouseholdChemicalsCleaningProducts = 110002,
		/// <summary>
		/// Галантерея, сувениры, подарки
		/// </summary>
		[CodeAndDescription("0110003", "Галантерея, сувениры, подарки")]
		HaberdasherySouvenirsGifts = 110003,
		/// <summary>
		/// Зоотовары
		/// </summary>
		[CodeAndDescription("0110004", "Зоотовары")]
		PetSupplies = 110004,
		/// <summary>
		/// Игрушки, игры
		/// </summary>
		[CodeAndDescription("0110005", "Игрушки, игры")]
		ToysGames = 110005,
		/// <summary>
		/// Канцелярские товары, офисные принадлежности
		/// </summary>
		[CodeAndDescription("0110006", "Канцелярские товары, офисные принадлежности")]
		StationeryOfficeSupplies = 110006,
		/// <summary>
		/// Ковры, паласы
		/// </summary>
		[CodeAndDescription("0110007", "Ковры, паласы")]
		CarpetsRugs = 110007,
		/// <summary>
		/// Мебель и комплектующие
		/// </summary>
		[CodeAndDescription("0110008", "Мебель и комплектующие")]
		FurnitureAndComponents = 110008,
		/// <summary>
		/// Обувь
		/// </summary>
		[CodeAndDescription("0110009", "Обувь")]
		Footwear = 110009,
		/// <summary>
		/// Одежда, спецодежда
		/// </summary>
		[CodeAndDescription("0110010", "Одежда, спецодежда")]
		ClothingWorkwear = 110010,
		/// <summary>
		/// Оптические приборы
		/// </summary>
		[CodeAndDescription("0110011", "Оптические приборы")]
		OpticalInstruments = 110011,
		/// <summary>
		/// Парфюмерия, косметика, средства гигиены
		/// </summary>
		[CodeAndDescription("0110012", "Парфюмерия, косметика, средства гигиены")]
		PerfumesCosmeticsHygieneProducts = 110012,
		/// <summary>
		/// Печатная, рекламная продукция
		/// </summary>
		[CodeAndDescription("0110013", "Печатная, рекламная продукция")]
		PrintedAdvertisingProducts = 110013,
		/// <summary>
		/// Текстиль для дома. Постельные принадлежности, полотенца
		/// </summary>
		[CodeAndDescription("0110014", "Текстиль для дома. Постельные принадлежности, полотенца")]
		HomeTextilesBeddingTowels = 110014,
		/// <summary>
		/// Посуда, сопутствующие товары
		/// </summary>
		[CodeAndDescription("0110015", "Посуда, сопутствующие товары")]
		TablewareRelatedGoods = 110015,
		/// <summary>
		/// Прочие товары
		/// </summary>
		[CodeAndDescription("0110016", "Прочие товары")]
		OtherGoods = 110016,
		/// <summary>
		/// Растения, цветы, сопутствующие товары
		/// </summary>
		[CodeAndDescription("0110017", "Растения, цветы, сопутствующие товары")]
		PlantsFlowersRelatedGoods = 110017,
		/// <summary>
		/// Ткани, фурнитура
		/// </summary>
		[CodeAndDescription("0110018", "Ткани, фурнитура")]
		FabricsAccessories = 110018,
		/// <summary>
		/// Товары для дачи, сада
		/// </summary>
		[CodeAndDescription("0110019", "Товары для дачи, сада")]
		CottageGardenGoods = 110019,
		/// <summary>
		/// Карнизы, гардины, жалюзи
		/// </summary>
		[CodeAndDescription("0110020", "Карнизы, гардины, жалюзи")]
		CornicesCurtainsBlinds = 110020,
		/// <summary>
		/// Книги, предметы искусства, издания
		/// </summary>
		[CodeAndDescription("0110021", "Книги, предметы искусства, издания")]
		BooksArtItemsPublications = 110021,
		/// <summary>
		/// Продукция пищевой промышленности
		/// </summary>
		[CodeAndDescription("0110022", "Продукция пищевой промышленности")]
		FoodIndustryProducts = 110022,
		/// <summary>
		/// Нематериальные активы
		/// </summary>
		[CodeAndDescription("02", "Нематериальные активы")]
		IntangibleAssets = 2,
		/// <summary>
		/// Оригинальные произведения развлекательного жанра, литературы или искусства
		/// </summary>
		[CodeAndDescription("0201", "Оригинальные произведения развлекательного жанра, литературы или искусства")]
		OriginalEntertainmentLiteraryOrArtWorks = 201,
		/// <summary>
		/// Компьютерное программное обеспечение
		/// </summary>
		[CodeAndDescription("0202", "Компьютерное программное обеспечение")]
		ComputerSoftware = 202,
		/// <summary>
		/// Базы данных
		/// </summary>
		[CodeAndDescription("0202001", "Базы данных")]
		Databases = 202001,
		/// <summary>
		/// Системные и прикладные программные средства
		/// </summary>
		[CodeAndDescription("0202002", "Системные и прикладные программные средства")]
		SystemAndApplicationSoftware = 202002,
		/// <summary>
		/// Наукоемкие промышленные технологии
		/// </summary>
		[CodeAndDescription("0203", "Наукоемкие промышленные технологии")]
		HighTechIndustrialTechnologies = 203,
		/// <summary>
		/// Наукоемкие промышленные технологии в области электронной техники
		/// </summary>
		[CodeAndDescription("0203001", "Наукоемкие промышленные технологии в области электронной техники")]
		HighTechElectronicsTechnologies = 203001,
		/// <summary>
		/// Наукоемкие промышленные технологии в области спецхимии
		/// </summary>
		[CodeAndDescription("0203002", "Наукоемкие промышленные технологии в области спецхимии")]
		HighTechSpecialChemistryTechnologies = 203002,
		/// <summary>
		/// Биотехнологии
		/// </summary>
		[CodeAndDescription("0203003", "Биотехнологии")]
		Biotechnologies = 203003,
		/// <summary>
		/// Наукоемкие промышленные технологии в области ракетно-космической техники
		/// </summary>
		[CodeAndDescription("0203004", "Наукоемкие промышленные технологии в области ракетно-космической техники")]
		HighTechRocketSpaceTechnologies = 203004,
		/// <summary>
		/// Наукоемкие промышленные технологии в области атомной техники
		/// </summary>
		[CodeAndDescription("0203005", "Наукоемкие промышленные технологии в области атомной техники")]
		HighTechNuclearTechnologies = 203005,
		/// <summary>
		/// Наукоемкие промышленные технологии в области судостроения
		/// </summary>
		[CodeAndDescription("0203006", "Наукоемкие промышленные технологии в области судостроения")]
		HighTechShipbuildingTechnologies = 203006,
		/// <summary>
		/// Наукоемкие промышленные технологии в области радиотехники и средств связи
		/// </summary>
		[CodeAndDescription("0203007", "Наукоемкие промышленные технологии в области радиотехники и средств связи")]
		HighTechRadioAndCommunicationTechnologies = 203007,
		/// <summary>
		/// Наукоемкие промышленные технологии в прочих областях
		/// </summary>
		[CodeAndDescription("0203008", "Наукоемкие промышленные технологии в прочих областях")]
		HighTechOtherTechnologies = 203008,
		/// <summary>
		/// Наукоемкие промышленные технологии в области авиастроения и авиационной техники
		/// </summary>
		[CodeAndDescription("0203009", "Наукоемкие промышленные технологии в области авиастроения и авиационной техники")]
		HighTechAircraftTechnologies = 203009,
		/// <summary>
		/// Геологоразведочные работы
		/// </summary>
		[CodeAndDescription("0204", "Геологоразведочные работы")]
		GeologicalExploration = 204,
		/// <summary>
		/// Нематериальные основные фонды прочие
		/// </summary>
		[CodeAndDescription("0205", "Нематериальные основные фонды прочие")]
		OtherIntangibleFixedAssets = 205,
		/// <summary>
		/// Секреты производства (ноу-хау)
		/// </summary>
		[CodeAndDescription("0205001", "Секреты производства (ноу-хау)")]
		ProductionSecretsKnowHow = 205001,
		/// <summary>
		/// Патенты
		/// </summary>
		[CodeAndDescription("0205002", "Патенты")]
		Patents = 205002,
		/// <summary>
		/// Торговые знаки
		/// </summary>
		[CodeAndDescription("0205003", "Торговые знаки")]
		Trademarks = 205003,
		/// <summary>
		/// Топологии интегральных микросхем
		/// </summary>
		[CodeAndDescription("0205004", "Топологии интегральных микросхем")]
		IntegratedCircuitTopologies = 205004,
		/// <summary>
		/// Финансовые активы
		/// </summary>
		[CodeAndDescription("03", "Финансовые активы")]
		FinancialAssets = 3,
		/// <summary>
		/// Права требования на краткосрочные долговые обязательства (дебиторская задолженность)
		/// </summary>
		[CodeAndDescription("0301", "Права требования на краткосрочные долговые обязательства (дебиторская задолженность)")]
		ShortTermDebtClaimRights = 301,
		/// <summary>
		/// Ценные бумаги
		/// </summary>
		[CodeAndDescription("0302", "Ценные бумаги")]
		Securities = 302,
		/// <summary>
		/// Титулы собственности на капитал
		/// </summary>
		[CodeAndDescription("0303", "Титулы собственности на капитал")]
		CapitalOwnershipTitles = 303,
		/// <summary>
		/// Уступка требований по кредитным обязательствам
		/// </summary>
		[CodeAndDescription("0304", "Уступка требований по кредитным обязательствам")]
		CreditObligationClaimAssignment = 304,
		/// <summary>
		/// Имущественные активы
		/// </summary>
		[CodeAndDescription("04", "Имущественные активы")]
		PropertyAssets = 4,
		/// <summary>
		/// Права долевой собственности
		/// </summary>
		[CodeAndDescription("0401", "Права долевой собственности")]
		SharedOwnershipRights = 401,
		/// <summary>
		/// Вещные права на имущество
		/// </summary>
		[CodeAndDescription("0402", "Вещные права на имущество")]
		PropertyRights = 402,
		/// <summary>
		/// Право хозяйственного ведения имуществом
		/// </summary>
		[CodeAndDescription("0402001", "Право хозяйственного ведения имуществом")]
		EconomicManagementRight = 402001,
		/// <summary>
		/// Право оперативного управления имуществом
		/// </summary>
		[CodeAndDescription("0402002", "Право оперативного управления имуществом")]
		OperationalManagementRight = 402002,
		/// <summary>
		/// Право пожизненного наследуемого владения земельным участком
		/// </summary>
		[CodeAndDescription("0402003", "Право пожизненного наследуемого владения земельным участком")]
		LifetimeInheritableLandPossession = 402003,
		/// <summary>
		/// Право постоянного (бессрочного) пользования земельным участком
		/// </summary>
		[CodeAndDescription("0402004", "Право постоянного (бессрочного) пользования земельным участком")]
		PermanentLandUseRight = 402004,
		/// <summary>
		/// Сервитут
		/// </summary>
		[CodeAndDescription("0402005", "Сервитут")]
		Servitude = 402005,
		/// <summary>
		/// Право аренды
		/// </summary>
		[CodeAndDescription("0402006", "Право аренды")]
		LeaseRight = 402006,
		/// <summary>
		/// Уступка требований по кредитным обязательствам с залоговым имуществом
		/// </summary>
		[CodeAndDescription("0403", "Уступка требований по кредитным обязательствам с залоговым имуществом")]
		SecuredCreditObligationClaimAssignment = 403,
		/// <summary>
		/// Прочее
		/// </summary>
		[CodeAndDescription("99", "Прочее")]
		Other = 99,
	}
}
