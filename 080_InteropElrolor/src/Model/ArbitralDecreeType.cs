namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Members are declared out of numeric order, and each name carries its fixed number. Numbers
    /// 13-16 are not declared, so casting them yields unnamed values.
    /// </summary>
    public enum ArbitralDecreeType
    {
        /// <summary>
        /// None (-1) has empty text, while ArbitralDecreeEmpty (0) uses "..." as its text. The two
        /// must stay distinct.
        /// </summary>
        [EfrsbArbitralDecree("")]
        None = -1,
        [EfrsbArbitralDecree("...")]
        ArbitralDecreeEmpty = 0,
        //General
        [EfrsbArbitralDecree("о продлении срока процедуры")]
        ArbitralDecree29 = 29,
        [EfrsbArbitralDecree("об изменении судебного акта")]
        ArbitralDecree30 = 30,
        /// <summary>
        /// Number 31, the revocation of a judicial act.
        /// </summary>
        [EfrsbArbitralDecree("об отмене судебного акта")] ArbitralDecree31 = 31,
        [EfrsbArbitralDecree("о завершении конкурсного производства")]
        ArbitralDecree28 = 28,

        //General
        [EfrsbArbitralDecree("о возобновлении производства по делу о несостоятельности (банкротстве)")]
        ArbitralDecree3 = 3,
        [EfrsbArbitralDecree("об утверждении арбитражного управляющего")]
        ArbitralDecree4 = 4,
        [EfrsbArbitralDecree("о прекращении производства по делу")]
        ArbitralDecree8 = 8,
        //General
        [EfrsbArbitralDecree("об освобождении или отстранении арбитражного управляющего")]
        ArbitralDecree6 = 6,
        [EfrsbArbitralDecree("о признании действий (бездействий) арбитражного управляющего незаконными")]
        ArbitralDecree22 = 22,
        [EfrsbArbitralDecree("о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей")]
        ArbitralDecree23 = 23,

        //General
        [EfrsbArbitralDecree("об удовлетворении заявлений третьих лиц о намерении погасить обязательства должника")]
        ArbitralDecree17 = 17,

        //ArbitralDecree12 - "другие судебные акты"
        [EfrsbArbitralDecree("Другие судебные акты")]
        ArbitralDecree12 = 12,

        //fin
        [EfrsbArbitralDecree("о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов")]
        ArbitralDecree18 = 18,
        [EfrsbArbitralDecree("об утверждении плана реструктуризации долгов гражданина")]
        ArbitralDecree20 = 20,
        //ArbitralDecree21 - "о завершении реструктуризации долгов гражданина"
        [EfrsbArbitralDecree("о завершении реструктуризации долгов гражданина")]
        ArbitralDecree21 = 21,
        //ArbitralDecree19 - "о признании гражданина банкротом и введении реализации имущества гражданина";
        [EfrsbArbitralDecree("о признании гражданина банкротом и введении реализации имущества гражданина")]
        ArbitralDecree19 = 19,
        //ArbitralDecree24 - о неприменении в отношении гражданина правила об освобождении от исполнения обязательств
        [EfrsbArbitralDecree("о неприменении в отношении гражданина правила об освобождении от исполнения обязательств")]
        ArbitralDecree24 = 24,
        //ArbitralDecree25 - о завершении реализации имущества гражданина
        [EfrsbArbitralDecree("о завершении реализации имущества гражданина")]
        ArbitralDecree25 = 25,

        //1 fin
        [EfrsbArbitralDecree("о введении наблюдения")]
        ArbitralDecree11 = 11,
        /// <summary>
        /// Number 1 is external management, not observation, which is 11.
        /// </summary>
        [EfrsbArbitralDecree("о введении внешнего управления")]
        ArbitralDecree1 = 1,
        [EfrsbArbitralDecree("о введении финансового оздоровления")]
        ArbitralDecree9 = 9,
        //ArbitralDecree7 - "о признании должника банкротом и открытии конкурсного производства";
        [EfrsbArbitralDecree("о признании должника банкротом и открытии конкурсного производства")]
        ArbitralDecree7 = 7,
        [EfrsbArbitralDecree("об отказе в признании должника банкротом")]
        ArbitralDecree10 = 10,
        [EfrsbArbitralDecree("о применении при банкротстве должника правил параграфа «Банкротство застройщиков»")]
        ArbitralDecree26 = 26,
        //13 общ
        [EfrsbArbitralDecree("о передаче дела на рассмотрение другого арбитражного суда")]
        ArbitralDecree27 = 27,
        /// <summary>
        /// The voluntary-arrangement acts the statistics of the EFRSB data form count (112); their
        /// numbers are two of those the list above leaves free.
        /// </summary>
        [EfrsbArbitralDecree("об утверждении мирового соглашения")]
        ApprovalOfVoluntaryArrangement = 2,
        [EfrsbArbitralDecree("об отмене мирового соглашения")]
        RepealThePersonalVoluntaryAgreement = 5,
    }
}
