/*
 * Three enums give numeric codes Russian titles through attributes. ArbitralDecreeType tags kinds
 * of court decisions with EfrsbArbitralDecree, EFRSBTimeZoneType tags time zones with the standard
 * Description attribute, and MessageType tags message kinds with EfrsbMessage, sometimes with a
 * second string. A stored or cast value means its number, not its position in the declaration. So
 * members may be reordered, but their numbers must stay fixed. Several members share one title or
 * carry none at all, so a title does not always lead back to a single member.
 */
using System.ComponentModel;
using Interop.Elrolor;

namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Every member named ArbitralDecreeN has the value N; for example, ArbitralDecree19 = 19.
    /// Members are listed out of numeric order. No member has the value 2, 5, 13, 14, 15 or 16, so
    /// casting those integers yields a value with no name and no attribute.
    /// </summary>
    public enum ArbitralDecreeType
    {
        /// <summary>
        /// None is -1, so default(ArbitralDecreeType), which is 0, is ArbitralDecreeEmpty rather
        /// than None. None's title is an empty string.
        /// </summary>
        [EfrsbArbitralDecree("")]
        None = -1,
        /// <summary>
        /// As the zero value, ArbitralDecreeEmpty is what a freshly created field of this type
        /// holds. Its title is a literal three-dot string, distinct from None's empty title.
        /// </summary>
        [EfrsbArbitralDecree("...")]
        ArbitralDecreeEmpty = 0,
        /// <summary>
        /// Decisions on extending the procedure term, changing a court act and cancelling a court
        /// act take the highest numbers, 29 to 31, yet are listed first; completion of bankruptcy
        /// proceedings, 28, follows them.
        /// </summary>
        [EfrsbArbitralDecree("о продлении срока процедуры")]
        ArbitralDecree29 = 29,
        [EfrsbArbitralDecree("об изменении судебного акта")]
        ArbitralDecree30 = 30,
        [EfrsbArbitralDecree("об отмене судебного акта")]
        ArbitralDecree31 = 31,
        [EfrsbArbitralDecree("о завершении конкурсного производства")]
        ArbitralDecree28 = 28,
        [EfrsbArbitralDecree("о возобновлении производства по делу о несостоятельности (банкротстве)")]
        ArbitralDecree3 = 3,
        [EfrsbArbitralDecree("об утверждении арбитражного управляющего")]
        ArbitralDecree4 = 4,
        [EfrsbArbitralDecree("о прекращении производства по делу")]
        ArbitralDecree8 = 8,
        [EfrsbArbitralDecree("об освобождении или отстранении арбитражного управляющего")]
        ArbitralDecree6 = 6,
        [EfrsbArbitralDecree("о признании действий (бездействий) арбитражного управляющего незаконными")]
        ArbitralDecree22 = 22,
        [EfrsbArbitralDecree("о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей")]
        ArbitralDecree23 = 23,
        [EfrsbArbitralDecree("об удовлетворении заявлений третьих лиц о намерении погасить обязательства должника")]
        ArbitralDecree17 = 17,
        /// <summary>
        /// ArbitralDecree12 carries the catch-all title covering court acts not named by any other
        /// member.
        /// </summary>
        [EfrsbArbitralDecree("Другие судебные акты")]
        ArbitralDecree12 = 12,
        /// <summary>
        /// Members 18 to 21, 24 and 25 concern the bankruptcy of a citizen, covering restructuring
        /// of debts and sale of property. Members 1, 7, 9, 10 and 11 cover procedures introduced
        /// for a debtor in general, and 26 and 27 come last.
        /// </summary>
        [EfrsbArbitralDecree("о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов")]
        ArbitralDecree18 = 18,
        [EfrsbArbitralDecree("об утверждении плана реструктуризации долгов гражданина")]
        ArbitralDecree20 = 20,
        [EfrsbArbitralDecree("о завершении реструктуризации долгов гражданина")]
        ArbitralDecree21 = 21,
        [EfrsbArbitralDecree("о признании гражданина банкротом и введении реализации имущества гражданина")]
        ArbitralDecree19 = 19,
        [EfrsbArbitralDecree("о неприменении в отношении гражданина правила об освобождении от исполнения обязательств")]
        ArbitralDecree24 = 24,
        [EfrsbArbitralDecree("о завершении реализации имущества гражданина")]
        ArbitralDecree25 = 25,
        [EfrsbArbitralDecree("о введении наблюдения")]
        ArbitralDecree11 = 11,
        [EfrsbArbitralDecree("о введении внешнего управления")]
        ArbitralDecree1 = 1,
        [EfrsbArbitralDecree("о введении финансового оздоровления")]
        ArbitralDecree9 = 9,
        [EfrsbArbitralDecree("о признании должника банкротом и открытии конкурсного производства")]
        ArbitralDecree7 = 7,
        [EfrsbArbitralDecree("об отказе в признании должника банкротом")]
        ArbitralDecree10 = 10,
        [EfrsbArbitralDecree("о применении при банкротстве должника правил параграфа «Банкротство застройщиков»")]
        ArbitralDecree26 = 26,
        [EfrsbArbitralDecree("о передаче дела на рассмотрение другого арбитражного суда")]
        ArbitralDecree27 = 27,
    }

    /// <summary>
    /// Each member's value minus 2 is the hour offset from Moscow given in its description. Moscow
    /// = 2 gives 0, MoscowMinus1 = 1 gives -1, MoscowPlus5 = 7 gives +5, and MoscowPlus9 = 11 gives
    /// +9. The texts come from System.ComponentModel.DescriptionAttribute, so they are read through
    /// reflection or TypeDescriptor like any such attribute.
    /// </summary>
    public enum EFRSBTimeZoneType
    {
        /// <summary>
        /// None = 0 is what default(EFRSBTimeZoneType) yields. Its description attribute is
        /// present, with an empty text.
        /// </summary>
        [Description("")]
        None = 0,
        [Description("Калининградское время МСК -1")]
        MoscowMinus1 = 1,
        [Description("Московское время МСК")]
        Moscow = 2,
        [Description("Самарское время МСК +1")]
        MoscowPlus1 = 3,
        [Description("Екатеринбургское время МСК +2")]
        MoscowPlus2 = 4,
        [Description("Омское время МСК +3")]
        MoscowPlus3 = 5,
        [Description("Красноярское время МСК +4")]
        MoscowPlus4 = 6,
        [Description("Иркутское время МСК +5")]
        MoscowPlus5 = 7,
        [Description("Якутское время МСК +6")]
        MoscowPlus6 = 8,
        [Description("Владивостокское время МСК +7")]
        MoscowPlus7 = 9,
        [Description("Магаданское время МСК +8")]
        MoscowPlus8 = 10,
        /// <summary>
        /// MoscowPlus9 = 11 is the largest value. The values cover offsets -1 to +9 with no gaps:
        /// eleven zones plus None.
        /// </summary>
        [Description("Камчатское время МСК +9")]
        MoscowPlus9 = 11,
    }

    /// <summary>
    /// Values run from 1 to 68 with no gaps, plus None = -1. No member has the value 0, so
    /// default(MessageType), or a zero read from storage, is an unnamed value rather than None. The
    /// first EfrsbMessage string is the title.
    /// </summary>
    public enum MessageType
    {
        /// <summary>
        /// None is -1 with an empty title, the same pattern as ArbitralDecreeType.None.
        /// </summary>
        [EfrsbMessage("")]
        None = -1,

        [EfrsbMessage("Сообщение о судебном акте")]
        ArbitralDecree = 1,

        [EfrsbMessage("Объявление о проведении торгов")]
        Auction = 2,

        [EfrsbMessage("Сообщение о собрании кредиторов")]
        Meeting = 3,

        [EfrsbMessage("Сообщение о результатах проведения собрания кредиторов")]
        MeetingResult = 4,

        [EfrsbMessage("Уведомление о проведении комитета кредиторов")]
        Committee = 5,

        [EfrsbMessage("Сообщение о результатах проведения комитета кредиторов")]
        CommitteeResult = 6,

        [EfrsbMessage("Уведомление о проведении собрания работников, бывших работников должника")]
        MeetingWorker = 7,

        [EfrsbMessage("Сведения о решениях, принятых собранием работников, бывших работников должника")]
        MeetingWorkerResult = 8,

        [EfrsbMessage("Отчет оценщика об оценке имущества должника")]
        AssessmentReport = 9,

        /// <summary>
        /// Members 10 and 11 are marked System.Obsolete and have no EfrsbMessage attribute at all.
        /// A reflective lookup of that attribute finds nothing for them, and referencing them by
        /// name is flagged as obsolete.
        /// </summary>
        [System.Obsolete]
        DeclarationPersonSubsidiary = 10,

        [System.Obsolete]
        ActPersonSubsidiary2 = 11,

        /// <summary>
        /// The title of ChangeCreditorChoiceRightSubsidiary (50) refers back to the creditor's
        /// choice announced under this member, value 12.
        /// </summary>
        [EfrsbMessage("Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности")]
        CreditorChoiceRightSubsidiary = 12,

        [EfrsbMessage("Уведомление о проведении собрания участников строительства")]
        MeetingParticipantsBuilding = 13,

        [EfrsbMessage("Сообщение о результатах проведения собрания участников строительства")]
        MeetingPartBuildResult = 14,

        [EfrsbMessage("Сведения о результатах инвентаризации имущества должника")]
        PropertyInventoryResult = 15,

        [EfrsbMessage("Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        DeliberateBankruptcy = 16,

        /// <summary>
        /// Auction2 through MeetingParticipantsBuilding2 (values 17 to 21) repeat the exact titles
        /// of Auction, Meeting, Committee, MeetingWorker and MeetingParticipantsBuilding (values 2,
        /// 3, 5, 7 and 13). The title cannot tell the two members of each pair apart; only the
        /// number can.
        /// </summary>
        [EfrsbMessage("Объявление о проведении торгов")]
        Auction2 = 17,

        [EfrsbMessage("Сообщение о собрании кредиторов")]
        Meeting2 = 18,

        [EfrsbMessage("Уведомление о проведении комитета кредиторов")]
        Committee2 = 19,

        [EfrsbMessage("Уведомление о проведении собрания работников, бывших работников должника")]
        MeetingWorker2 = 20,

        [EfrsbMessage("Уведомление о проведении собрания участников строительства")]
        MeetingParticipantsBuilding2 = 21,

        /// <summary>
        /// Other passes a second wording of its title as a second string. Annul, Rebuttal and
        /// SaleOrderPledgedProperty2 do the same, and every other member with the attribute gives
        /// only one string.
        /// </summary>
        [EfrsbMessage("Иное сообщение", "Иного сообщения")]
        Other = 22,

        [EfrsbMessage("Аннулирование ранее опубликованного сообщения",
                    "Сообщения об аннулировании ранее опубликованного сообщения")]
        Annul = 23,

        [EfrsbMessage("Сведения о подаче заявления о пересмотре судебного акта по вновь открывшимся обстоятельствам")]
        ApplicationReviewCourtDecision = 24,

        [EfrsbMessage("Уведомление о получении требований кредитора")]
        ReceivingCreditorDemand2 = 25,

        [EfrsbMessage("Сообщение о включении заявленных требований в реестр требований кредиторов")]
        CreditorsDemandRegistered = 26,

        [EfrsbMessage("Опровержение по решению суда опубликованных ранее сведений",
                    "Сообщения об опровержении по решению суда опубликованных ранее сведений")]
        Rebuttal = 27,

        [EfrsbMessage("Сообщение о дисквалификации арбитражного управляющего")]
        DisqualificationArbitrationManager2 = 28,

        [EfrsbMessage("Сведения о принятии заявления о признании должника банкротом")]
        CourtAcceptanceStatement = 29,

        [EfrsbMessage("Извещение участникам строительства о возможности предъявления требований")]
        PartBuildMonetaryClaim = 30,

        [EfrsbMessage("Сообщение о переходе права собственности на объект незавершенного строительства и прав на земельный участок")]
        TransferOwnershipRealEstate = 31,

        [EfrsbMessage("Уведомление о передаче страхового портфеля страховой организации")]
        TransferInsurancePortfolio = 32,

        [EfrsbMessage("Сведения о кредитной организации, в которой открыт специальный банковский счет должника")]
        BankOpenAccountDebtor = 33,

        [EfrsbMessage("Сообщение о результатах торгов")]
        TradeResult = 34,

        /// <summary>
        /// SaleOrderPledgedProperty2 (35) has a title that opens with a preposition rather than a
        /// noun. Like Annul and Rebuttal, its second string begins with the word for messages.
        /// </summary>
        [EfrsbMessage("Об определении начальной продажной цены, утверждении порядка и условий проведения торгов по реализации предмета залога, порядка и условий обеспечения сохранности предмета залога",
                    "Сообщения об определении начальной продажной цены, утверждении порядка и условий проведения торгов по реализации предмета залога, порядка и условий обеспечения сохранности предмета залога")]
        SaleOrderPledgedProperty2 = 35,

        /// <summary>
        /// The titles of CancelAuctionTradeResult (36) and ChangeAuction2 (37) refer to the auction
        /// announcement and trade result kinds: Auction, Auction2 and TradeResult (2, 17 and 34).
        /// </summary>
        [EfrsbMessage("Сообщение об отмене сообщения об объявлении торгов или сообщения о результатах торгов")]
        CancelAuctionTradeResult = 36,

        [EfrsbMessage("Сообщение об изменении объявления о проведении торгов")]
        ChangeAuction2 = 37,

        [EfrsbMessage("Сведения о заключении договора купли-продажи")]
        SaleContractResult2 = 38,

        [EfrsbMessage("Объявление о наличии непроданного имущества и праве собственника имущества должника – унитарного предприятия, учредителей (участников) должника получить такое имущество")]
        RightUnsoldAsset = 39,

        [EfrsbMessage("Предложение о погашении требований кредиторов путем предоставления отступного")]
        ProcedureGrantingIndemnity = 40,

        [EfrsbMessage("Сведения об утверждении положения о порядке, об условиях и о сроках реализации имущества гражданина")]
        CourseOfSalePersonProperty = 41,

        /// <summary>
        /// DealInvalid (42) and DealInvalid2 (43) share one title, so only the value separates
        /// them.
        /// </summary>
        [EfrsbMessage("Заявление о признании сделки должника недействительной")]
        DealInvalid = 42,

        [EfrsbMessage("Заявление о признании сделки должника недействительной")]
        DealInvalid2 = 43,

        [EfrsbMessage("Результаты рассмотрения/пересмотра заявлений об оспаривании сделок")]
        DealInvalidResult2 = 44,

        [EfrsbMessage("Судебный акт по результатам рассмотрения заявления об оспаривании сделки должника")]
        ActDealInvalid2 = 45,

        [EfrsbMessage("Судебный акт по результатам пересмотра рассмотрения заявления об оспаривании сделки должника")]
        ActReviewDealInvalid2 = 46,

        [EfrsbMessage("Судебный акт по результатам рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков")]
        ActPersonDamages = 47,

        [EfrsbMessage("Судебный акт по результатам пересмотра рассмотрения заявления о привлечении контролирующих должника лиц, а также иных лиц, к ответственности в виде возмещения убытков")]
        ActReviewPersonDamages = 48,

        [EfrsbMessage("Предложение о присоединении к заявлению о привлечении контролирующих лиц должника к субсидиарной ответственности")]
        AccessionDeclarationSubsidiary = 49,

        [EfrsbMessage("Сообщение о праве изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности")]
        ChangeCreditorChoiceRightSubsidiary = 50,

        [EfrsbMessage("Заявление о привлечении контролирующих должника и иных лиц к ответственности")]
        PersonResponsibilityDeclaration = 51,

        [EfrsbMessage("Результаты рассмотрения/пересмотра заявлений о привлечении контролирующих должника и иных лиц к ответственности")]
        PersonResponsibilityResult = 52,

        /// <summary>
        /// Values 53 to 62 concern credit and other financial organisations, from temporary
        /// administration through remaining property left after settlement.
        /// </summary>
        [EfrsbMessage("Решение о назначении временной администрации")]
        AppointAdministration = 53,

        [EfrsbMessage("Сообщение о намерении исполнить обязательства кредитной организации")]
        IntentionCreditOrg = 54,

        [EfrsbMessage("Сообщение о признании исполнения заявителем обязательств кредитной организации несостоявшимся")]
        LiabilitiesCreditOrg = 55,

        [EfrsbMessage("Сообщение об исполнении обязательств кредитной организации")]
        PerformanceCreditOrg = 56,

        [EfrsbMessage("Сведения о смете текущих расходов кредитной организации или иной финансовой организации")]
        EstimatesCurrentExpenses = 57,

        [EfrsbMessage("Сведения о порядке и сроках расчетов с кредиторами")]
        OrderAndTimingCalculations = 58,

        [EfrsbMessage("Сведения о скорректированной смете текущих расходов кредитной организации или иной финансовой организации")]
        ChangeEstimatesCurrentExpenses = 59,

        [EfrsbMessage("Информация о ходе конкурсного производства")]
        InformationAboutBankruptcy = 60,

        [EfrsbMessage("Сведения об исполнении сметы текущих расходов и стоимости нереализованного имущества кредитной организации")]
        EstimatesAndUnsoldAssets = 61,

        [EfrsbMessage("Объявление о наличии у кредитной организации оставшегося имущества и праве ее учредителей (участников) получить указанное имущество")]
        RemainingAssetsAndRight = 62,

        [EfrsbMessage("Сообщение о начале расчетов")]
        StartSettlement = 63,

        [EfrsbMessage("Сведения о ходе инвентаризации имущества должника")]
        ProcessInventoryDebtor = 64,

        [EfrsbMessage("Сведения о порядке и месте ознакомления с проектом плана реструктуризации")]
        ViewDraftRestructuringPlan = 65,

        [EfrsbMessage("Сведения о порядке и месте ознакомления с отчетом о результатах исполнения плана реструктуризации")]
        ViewExecRestructuringPlan = 66,

        /// <summary>
        /// The titles of CancelDeliberateBankruptcy (67) and ChangeDeliberateBankruptcy (68) refer
        /// back to DeliberateBankruptcy (16). 68 is the highest value in the enum.
        /// </summary>
        [EfrsbMessage("Сообщение об отмене сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        CancelDeliberateBankruptcy = 67,

        [EfrsbMessage("Сообщение об изменении сообщения о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства")]
        ChangeDeliberateBankruptcy = 68,
    }

}
