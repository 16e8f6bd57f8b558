/*
 * Declares enums whose members carry display attributes: outcomes of a creditor-report procedure,
 * kinds of court act, time zones, a three-way choice and forms of study. Each member's text is
 * held in an attribute (EnumLabel, StringValue, Description or Label), not in its name. Most
 * members have explicit numbers, so moving a declaration does not change its value.
 */
namespace App.Efrsb.CreditorReport {
    using System.ComponentModel;
    
    
    public enum ProcedureOutcome {
        
        /// <summary>
        /// The second EnumLabel argument is true only for Ok, AlreadyFilled and Skipped. None and
        /// every failure-named member carry false.
        /// </summary>
        [EnumLabel("NONE", false)]
        None = 0,
        
        [EnumLabel("OK", true)]
        Ok = 1,
        
        [EnumLabel("ALREADY-FILLED", true)]
        AlreadyFilled = 2,
        
        [EnumLabel("SKIP", true)]
        Skipped = 3,
        
        [EnumLabel("NOT-FOUND", false)]
        NotFound = 4,
        
        [EnumLabel("NOT-APPEARED", false)]
        NotAppeared = 5,
        
        [EnumLabel("TIMEOUT", false)]
        Timeout = 6,
        
        [EnumLabel("INVALID", false)]
        Invalid = 7,
        
        [EnumLabel("FAIL", false)]
        Failed = 8,
    }
    
    /// <summary>
    /// Numbers are explicit and not contiguous, and declaration order differs from numeric order.
    /// The values 2, 5 and 13 to 16 have no member, so casting those integers gives an unnamed
    /// value.
    /// </summary>
    public enum CourtActKind {
        
        [StringValue("")]
        Unspecified = -1,
        
        /// <summary>
        /// NotSelected is 0, so default(CourtActKind) is NotSelected, not Unspecified, which is -1.
        /// </summary>
        [StringValue("...")]
        NotSelected = 0,
        
        [StringValue("о продлении срока процедуры")]
        ExtendProcedureTerm = 29,
        
        [StringValue("об изменении судебного акта")]
        AmendCourtAct = 30,
        
        [StringValue("об отмене судебного акта")]
        CancelCourtAct = 31,
        
        [StringValue("о завершении конкурсного производства")]
        CompleteLiquidation = 28,
        
        [StringValue("о возобновлении производства по делу о несостоятельности (банкротстве)")]
        ResumeProceedings = 3,
        
        [StringValue("об утверждении арбитражного управляющего")]
        ApproveManager = 4,
        
        [StringValue("о прекращении производства по делу")]
        TerminateProceedings = 8,
        
        [StringValue("об освобождении или отстранении арбитражного управляющего")]
        RemoveManager = 6,
        
        [StringValue("о признании действий (бездействий) арбитражного управляющего незаконными")]
        ManagerActionsUnlawful = 22,
        
        [StringValue("о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей")]
        ManagerDamages = 23,
        
        [StringValue("об удовлетворении заявлений третьих лиц о намерении погасить обязательства должника")]
        ThirdPartyRepayment = 17,
        
        [StringValue("Другие судебные акты")]
        OtherActs = 12,
        
        [StringValue("о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов")]
        IndividualRestructuring = 18,
        
        [StringValue("об утверждении плана реструктуризации долгов гражданина")]
        ApproveRestructuringPlan = 20,
        
        [StringValue("о завершении реструктуризации долгов гражданина")]
        CompleteRestructuring = 21,
        
        [StringValue("о признании гражданина банкротом и введении реализации имущества гражданина")]
        IndividualAssetSale = 19,
        
        [StringValue("о неприменении в отношении гражданина правила об освобождении от исполнения обязательств")]
        DischargeDenied = 24,
        
        [StringValue("о завершении реализации имущества гражданина")]
        CompleteAssetSale = 25,
        
        [StringValue("о введении наблюдения")]
        IntroduceObservation = 11,
        
        [StringValue("о введении внешнего управления")]
        IntroduceExternalManagement = 1,
        
        [StringValue("о введении финансового оздоровления")]
        IntroduceFinancialRecovery = 9,
        
        [StringValue("о признании должника банкротом и открытии конкурсного производства")]
        DeclareLiquidation = 7,
        
        [StringValue("об отказе в признании должника банкротом")]
        RefuseBankruptcy = 10,
        
        [StringValue("о применении при банкротстве должника правил параграфа «Банкротство застройщиков»")]
        DeveloperBankruptcy = 26,
        
        [StringValue("о передаче дела на рассмотрение другого арбитражного суда")]
        TransferCase = 27,
    }
    
    /// <summary>
    /// Description comes from System.ComponentModel. Values rise with the offset, so the offset
    /// from Moscow equals the value minus 2: Kaliningrad 1 gives -1, Moscow 2 gives 0, Kamchatka 11
    /// gives +9.
    /// </summary>
    public enum TimeZoneKind {
        
        /// <summary>
        /// With value 0 and an empty description, this is what an unassigned field holds.
        /// </summary>
        [Description("")]
        Unspecified = 0,
        
        [Description("Калининградское время МСК -1")]
        Kaliningrad = 1,
        
        [Description("Московское время МСК")]
        Moscow = 2,
        
        [Description("Самарское время МСК +1")]
        Samara = 3,
        
        [Description("Екатеринбургское время МСК +2")]
        Yekaterinburg = 4,
        
        [Description("Омское время МСК +3")]
        Omsk = 5,
        
        [Description("Красноярское время МСК +4")]
        Krasnoyarsk = 6,
        
        [Description("Иркутское время МСК +5")]
        Irkutsk = 7,
        
        [Description("Якутское время МСК +6")]
        Yakutsk = 8,
        
        [Description("Владивостокское время МСК +7")]
        Vladivostok = 9,
        
        [Description("Магаданское время МСК +8")]
        Magadan = 10,
        
        [Description("Камчатское время МСК +9")]
        Kamchatka = 11,
    }
    
    public enum ChoiceOption {
        
        Default = 0,
        
        Alternate = 1,
        
        Extra = 2,
    }
    
    /// <summary>
    /// Each Label attribute carries two strings per member. FullTime is 0 and so is the default.
    /// </summary>
    public enum StudyForm {
        
        [global::App.Calendar2.Label("Очное", "Очная")]
        FullTime = 0,
        
        [global::App.Calendar2.Label("Заочное", "Заочная")]
        PartTime = 1,
        
        [global::App.Calendar2.Label("Заочное (электронное)", "Заочная (электронная)")]
        Electronic = 2,
    }
}
