namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Manager data for sending, extending the short manager record with email and INN.
    /// </summary>
    public class SentManagerShortInfo: ManagerShortInfo
    {
        /// <summary>
        /// Email управляющего
        /// </summary>
        public string Email { get; set; }

        /// <summary>
        /// ИНН управляющего
        /// </summary>
        public string INN { get; set; }

    }
}
