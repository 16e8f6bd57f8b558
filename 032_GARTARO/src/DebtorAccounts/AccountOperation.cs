namespace DebtorAccounts
{
    /// <summary>
    /// The bank-request letters of the debtor accounts menu; the program's account-operations form takes the
    /// value as its mode, with the numbers 132's PacketRequestBankForm gives them.
    /// </summary>
    internal enum AccountOperation
    {
        GetState = 0,
        CloseAddAccounts = 1,
        GetUnknownAccounts = 2,
        CloseUnknownAccounts = 3,
        BlockUnknownAccounts = 4,
        BlockAccounts = 5,
        AboutClosedAccounts = 6
    }
}
