namespace GARTARO.Domain
{
    /// <summary>
    /// The addressee kind of an outgoing request (MailOut.type_request, stored as the member's name).
    /// Only the kinds the report builders compare against.
    /// </summary>
    public enum TypeRequestEnum
    {
        /// <summary>Запрос кредиторам.</summary>
        Кредиторам,

        /// <summary>Запрос в ГИБДД.</summary>
        ГИБДД,
    }
}
