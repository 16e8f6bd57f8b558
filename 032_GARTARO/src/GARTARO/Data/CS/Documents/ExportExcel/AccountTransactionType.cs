namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// Operation kinds (AccountTransaction.transaction_type) the transaction table leaves out of the
    /// export; a reservation takes a number that no operation kind (1–5) uses.
    /// </summary>
    internal enum AccountTransactionType
    {
        Reserve = 6
    }
}
