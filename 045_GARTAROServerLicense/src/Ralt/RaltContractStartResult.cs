namespace GARTARO.ServerLicense.Ralt
{
    /// <summary>
    /// Класс для представления 
    /// результирующей информации при начале регистрации.
    /// </summary>
    public class RaltContractStartResult: RaltResult
    {
        /// <summary>
        /// Gets or sets Идентификатор триала.
        /// </summary>
        public string IdTrial { get; set; }
    }
}
