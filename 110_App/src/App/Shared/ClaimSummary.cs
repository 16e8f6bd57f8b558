/*
 * Data row for a claim summary: index, claimed and confirmed amounts, a validity flag and a note.
 */
namespace App.Shared
{
    public class ClaimSummary
    {
        public int Index { get; set; }
        public decimal Claimed { get; set; }
        public decimal Confirmed { get; set; }
        public bool IsValid { get; set; }
        public string Note { get; set; }
    }
}
