namespace OBVEVO.Analytics.API
{
    /// <summary>
    /// Тип доступа к отчетам
    /// </summary>
    public enum RequestAccessType
    {
        /// <summary>
        /// Numbering starts at 1, so default(RequestAccessType), which is 0, names no member.
        /// </summary>
        LegalPerson = 1,
        Proprietorship = 2,
        NaturalPersons = 3,
        All = 4       
    }
}
