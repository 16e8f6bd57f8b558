namespace GARTARO.Domain
{
    /// <summary>
    /// Перечислитель для классификаций счетов
    /// </summary>
    public enum AccountingGroupsEnum
    {
        /// <summary>
        /// NotDefined is -1, while default(AccountingGroupsEnum) is 0, which is OwnFoundsAU. An
        /// unset field therefore reads as OwnFoundsAU and not as NotDefined unless it is set to -1
        /// on purpose.
        /// </summary>
        NotDefined =-1,

        /// <summary>
        /// Юридическое лицо АУ
        /// </summary>
        OwnFoundsAU = 0,

        /// <summary>
        /// Должников
        /// </summary>
        DebtorsFounds = 1,

        /// <summary>
        /// Bons
        /// </summary>
        Cashbox = 2,

        /// <summary>
        /// Ипотека
        /// </summary>
        Mortgage = 3,

        /// <summary>
        /// Средства в управлении должников
        /// </summary>
        Makings = 4,

        // the default accounts a procedure import adds when no transactions are imported
        // (104 ImportProcedureController.AddDefaultDataIfNotExist)
        AccountSpecialExpenses = 5,
        AccountDepositary = 6,
        AccountNsi = 7,
    }
}
