namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    /// <summary>
    /// The direction of an account transaction written by the statement import, with the numbers
    /// AccountTransaction.transaction_type stores (DBCommon.AccountingTypeEnum).
    /// </summary>
    public enum DataAccountTransactionType
    {
        Income = 1,
        Outcome = 2
    }
}
