/*
 * Pairs an optional rate with a currency string; both start null and are read and written through
 * plain Get/Set methods with no checks.
 */
namespace Accounts
{
    internal class RateInfo
    {
        private double? rate;

        private string currency;

        public double? GetRate()
        {
            return rate;
        }

        public void SetRate(double? value)
        {
            rate = value;
        }

        public string GetCurrency()
        {
            return currency;
        }

        public void SetCurrency(string value)
        {
            currency = value;
        }
    }
}
