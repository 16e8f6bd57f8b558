using System;
using App.Declension.Extensions;
using Answers;
#region BankruptELROLOR

namespace Interop.Elrolor.Model
{
    #region [EFRS]  https://bankrot.fedresurs.ru/  ( Тип документа )

    /// <summary>
    /// Тип сообщения [ https://bankrot.fedresurs.ru/ XML-схема  2.43 = 19.09.2022 ]
    /// </summary>
    public enum MessageType
    {
        /// <summary>
        /// тип не определен
        /// </summary>
        [EfrsbMessage("")]
        None = -1,


        /// <summary>
        /// Сообщение о судебном акте
        /// </summary>
        [EfrsbMessage("Сообщение о судебном акте")]
        ArbitralDecree = 1,

        /// <summary>
        /// Объявление о проведении торгов
        /// </summary>
        [EfrsbMessage("Объявление о проведении торгов")]
        Auction = 2,

        /// <summary>
        /// Сообщение о собрании кредиторов
        /// </summary>
        [EfrsbMessage("Сообщение о собрании кредиторов")]
        Meeting = 3,

        /// <summary>
        /// Сообщение о результатах проведения собрания кредиторов
        /// </summary>
        [EfrsbMessage("Сообщение о результатах проведения собрания кредиторов")]
        MeetingResult = 4,

        /// <summary>
        /// Уведомление о проведении комитета кредиторов
        /// </summary>
        [EfrsbMessage("Уведомление о проведении комитета кредиторов")]
        Committee = 5,

        /// <summary>
        /// Сообщение о результатах проведения комитета кредиторов
        /// </summary>
        [EfrsbMessage("Сообщение о результатах проведения комитета кредиторов")]
        CommitteeResult = 6,

        /// <summary>
        /// Уведомление о проведении собрания работников, бывших работников должника
        /// </summary>
        [EfrsbMessage("Уведомление о проведении собрания работников, бывших работников должника")]
        MeetingWorker = 7,

        /// <summary>
        /// Сведения о решениях, принятых собранием работников, бывших работников должника
        /// </summary>
        [EfrsbMessage("Сведения о решениях, принятых собранием работников, бывших работников должника")]
        MeetingWorkerResult = 8,

        /// <summary>
        /// Отчет оценщика об оценке имущества должника
        /// </summary>
        [EfrsbMessage("Отчет оценщика об оценке имущества должника")]
        AssessmentReport = 9,

        /// <summary>
        /// Заявление о привлечении контролирующих должника лиц к субсидиарной ответственности
        /// https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [Obsolete]
        DeclarationPersonSubsidiary = 10,

        /// <summary>
        /// Заявление об исполнении обязанности по оплате обязательных платежей
        /// https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [Obsolete]
        ActPersonSubsidiary2 = 11,

        /// <summary>
        /// Сообщение о праве кредитора выбрать способ распоряжения правом требования к субсидиарной ответственности
        /// https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности")]
        CreditorChoiceRightSubsidiary = 12,

        /// <summary>
        /// Уведомление о проведении собрания участников строительства
        /// </summary>
        [EfrsbMessage("Уведомление о проведении собрания участников строительства")]
        MeetingParticipantsBuilding = 13,

        /// <summary>
        /// Сообщение о результатах проведения собрания участников строительства
        /// </summary>
        [EfrsbMessage("Сообщение о результатах проведения собрания участников строительства")]
        MeetingPartBuildResult = 14,

        /// <summary>
        /// Сведения о результатах инвентаризации имущества должника
        /// </summary>
        [EfrsbMessage("Сведения о результатах инвентаризации имущества должника")]
        PropertyInventoryResult = 15,

        /// <summary>
        /// Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства
        /// https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        DeliberateBankruptcy = 16,

        /// <summary>
        /// Объявление о проведении торгов
        /// https://bankrot.fedresurs.ru/XmlSchemas/2.34/AuctionAnnounceData.xsd
        /// </summary>
        [EfrsbMessage("Объявление о проведении торгов")]
        Auction2 = 17,

        /// <summary>
        ///  Сообщение о собрании кредиторов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.34/MeetingData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о собрании кредиторов")]
        Meeting2 = 18,

        /// <summary>
        ///  Уведомление о проведении комитета кредиторов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.34/MeetingData.xsd
        /// </summary>
        [EfrsbMessage("Уведомление о проведении комитета кредиторов")]
        Committee2 = 19,

        /// <summary>
        ///  Уведомление о проведении собрания работников, бывших работников должника
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd  (Собрания работников)
        /// </summary>
        [EfrsbMessage("Уведомление о проведении собрания работников, бывших работников должника")]
        MeetingWorker2 = 20,

        /// <summary>
        ///  Уведомление о проведении собрания участников строительства
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Уведомление о проведении собрания участников строительства")]
        MeetingParticipantsBuilding2 = 21,

        /// <summary>
        ///  Иное сообщение
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.43/otherMessageData.xsd
        /// </summary>
        [EfrsbMessage("Иное сообщение", "Иного сообщения")]
        Other = 22,


        /// <summary>
        ///  Аннулирование ранее опубликованного сообщения
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.34/CommonLibTypes.xsd  (AnnulMessageType -> annulData)
        /// </summary>
        [EfrsbMessage("Аннулирование ранее опубликованного сообщения", "Сообщения об аннулировании ранее опубликованного сообщения")]
        Annul = 23,

        /// <summary>
        ///  Сведения о подаче заявления о пересмотре судебного акта по вновь открывшимся обстоятельствам
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о подаче заявления о пересмотре судебного акта по вновь открывшимся обстоятельствам")]
        ApplicationReviewCourtDecision = 24,

        /// <summary>
        ///  Уведомление о получении требований кредитора
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.43/ClaimData.xsd => con-oy3e:creditorDemandRegistrationData
        /// </summary>
        [EfrsbMessage("Уведомление о получении требований кредитора")]
        ReceivingCreditorDemand2 = 25,

        /// <summary>
        ///  Сообщение о включении заявленных требований в реестр требований кредиторов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.43/ClaimData.xsd => con-oy3e:creditorsDemandRegistered / con-oy3e:debtInformation["creditorsRegisterInfo"]
        /// </summary>
        [EfrsbMessage("Сообщение о включении заявленных требований в реестр требований кредиторов")]
        CreditorsDemandRegistered = 26,

        /// <summary>
        ///  Опровержение по решению суда опубликованных ранее сведений
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.43/ArbitrManData.xsd => con-oy3e:rebuttalMessageInfoTypeExtension
        /// </summary>
        [EfrsbMessage("Опровержение по решению суда опубликованных ранее сведений", "Сообщения об опровержении по решению суда опубликованных ранее сведений")]
        Rebuttal = 27,

        /// <summary>
        ///  Сообщение о дисквалификации арбитражного управляющего
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.43/ArbitrManData.xsd  ->  arbitrManCourtCaseActOIV
        /// </summary>
        [EfrsbMessage("Сообщение о дисквалификации арбитражного управляющего")]
        DisqualificationArbitrationManager2 = 28,

        /// <summary>
        ///  Сведения о принятии заявления о признании должника банкротом
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о принятии заявления о признании должника банкротом")]
        CourtAcceptanceStatement = 29,

        /// <summary>
        ///  Извещение участникам строительства о возможности предъявления требований
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd   ->   con-oy3e:participPropResMessageData
        /// </summary>
        [EfrsbMessage("Извещение участникам строительства о возможности предъявления требований")]
        PartBuildMonetaryClaim = 30,

        /// <summary>
        ///  Сообщение о переходе права собственности на объект незавершенного строительства и прав на земельный участок
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd   ->   con-oy3e:tranPropertyRightMessageData
        /// </summary>
        [EfrsbMessage("Сообщение о переходе права собственности на объект незавершенного строительства и прав на земельный участок")]
        TransferOwnershipRealEstate = 31,

        /// <summary>
        ///  Уведомление о передаче страхового портфеля страховой организации 
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd   ->   con-oy3e:insuranceTransferMessageData
        /// </summary>
        [EfrsbMessage("Уведомление о передаче страхового портфеля страховой организации")]
        TransferInsurancePortfolio = 32,

        /// <summary>
        ///  Сведения о кредитной организации, в которой открыт специальный банковский счет должника
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd   ->   con-oy3e:creditorInfoMessageData  
        /// </summary>
        [EfrsbMessage("Сведения о кредитной организации, в которой открыт специальный банковский счет должника")]
        BankOpenAccountDebtor = 33,


        /// <summary>
        ///  Сообщение о результатах торгов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/AuctionData.xsd  ->    con-oy3e:auctionRes
        /// </summary>
        [EfrsbMessage("Сообщение о результатах торгов")]
        TradeResult = 34,

        /// <summary>
        ///  Об определении начальной продажной цены, утверждении порядка и условий проведения торгов по реализации предмета залога, порядка и условий обеспечения сохранности предмета залога
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.42/MortgagedPropSaleData.xsd
        /// </summary>
        [EfrsbMessage("Об определении начальной продажной цены, утверждении порядка и условий проведения торгов по реализации предмета залога, порядка и условий обеспечения сохранности предмета залога", "Сообщения об определении начальной продажной цены, утверждении порядка и условий проведения торгов по реализации предмета залога, порядка и условий обеспечения сохранности предмета залога")]
        SaleOrderPledgedProperty2 = 35,

        /// <summary>
        ///  Сообщение об отмене сообщения об объявлении торгов или сообщения о результатах торгов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/CommonLibTypes.xsd  ->  CancelMessageType -> cancelData
        /// </summary>
        [EfrsbMessage("Сообщение об отмене сообщения об объявлении торгов или сообщения о результатах торгов")]
        CancelAuctionTradeResult = 36,

        /// <summary>
        ///  Сообщение об изменении объявления о проведении торгов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.34/AuctionAnnounceData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение об изменении объявления о проведении торгов")]
        ChangeAuction2 = 37,

        /// <summary>
        ///  Сведения о заключении договора купли-продажи
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/AuctionAnnounceData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о заключении договора купли-продажи")]
        SaleContractResult2 = 38,

        /// <summary>
        ///  Объявление о наличии непроданного имущества и праве собственника имущества должника – унитарного предприятия, учредителей (участников) должника получить такое имущество
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/AuctionData.xsd  ->  con-oy3e:rightUnoldAsset
        /// </summary>
        [EfrsbMessage("Объявление о наличии непроданного имущества и праве собственника имущества должника – унитарного предприятия, учредителей (участников) должника получить такое имущество")]
        RightUnsoldAsset = 39,

        /// <summary>
        ///  Предложение о погашении требований кредиторов путем предоставления отступного
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ DeptProceedingsOfferData.xsd  ->  con-oy3e:debtProceedingsOfferData
        /// </summary>
        [EfrsbMessage("Предложение о погашении требований кредиторов путем предоставления отступного")]
        ProcedureGrantingIndemnity = 40,

        /// <summary>
        ///  Cведения об утверждении положения о порядке, об условиях и о сроках реализации имущества гражданина
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.23/debtorData.xsd
        /// </summary>
        [EfrsbMessage("Сведения об утверждении положения о порядке, об условиях и о сроках реализации имущества гражданина")]
        CourseOfSalePersonProperty = 41,

        /// <summary>
        ///  Заявление о признании сделки должника недействительной
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.25/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Заявление о признании сделки должника недействительной")]
        DealInvalid = 42,

        /// <summary>
        ///  Заявление о признании сделки должника недействительной
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Заявление о признании сделки должника недействительной")]
        DealInvalid2 = 43,

        /// <summary>
        ///  Результаты рассмотрения/пересмотра заявлений об оспаривании сделок
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Результаты рассмотрения/пересмотра заявлений об оспаривании сделок")]
        DealInvalidResult2 = 44,

        /// <summary>
        ///  Судебный акт по результатам рассмотрения заявления об оспаривании сделки должника
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Судебный акт по результатам рассмотрения заявления об оспаривании сделки должника")]
        ActDealInvalid2 = 45,

        /// <summary>
        ///  Судебный акт по результатам пересмотра рассмотрения заявления об оспаривании сделки должника
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Судебный акт по результатам пересмотра рассмотрения заявления об оспаривании сделки должника")]
        ActReviewDealInvalid2 = 46,

        /// <summary>
        ///  Судебный акт по результатам рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Судебный акт по результатам рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков")]
        ActPersonDamages = 47,

        /// <summary>
        ///  Судебный акт по результатам пересмотра рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Судебный акт по результатам пересмотра рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков")]
        ActReviewPersonDamages = 48,

        /// <summary>
        ///  Предложение о присоединении к заявлению о привлечении контролирующих лиц должника к субсидиарной ответственности
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Предложение о присоединении к заявлению о привлечении контролирующих лиц должника к субсидиарной ответственности")]
        AccessionDeclarationSubsidiary = 49,

        /// <summary>
        ///  Сообщение о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности")]
        ChangeCreditorChoiceRightSubsidiary = 50,

        /// <summary>
        ///  Заявление о привлечении контролирующих должника и иных лиц к ответственности
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Заявление о привлечении контролирующих должника и иных лиц к ответственности")]
        PersonResponsibilityDeclaration = 51,

        /// <summary>
        ///  Результаты рассмотрения/пересмотра заявлений о привлечении контролирующих должника и иных лиц к ответственности
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Результаты рассмотрения/пересмотра заявлений о привлечении контролирующих должника и иных лиц к ответственности")]
        PersonResponsibilityResult = 52,

        /// <summary>
        ///  Решение о назначении временной администрации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.23/OrgData.xsd
        /// </summary>
        [EfrsbMessage("Решение о назначении временной администрации")]
        AppointAdministration = 53,

        /// <summary>
        ///  Сообщение о намерении исполнить обязательства кредитной организации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.23/OrgData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о намерении исполнить обязательства кредитной организации")]
        IntentionCreditOrg = 54,

        /// <summary>
        ///  Сообщение о признании исполнения заявителем обязательств кредитной организации несостоявшимся
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о признании исполнения заявителем обязательств кредитной организации несостоявшимся")]
        LiabilitiesCreditOrg = 55,

        /// <summary>
        ///  Сообщение об исполнении обязательств кредитной организации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение об исполнении обязательств кредитной организации")]
        PerformanceCreditOrg = 56,

        /// <summary>
        ///  Сведения о  Cмете текущих расходов кредитной организации или иной финансовой организации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о смете текущих расходов кредитной организации или иной финансовой организации")]
        EstimatesCurrentExpenses = 57,

        /// <summary>
        ///  Сведения о порядке и сроках расчетов с кредиторами
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о порядке и сроках расчетов с кредиторами")]
        OrderAndTimingCalculations = 58,

        /// <summary>
        ///  Сведения о скорректированной смете текущих расходов кредитной организации или иной финансовой организации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о скорректированной смете текущих расходов кредитной организации или иной финансовой организации")]
        ChangeEstimatesCurrentExpenses = 59,

        /// <summary>
        ///  Информация о ходе конкурсного производства
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Информация о ходе конкурсного производства")]
        InformationAboutBankruptcy = 60,

        /// <summary>
        ///  Сведения об исполнении сметы текущих расходов и стоимости нереализованного имущества кредитной организации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сведения об исполнении сметы текущих расходов и стоимости нереализованного имущества кредитной организации")]
        EstimatesAndUnsoldAssets = 61,

        /// <summary>
        ///  Объявление о наличии у кредитной организации оставшегося имущества и праве ее учредителей (участников) получить указанное имущество
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Объявление о наличии у кредитной организации оставшегося имущества и праве ее учредителей (участников) получить указанное имущество")]
        RemainingAssetsAndRight = 62,

        /// <summary>
        ///  Сообщение о начале расчетов
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.32/CreditOrgData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение о начале расчетов")]
        StartSettlement = 63,

        /// <summary>
        ///  Сведения о ходе инвентаризации имущества должника
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о ходе инвентаризации имущества должника")]
        ProcessInventoryDebtor = 64,

        /// <summary>
        ///  Сведения о порядке и месте ознакомления с проектом плана реструктуризации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/restructData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о порядке и месте ознакомления с проектом плана реструктуризации")]
        ViewDraftRestructuringPlan = 65,

        /// <summary>
        ///  Сведения о порядке и месте ознакомления с отчетом о результатах исполнения плана реструктуризации
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.39/restructData.xsd
        /// </summary>
        [EfrsbMessage("Сведения о порядке и месте ознакомления с отчетом о результатах исполнения плана реструктуризации")]
        ViewExecRestructuringPlan = 66,

        /// <summary>
        ///  Сообщение об отмене сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.40/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение об отмене сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        CancelDeliberateBankruptcy = 67,

        /// <summary>
        ///  Сообщение об изменении сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства
        ///  https://bankrot.fedresurs.ru/XmlSchemas/2.40/ArbitrManData.xsd
        /// </summary>
        [EfrsbMessage("Сообщение об изменении сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        ChangeDeliberateBankruptcy = 68


    }


    #endregion
}

namespace App.Declension.Extensions
{
    /// <summary>
    /// Ranks of creditor claims in the creditors' register. Each member carries its display label
    /// in an EfrsbValue attribute, so renaming or renumbering a member changes nothing the user
    /// sees, but editing the attribute text does.
    /// </summary>
    internal enum CreditorQueue
    {
        /// <summary>
        /// None has no label argument, unlike every other member, so it stands for an unset rank
        /// rather than a real one. Keep it at zero: zero is the default value of any enum field, so
        /// a CreditorQueue that was never assigned reads as None and not as a real rank.
        /// </summary>
        [DomainExtensions.EfrsbValue] None = 0,
        /// <summary>
        /// The first four ranks use values 1 to 4, which match the number in their labels. Code
        /// that casts a rank number to this enum, or this enum to an int, depends on that match, so
        /// keep each value equal to its rank number.
        /// </summary>
        [DomainExtensions.EfrsbValue("1 очередь")] FirstQueue = 1,
        [DomainExtensions.EfrsbValue("2 очередь")] SecondQueue = 2,
        [DomainExtensions.EfrsbValue("3 очередь")] ThirdQueue = 3,
        [DomainExtensions.EfrsbValue("4 очередь")] FourthQueue = 4,
        /// <summary>
        /// Claims counted outside the register take value 5, right after the four numbered ranks.
        /// They are not a fifth rank, so do not treat 5 as a rank number when comparing or sorting
        /// by value.
        /// </summary>
        [DomainExtensions.EfrsbValue("За реестром")] OutOfRegistryQueue = 5,
        /// <summary>
        /// A catch-all for claims that fit none of the ranks above. It is the last member, so a new
        /// kind of rank added later should take a new value rather than reuse 6 or shift the
        /// existing values.
        /// </summary>
        [DomainExtensions.EfrsbValue("Иное")] Other = 6,

    }
    
}
#endregion
