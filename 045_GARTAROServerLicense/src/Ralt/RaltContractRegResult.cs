namespace GARTARO.ServerLicense.Ralt
{
    /// <summary>
    /// Базовый класс для представления 
    /// результирующей информации при обработки регистрации.
    /// </summary>
    public class RaltContractRegResult : RaltResult
    {
        /// <summary>
        /// Gets or sets Номер договора.
        /// </summary>
        public string ContractNumber { get; set; }
    }
}
