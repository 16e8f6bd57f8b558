/*
 * Pairs a decimal sum with a count; adding two instances yields a new one with both fields summed
 * and leaves the operands unchanged.
 */
using System.Linq;

namespace GARTARO.Subsidiary.Data
{
    public class TotalInfo
    {
        public decimal Sum { get; set; }
        public int Count { get; set; }

        public static TotalInfo operator +(TotalInfo infoA, TotalInfo infoB)
        {
            return new TotalInfo() { Sum = infoA.Sum + infoB.Sum, Count = infoA.Count + infoB.Count };
        }
    }
}
