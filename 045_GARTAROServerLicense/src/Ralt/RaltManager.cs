namespace GARTARO.ServerLicense.Ralt
{
    /// <summary>
    /// Данные АУ для регистрации.
    /// </summary>
    public class RaltManager
    {
        /// <summary>
        /// Gets or sets Способ указания данных.
        /// </summary>
        public RaltManagerRegType ManagerRegType { get; set; }

        /// <summary>
        /// Gets or sets Lastname.
        /// </summary>
        public string Lastname { get; set; }

        /// <summary>
        /// Gets or sets Firstname.
        /// </summary>
        public string Firstname { get; set; }

        /// <summary>
        /// Gets or sets Middlename.
        /// </summary>
        public string Middlename { get; set; }
        
        /// <summary>
        /// Gets or sets INN.
        /// </summary>
        public string INN { get; set; }
        
        /// <summary>
        /// Gets or sets Рег. №
        /// </summary>
        public string EFRSB_Number { get; set; }

        /// <summary>
        /// Gets or sets Phone.
        /// </summary>
        public string Phone { get; set; }
    }
}
