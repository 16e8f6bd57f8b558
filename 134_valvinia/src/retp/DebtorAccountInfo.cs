namespace valvinia.retp
{
    /// <summary>
    /// The debtor's bank account a cash asset is held on, as the cash-asset text names it.
    /// </summary>
    public class Информация_о_счете_должника
    {
        public string BankName { get; set; }
        public string BankAccount { get; set; }
    }
}
