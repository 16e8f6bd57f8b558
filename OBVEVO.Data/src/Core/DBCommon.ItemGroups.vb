Imports OBVEVO.Common.CS.DataMap

''' <summary>
''' Groups of the bankruptcy estate (ItemGroup rows of the system groups). Each member carries
''' the fixed id of its row, which is not always its value: GetGuid reads EnumGuid first.
''' </summary>
Partial Module DBCommon

    ''' <summary>System groups of the estate of an organisation (and the citizen's groups 22-28 seen from it).</summary>
    Public Enum SystemItemGroups
        ''' <summary>No system group: a user group (GetItemGroup).</summary>
        None = 0
        <CodeAndDescription("ShowAll", "ShowAll"), EnumGuid("{00000001-0000-0000-0000-000000000000}")>
        ShowAll = 1
        <CodeAndDescription("Buildings", "Здания"), EnumGuid("{00000002-0000-0000-0000-000000000000}")>
        Buildings = 2
        <CodeAndDescription("Constructions", "Сооружения"), EnumGuid("{00000003-0000-0000-0000-000000000000}")>
        Constructions = 3
        <CodeAndDescription("Transport", "Транспортные средства"), EnumGuid("{00000004-0000-0000-0000-000000000000}")>
        Transport = 4
        <CodeAndDescription("Equipment", "Машины и оборудование"), EnumGuid("{00000005-0000-0000-0000-000000000000}")>
        Equipment = 5
        <CodeAndDescription("Others", "Прочие"), EnumGuid("{00000006-0000-0000-0000-000000000000}")>
        Others = 6
        <CodeAndDescription("IntangibleAssets", "Нематериальные активы"), EnumGuid("{00000007-0000-0000-0000-000000000000}")>
        IntangibleAssets = 7
        <CodeAndDescription("LongInvestments", "Долгосрочные финансовые вложения"), EnumGuid("{00000008-0000-0000-0000-000000000000}")>
        LongInvestments = 8
        <CodeAndDescription("Resources", "Запасы"), EnumGuid("{00000009-0000-0000-0000-000000000000}")>
        Resources = 9
        <CodeAndDescription("ShortInvestments", "Краткосрочные финансовые вложения"), EnumGuid("{0000000A-0000-0000-0000-000000000000}")>
        ShortInvestments = 10
        <CodeAndDescription("NDS", "НДС (Налог на добавленную стоимость)"), EnumGuid("{0000000B-0000-0000-0000-000000000000}")>
        NDS = 11
        <CodeAndDescription("CashAssets", "Денежные средства"), EnumGuid("{0000000C-0000-0000-0000-000000000000}")>
        CashAssets = 12
        <CodeAndDescription("IncomplConstr", "Незавершенное строительство"), EnumGuid("{0000000D-0000-0000-0000-000000000000}")>
        IncomplConstr = 13
        <CodeAndDescription("IncomplProduct", "Незавершенное производство"), EnumGuid("{0000000E-0000-0000-0000-000000000000}")>
        IncomplProduct = 14
        <CodeAndDescription("DeptorsDebt", "Дебиторская задолженность"), EnumGuid("{0000000F-0000-0000-0000-000000000000}")>
        DeptorsDebt = 15
        <CodeAndDescription("OS", "Основные средства"), EnumGuid("{00000010-0000-0000-0000-000000000000}")>
        OS = 16
        <CodeAndDescription("FloatingOthers", "Прочие оборотные активы"), EnumGuid("{00000011-0000-0000-0000-000000000000}")>
        FloatingOthers = 17
        <CodeAndDescription("FinishedProduct", "Готовая продукция"), EnumGuid("{00000012-0000-0000-0000-000000000000}")>
        FinishedProduct = 18
        <CodeAndDescription("ExtrafloatingOthers", "Прочие внеоборотные активы"), EnumGuid("{00000013-0000-0000-0000-000000000000}")>
        ExtrafloatingOthers = 19
        <CodeAndDescription("LandPlot", "Земельный участок"), EnumGuid("{00000014-0000-0000-0000-000000000000}")>
        LandPlot = 20
        <CodeAndDescription("InsulatedSpace", "Изолированное помещение"), EnumGuid("{00000015-0000-0000-0000-000000000000}")>
        InsulatedSpace = 21
        <CodeAndDescription("RealEstate", "Недвижимое имущество"), EnumGuid("{00000016-0000-0000-0000-000000000000}")>
        RealEstate = 22
        <CodeAndDescription("Movable", "Движимое имущество"), EnumGuid("{00000017-0000-0000-0000-000000000000}")>
        Movable = 23
        <CodeAndDescription("CashAssets2", "Денежные средства2"), EnumGuid("{00000018-0000-0000-0000-000000000000}")>
        CashAssets2 = 24
        <CodeAndDescription("Stock", "Акции и иное учатсие в коммерческих организациях"), EnumGuid("{00000019-0000-0000-0000-000000000000}")>
        Stock = 25
        <CodeAndDescription("OtherSecurities", "Иные ценные бумаги"), EnumGuid("{0000001A-0000-0000-0000-000000000000}")>
        OtherSecurities = 26
        <CodeAndDescription("ValuableProperty", "Ценное имущество"), EnumGuid("{0000001B-0000-0000-0000-000000000000}")>
        ValuableProperty = 27
        <CodeAndDescription("IntellectualPropertyRights", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации"), EnumGuid("{0000001D-0000-0000-0000-000000000000}")>
        IntellectualPropertyRights = 28
        ''' <summary>
        ''' The groups of the manager's own work on the estate (verification of the property,
        ''' claims, transactions contested in court), left out of the lists of groups the items are
        ''' imported into; no system row stands for them in the schema.
        ''' </summary>
        <CodeAndDescription("mcVerification", "Проверка"), EnumGuid("{0000001E-0000-0000-0000-000000000000}")>
        mcVerification = 29
        <CodeAndDescription("mcPretensions", "Претензии"), EnumGuid("{0000001F-0000-0000-0000-000000000000}")>
        mcPretensions = 30
        <CodeAndDescription("mcTransactionsCourt", "Сделки, оспариваемые в суде"), EnumGuid("{00000020-0000-0000-0000-000000000000}")>
        mcTransactionsCourt = 31
        ''' <summary>
        ''' The groups the document props dialog (FormChangeProps) offers or leaves out for the
        ''' item-group variables: the rights of long-term lease, the project's other items, and the
        ''' receivables by kind with the creditors' demands and the estate's composition; no system
        ''' row stands for them in the schema.
        ''' </summary>
        <CodeAndDescription("LongTermLeaseholdOther", "Права долгосрочной аренды, прочие"), EnumGuid("{00000021-0000-0000-0000-000000000000}")>
        LongTermLeaseholdOther = 32
        <CodeAndDescription("ProjectOther", "Прочее"), EnumGuid("{00000022-0000-0000-0000-000000000000}")>
        ProjectOther = 33
        <CodeAndDescription("Current", "Текущая"), EnumGuid("{00000023-0000-0000-0000-000000000000}")>
        Current = 34
        <CodeAndDescription("CurrentSuspect", "Текущая, сомнительная"), EnumGuid("{00000024-0000-0000-0000-000000000000}")>
        CurrentSuspect = 35
        <CodeAndDescription("Suspect", "Сомнительная"), EnumGuid("{00000025-0000-0000-0000-000000000000}")>
        Suspect = 36
        <CodeAndDescription("Obviously", "Безнадежная"), EnumGuid("{00000026-0000-0000-0000-000000000000}")>
        Obviously = 37
        <CodeAndDescription("Doubtful", "Спорная"), EnumGuid("{00000027-0000-0000-0000-000000000000}")>
        Doubtful = 38
        <CodeAndDescription("CreditorDemand", "Требования кредиторов"), EnumGuid("{00000028-0000-0000-0000-000000000000}")>
        CreditorDemand = 39
        <CodeAndDescription("ConcursItemSost", "Состав конкурсной массы"), EnumGuid("{00000029-0000-0000-0000-000000000000}")>
        ConcursItemSost = 40
        ''' <summary>
        ''' The groups the estate texts of the reports (100 KMObjectsText) pick their wording by; no
        ''' system row stands for them in the schema. They follow the document props dialog's groups (32–40); 41 is skipped: its id is ConcursItemSost's.
        ''' </summary>
        Pledge = 42
        TransportRetraining = 43
        OfficeEquipmentRetraining = 44
        TechEquipmentRetraining = 45
        Livestock = 46
        Vehicles = 47
        Stocks = 48
        StocksOther = 49
        RealEstateIncome = 50
        RealEstateWealth = 51
        RealEstatePledge = 52
        TechEquipment = 53
        Standing = 54
        OfficeEquipment = 55
        Transport_retraining = 56
        BankDepositeAccounts = 57
        ''' <summary>
        ''' The citizen's receivables (the personal group 0000001C) and the groups the data-mart exposure
        ''' sorts the estate by (026 ProcedureExposureSource); no system row stands for the latter in the schema.
        ''' </summary>
        <CodeAndDescription("Receivables", "Дебиторская задолженность"), EnumGuid("{0000001C-0000-0000-0000-000000000000}")>
        Receivables = 58
        <CodeAndDescription("ConditionallyEstate", "Недвижимое имущество (условно-ликвидное)")>
        ConditionallyEstate = 59
        <CodeAndDescription("SubconditionallyEstate", "Недвижимое имущество (подгруппа условно-ликвидного)")>
        SubconditionallyEstate = 60
        <CodeAndDescription("IlliquidEstate", "Недвижимое имущество (неликвидное)")>
        IlliquidEstate = 61
        <CodeAndDescription("SubIlliquidEstate", "Недвижимое имущество (подгруппа неликвидного)")>
        SubIlliquidEstate = 62
        <CodeAndDescription("Illiquid", "Неликвидные")>
        Illiquid = 63
        <CodeAndDescription("ConditionallyLiquid", "Условно-ликвидные")>
        ConditionallyLiquid = 64
        <CodeAndDescription("ApprovedExpenses", "Утвержденные расходы")>
        ApprovedExpenses = 65
        <CodeAndDescription("ConditionalReceivables", "Условная дебиторская задолженность")>
        ConditionalReceivables = 66
        <CodeAndDescription("AdditionalDocumentation", "Дополнительная документация")>
        AdditionalDocumentation = 67
        <CodeAndDescription("AdditionalMaterials", "Дополнительные материалы")>
        AdditionalMaterials = 68
        ''' <summary>
        ''' The groups the report of a citizen's estate (117 AssetReportBuilder) leaves out of the estate's
        ''' groups (the citizen's own property root) and reports without units (movement expenses); no
        ''' system row stands for them in the schema.
        ''' </summary>
        <CodeAndDescription("PERSONAL", "Имущество гражданина")>
        PERSONAL = 69
        <CodeAndDescription("MOVEMENT_EXPENSES", "Расходы на перемещение")>
        MOVEMENT_EXPENSES = 70
        ''' <summary>
        ''' The subgroups of a citizen's movable and real property whose excluded items 117's
        ''' ExcludedItemsReportBuilder describes with year and quantity, or with the real-estate data;
        ''' no system row stands for them in the schema.
        ''' </summary>
        Вода_надводная = 71
        Вода_подводная = 72
        Самоходные_машины_и_прицепы_к_ним_Прочее = 73
        Спецтехника = 74
        Транспорт_легковой = 75
        Транспорт_спец = 76
        Транспорт_грузовой = 77
        Здание_сооружение = 78
        Земельный_участок = 79
        Жилое = 80
        Помещение = 81
        ''' <summary>The property complex the citizen's property report files as real estate (117 PersonalPropertyData); no system row stands for it in the schema.</summary>
        <CodeAndDescription("PropertyComplex", "Имущественный комплекс")>
        PropertyComplex = 82
        ''' <summary>The groups the financial analysis leaves out of the debtor's assets (032 InfoAboutTheFAConditionController); no system row stands for them in the schema.</summary>
        CargoDDS = 83
        InvestmensPropertyDDS = 84
        ''' <summary>
        ''' The deposit groups whose items the action log describes by name, sum and currency only (032 ActionLogHelper);
        ''' no system row stands for them in the schema, and their numbers are fixed by nothing else.
        ''' </summary>
        DEPOSITFINANCIAL = 85
        DEPOSITSECURITIES = 86
        ''' <summary>
        ''' The groups the FNS export (102) names that no other member stands for: non-current stock,
        ''' property rights, deferred tax assets and rights of claim (kept apart from the receivables);
        ''' no system row stands for them in the schema.
        ''' </summary>
        <CodeAndDescription("Внеоборотные_ТМЦ", "Внеоборотные ТМЦ")>
        Внеоборотные_ТМЦ = 87
        <CodeAndDescription("Имущественные_права", "Имущественные права")>
        Имущественные_права = 88
        <CodeAndDescription("Отложенные_налоговые_активы", "Отложенные налоговые активы")>
        Отложенные_налоговые_активы = 89
        <CodeAndDescription("Права__требования", "Права требования")>
        Права__требования = 90
        ''' <summary>
        ''' Groups only 140's forms name (the claim form's movables, the citizen's bankruptcy report's priced-by-sum
        ''' objects, the item form's and the property form's left-out groups); no system row stands for them in the
        ''' schema, and their ids (from the value) collide with no EnumGuid.
        ''' </summary>
        Airplanes = 92
        Safes = 93
        ИнойОбъектБалансовойСтоимостьюНаБалансе = 94
        Income = 95
        cgStandard = 96
        ''' <summary>
        ''' The subgroups of a citizen's movable and real property the collateral selection (032
        ''' SelectionCollateralPropertyController) describes with year and quantity, or with the address; no system
        ''' row stands for them in the schema. 101 and 102 are skipped: their ids are the citizen's securities' and digital assets'.
        ''' </summary>
        JewelryAndMetal = 97
        OtherProperty = 98
        GunsSportingWeaponCells = 99
        DogsAndAnimals = 100
        RigsForLoading = 103
        AgriculturalMachinery = 104
        Sailing = 105
        SportCare = 106
        Apartment = 107
        Dwelling = 108
        ProductionFacility = 109
        House = 110
        ' The estate sections the procedure export (104 ExportProcedureController.ExportKM) writes apart
        ' from the estate's items; no system row stands for them in the schema, and their ids (from the
        ' value) collide with no EnumGuid.
        [Property] = 111
        RecordableProperty = 112
        Deputy = 113
        NotOnFinancialState = 114
        ProvableInventory = 115
        ImprovableRealty = 116
        NotImprovableRealty = 117
        BankLnvestAll = 118
        BankLnvestFin = 119
        Statute = 120
        PrivatAirTransport = 121
        Weapon = 122
        OtherMovableAndImmovableProperty = 123
        TheDebtor = 124
        CreditRegistryOfRequestsCreditor = 125
        ' The groups the external management plan (100 VUGenerator) lists the debtor's
        ' premises and land under, and leaves out of the property summary (hidden property for sale,
        ' the analysis' own group, optional documents and items); no system row stands for them in
        ' the schema, and their ids (from the value) collide with no EnumGuid.
        PropertyPlace = 141
        PropertyPlace_Land = 142
        PropertyPlace_Building = 143
        PropertyPlace_Constructions = 144
        PropertyPlace_TransmissionDevices = 145
        PropertyPlace_MachineCarFleet = 146
        PropertyPlace_MachineEquipment = 147
        PropertyPlace_Unfinished = 148
        PropertyForSaleHidden = 149
        PropertyForAnaliz = 150
        OptDocs = 151
        OptItems = 152
        ' The groups the EFRSB final report (032 ReportGeneration) values at the residual sum beside
        ' Current, and at the assessed value falling back to the residual; no system row stands for them in
        ' the schema, and their ids (from the value) collide with no EnumGuid.
        Non_Current = 153
        ItemNotInMassOnAssessedValue = 154
    End Enum

    ''' <summary>System groups of a citizen's property.</summary>
    Public Enum SystemPersonalItemGroups
        <CodeAndDescription("ImmovableProperty", "Недвижимое имущество"), EnumGuid("{00000016-0000-0000-0000-000000000000}")>
        ImmovableProperty = 1
        <CodeAndDescription("MovableProperty", "Движимое имущество"), EnumGuid("{00000017-0000-0000-0000-000000000000}")>
        MovableProperty = 2
        <CodeAndDescription("Cash", "Денежные средства"), EnumGuid("{00000018-0000-0000-0000-000000000000}")>
        Cash = 3
        <CodeAndDescription("Shares", "Акции и иное участие в коммерческих организациях"), EnumGuid("{00000019-0000-0000-0000-000000000000}")>
        Shares = 4
        <CodeAndDescription("OtherSecurities", "Иные ценные бумаги"), EnumGuid("{0000001A-0000-0000-0000-000000000000}")>
        OtherSecurities = 5
        <CodeAndDescription("ValuableProperty", "Ценное имущество"), EnumGuid("{0000001B-0000-0000-0000-000000000000}")>
        ValuableProperty = 6
        <CodeAndDescription("Receivables", "Дебиторская задолженность"), EnumGuid("{0000001C-0000-0000-0000-000000000000}")>
        Receivables = 7
        <CodeAndDescription("MeansOfIndividualization", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации"), EnumGuid("{0000001D-0000-0000-0000-000000000000}")>
        MeansOfIndividualization = 8
        ''' <summary>
        ''' The citizen's securities under the title the property reports give them (117 and 032
        ''' PersonalPropertyData rename OtherSecurities), and the digital assets the FNS export (102)
        ''' names; no system row stands for them in the schema, and their ids lie beyond both enums'.
        ''' </summary>
        <CodeAndDescription("Ценные_бумаги", "Ценные бумаги"), EnumGuid("{00000065-0000-0000-0000-000000000000}")>
        Ценные_бумаги = 9
        <CodeAndDescription("Цифровые_активы", "Цифровые активы"), EnumGuid("{00000066-0000-0000-0000-000000000000}")>
        Цифровые_активы = 10
    End Enum

End Module

''' <summary>The fixed id of the reference row an enum member stands for, where it differs from the value.</summary>
<AttributeUsage(AttributeTargets.Field)>
Public NotInheritable Class EnumGuidAttribute
    Inherits Attribute

    Public ReadOnly Property Guid As Guid

    Public Sub New(ByVal value As String)
        Guid = New Guid(value)
    End Sub
End Class
