namespace GARTARO.Subsidiary.Data.Models
{
    /// <summary>
    /// Debtor identification pair of tax number and registration number.
    /// </summary>
    public class MimelioDebtorData
    {
        /// <summary>
        /// ИНН
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        public string Ogrn { get; set; }
    }
}
