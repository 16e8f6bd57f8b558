namespace App.Contacts
{
    /// <summary>
    /// The debt itself in a receivable record sent to the screens (DebtorDebtRecord.debt): its sum
    /// and its date as shown; serialized under the property names as written.
    /// </summary>
    internal class DebtInfo
    {
        public double sum { get; set; }
        public string date { get; set; }
    }
}
