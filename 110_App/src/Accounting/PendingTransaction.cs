namespace Accounting
{
  /// <summary>
  /// Результат операции отбора АТЕ в корзину
  /// </summary>
  internal class PendingTransaction
  {
    /// <summary>
    /// Корзина
    /// </summary>
    private Transaction2 transaction;

    /// <summary>
    /// Признак c#longLinkDataAcceptClick
    /// </summary>
    private bool isPending;

    public Transaction2 Transaction
    {
      get { return this.transaction; }
      private set { this.transaction = value; }
    }

    public bool IsPending
    {
      get { return this.isPending; }
      private set { this.isPending = value; }
    }

    /// <summary>
    /// Both values are fixed at construction; the setters are private.
    /// </summary>
    public PendingTransaction(Transaction2 transaction, bool isPending)
    {
      this.Transaction = transaction;
      this.IsPending = isPending;
    }
  }
}
