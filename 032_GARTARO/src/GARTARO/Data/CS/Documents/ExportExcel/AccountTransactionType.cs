namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// Operation kinds (AccountTransaction.transaction_type) the transaction table leaves out of the
    /// export. Written from its caller; the sources give no stored number for a reservation, so it
    /// takes one that no operation kind (1–5) uses.
    /// </summary>
    internal enum AccountTransactionType
    {
        Reserve = 6
    }
}
