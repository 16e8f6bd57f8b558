using System;
using System.Web;

namespace OBVEVO.WebForms.BankruptcyPetitionPhysical
{
    static class BankruptcyPetitionImportExtension
    {
        public static string GetMoneyString(this string s)
        {
            // Turns a dot decimal separator into a comma, e.g. "1500.75" becomes "1500,75"; every
            // dot is replaced, so "1.500.75" becomes "1,500,75".
            return s.Replace(".", ",");
        }

        public static bool TryGetMoney(this string s, out decimal result)
        {
            var moneyValue = s.GetMoneyString();
            // Parsing uses the current culture, so the comma form is read as a decimal mark only
            // where that culture uses a comma.
            return decimal.TryParse(moneyValue, out result);
        }

        public static bool TryGetMoney(this string s, out double result)
        {
            var moneyValue = s.GetMoneyString();
            return double.TryParse(moneyValue, out result);
        }
    }
}
