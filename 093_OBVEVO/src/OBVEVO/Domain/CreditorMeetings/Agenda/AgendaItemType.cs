namespace OBVEVO.Domain.CreditorMeetings.Agenda
{
    /// <summary>
    /// Тип вопроса
    /// </summary>
    public enum AgendaItemType
    {
        /// <summary>
        /// Не известный тип
        /// </summary>
        Unknown                 = 0,

        /// <summary>
        /// Основной вопрос
        /// </summary>
        MainQuestion            = 1,

        /// <summary>
        /// Дополнительный вопрос
        /// </summary>
        AdditionalQuestions     = 2,

        /// <summary>
        /// Вопрос, внесенный по требованию
        /// </summary>
        RequestQuestion         = 3,
    }

}
