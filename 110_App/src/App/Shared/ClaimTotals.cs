/*
 * Data row of claim totals: two integer counts, paid and remaining amounts, and a closed flag.
 */
namespace App.Shared
{
    public class ClaimTotals
    {
        public int Count { get; set; }
        public int Total { get; set; }
        public decimal Paid { get; set; }
        public decimal Remaining { get; set; }
        public bool IsClosed { get; set; }
    }
}
