/*
 * Enumerates the kinds of court-act notices in insolvency cases, each member tagged with a Russian
 * EnumDescription naming the act, such as introducing supervision, declaring bankruptcy or
 * terminating proceedings. Values run from 1 to 24, with None at 0. Every number is written out,
 * so reordering members keeps each name's integer, but renumbering a member changes which act a
 * stored or compared integer means.
 */
namespace App.Calendar2
{
    public enum NoticeKind : int
    {
        /// <summary>
        /// None has no description and, being zero, is what an unassigned NoticeKind holds.
        /// </summary>
        None = 0,
        [EnumDescription("о введении наблюдения")]
        SupervisionIntroduced = 1,
        [EnumDescription("о признании должника банкротом и открытии конкурсного производства")]
        BankruptcyDeclared = 2,
        [EnumDescription("о введении внешнего управления")]
        ExternalManagementIntroduced = 3,
        [EnumDescription("о введении финансового оздоровления")]
        FinancialRecoveryIntroduced = 4,
        [EnumDescription("о продлении срока процедуры")]
        ProcedureExtended = 5,
        [EnumDescription("об изменении судебного акта")]
        ActChanged = 6,
        [EnumDescription("об отмене судебного акта")]
        ActCancelled = 7,
        [EnumDescription("о возобновлении производства по делу о несостоятельности (банкротстве)")]
        ProceedingsResumed = 8,
        [EnumDescription("об утверждении арбитражного управляющего")]
        ManagerApproved = 9,
        [EnumDescription("об освобождении или отстранении арбитражного управляющего")]
        ManagerReleased = 10,
        [EnumDescription("о признании действий (бездействий) арбитражного управляющего незаконными")]
        ManagerActionsUnlawful = 11,
        [EnumDescription("о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей")]
        ManagerDamagesRecovered = 12,
        [EnumDescription("о применении при банкротстве должника правил параграфа «Банкротство застройщиков»")]
        DeveloperRulesApplied = 13,
        [EnumDescription("о передаче дела на рассмотрение другого арбитражного суда")]
        CaseTransferred = 14,
        [EnumDescription("о прекращении производства по делу")]
        ProceedingsTerminated = 15,
        [EnumDescription("об отказе в признании должника банкротом")]
        BankruptcyRefused = 16,
        [EnumDescription("о завершении конкурсного производства")]
        CompetitiveProceedingsCompleted = 17,
        /// <summary>
        /// OtherActs (18) is a catch-all that sits between the general acts 1 to 17 and the citizen
        /// acts 19 to 24, so a range test cannot treat it as the last value.
        /// </summary>
        [EnumDescription("Другие судебные акты")]
        OtherActs = 18,
        /// <summary>
        /// From 19 on, the descriptions concern a citizen's bankruptcy: debt restructuring, sale of
        /// the citizen's property, and the rule on release from obligations.
        /// </summary>
        [EnumDescription("о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов")]
        DebtRestructuringIntroduced = 19,
        [EnumDescription("о признании гражданина банкротом и введении реализации имущества гражданина")]
        PropertySaleIntroduced = 20,
        [EnumDescription("об утверждении плана реструктуризации долгов гражданина")]
        RestructuringPlanApproved = 21,
        [EnumDescription("о неприменении в отношении гражданина правила об освобождении от исполнения обязательств")]
        DischargeNotApplied = 22,
        [EnumDescription("о завершении реструктуризации долгов гражданина")]
        DebtRestructuringCompleted = 23,
        [EnumDescription("о завершении реализации имущества гражданина")]
        PropertySaleCompleted = 24,
    }
}
