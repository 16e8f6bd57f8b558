namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    /// <summary>
    /// The direction of an account transaction written by the statement import.
    /// </summary>
    public enum DataAccountTransactionType
    {
        Income,
        Outcome
    }
}
