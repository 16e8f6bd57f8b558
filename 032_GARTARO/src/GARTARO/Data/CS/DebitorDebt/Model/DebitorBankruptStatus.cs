namespace GARTARO.Data.CS.DebitorDebt.Model
{
    /// <summary>
    /// The debtor's own bankruptcy status as DebitorBankruptcyData.BankruptStatus stores it (the number
    /// as text): none, or the procedure introduced against the debtor, in the order the report's
    /// debtor-debt notes name them (1 observation, 2 bankruptcy, 3 external management, 4 financial recovery).
    /// </summary>
    public enum DebitorBankruptStatus
    {
        NotBankrupt = 0,
        Watch = 1,
        Kp = 2,
        Vu = 3,
        Fo = 4
    }
}
