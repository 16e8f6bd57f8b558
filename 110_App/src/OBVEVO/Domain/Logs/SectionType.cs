namespace OBVEVO.Domain.Logs
{
    public enum SectionType
    {
        /// <summary>
        /// None has no LogInfo label. The labelled sections number implicitly from Mails 1 to
        /// BankCards 13.
        /// </summary>
        None = 0,

        /// <summary>
        /// Values follow declaration order, so inserting a member shifts every later number.
        /// </summary>
        [LogInfo("Делопроизводство")]
        Mails,

        [LogInfo("Доходы/Расходы")]
        AccountTransactions,

        [LogInfo("Реестр кредиторов")]
        CreditorClaims,

        [LogInfo("Текущие требования")]
        CurrentCreditorClaims,

        [LogInfo("Реестр жилых помещений")]
        BuilderCreditorClaims,

        [LogInfo("Контрагенты")]
        Contacts,

        [LogInfo("Планирование")]
        Planning,

        [LogInfo("Конкурсная масса")]
        BankruptcyEstate,

        [LogInfo("Документы")]
        Documents,

        [LogInfo("Пакетная генерация запросов")]
        PacketRequest,

        [LogInfo("Процедуры")]
        Procedures,

        [LogInfo("Банковские счета")]
        BankAccounts,

        [LogInfo("Банковские карты")]
        BankCards,

        /// <summary>
        /// The mass-media publications of the register (032 MassMediaController).
        /// </summary>
        [LogInfo("Публикации в СМИ")]
        MassMediaPublications,

        /// <summary>
        /// The sections 140's action journal sends a statistic for when one is picked; no log is written under them and
        /// they have no label, so the journal's section list does not offer them.
        /// </summary>
        Monitoring,
        Messages,
        Declarations,
        Auction,
        Meeting,
        Subsidiary_Documents,
        Subsidiary_Financial_Analysis,
        MotivatedOpinion,
        Subsidiary_ParticipationMeetings,
        Subsidiary_CadastralAnalytics,
    }
}
