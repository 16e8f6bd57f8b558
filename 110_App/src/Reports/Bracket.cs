/*
 * Holds one rate bracket: a lower and an upper bound, a rate and a symbol. The constructor sets
 * all four as public fields, and nothing in the class checks them.
 */
using App.Resources;

namespace Reports
{
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class Bracket
    {
        public double LowerBound;
        public double UpperBound;
        public double Rate;
        public string Symbol;

        public Bracket(double lowerBound, double upperBound, double rate, string symbol)
        {
            this.LowerBound = 0;
            this.UpperBound = 0;
            this.Rate = 0;
            this.Symbol = StringTable.nH();

            this.LowerBound = lowerBound;
            this.UpperBound = upperBound;
            this.Rate = rate;
            this.Symbol = symbol;
        }
    }
}
