using System;
using System.Web;
using System.Globalization;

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
            // Parsing uses the current culture's format with a comma as the decimal mark, so the
            // comma form is read as a decimal mark in every culture.
            var format = (NumberFormatInfo)NumberFormatInfo.CurrentInfo.Clone();
            format.NumberDecimalSeparator = ",";
            return decimal.TryParse(moneyValue, NumberStyles.Number, format, out result);
        }

        public static bool TryGetMoney(this string s, out double result)
        {
            var moneyValue = s.GetMoneyString();
            var format = (NumberFormatInfo)NumberFormatInfo.CurrentInfo.Clone();
            format.NumberDecimalSeparator = ",";
            return double.TryParse(moneyValue, NumberStyles.Float | NumberStyles.AllowThousands, format, out result);
        }
    }
}
