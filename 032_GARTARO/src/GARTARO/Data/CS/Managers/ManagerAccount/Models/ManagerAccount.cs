namespace GARTARO.Data.CS.Managers.ManagerAccount.Models
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.Bank;

    /// <summary>
    ///     Класс модели данных для экранной формы редактирования банковского счёта.
    /// </summary>
    public class ManagerAccount : ManagerBankAccount
    {
        /// <summary>
        ///     Основной банк.
        /// </summary>
        [JsonProperty("mainBank")]
        public BankInfo MainBank { get; set; }

        /// <summary>
        ///     Филиал банка.
        /// </summary>
        [JsonProperty("branchBank")]
        public BankInfo BranchBank { get; set; }
    }
}
