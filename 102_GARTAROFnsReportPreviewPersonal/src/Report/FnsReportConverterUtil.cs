/*
 * Turns loosely formatted source strings into the shapes the report fields use: full names become
 * ФИОТип, sums are rounded to two decimals, dates become dd.MM.yyyy, card numbers are forced to 20
 * characters, and empty optional values become null. FormatWordedDate rewrites Russian month words
 * into digits and passes the result to DateValideAndFormat. Several helpers are extension methods,
 * so they chain on strings.
 */
using OBVEVO.DataExchange.DatamartExport;
using System;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using OBVEVO.DataExchange.Xml;

namespace GARTARO.FnsReportPreviewPersonal.Report
{
    public static class FnsReportConverterUtil
    {
        private static CultureInfo ruRU = new CultureInfo("ru-RU");

        /// <summary>
        /// Returns true when the upper-cased name contains any listed marker, or its lower-cased
        /// form contains 'общество', or it contains 'ПАО'. A null name throws at ToUpper.
        /// </summary>
        public static bool IsNotPersonal(string name)
        {
            var УпперКейс = name.ToUpper();
            var побитое = !(!УпперКейс.Contains("АО") &&
                           !УпперКейс.Contains("ОАО") &&
                           !УпперКейс.Contains("ООО") &&
                           !УпперКейс.ToLower().Contains("общество") &&
                           !УпперКейс.Contains("БАНК") &&
                           !УпперКейс.Contains("МЕЖРАЙОННАЯ") &&
                           !УпперКейс.Contains("УФК") &&
                           !УпперКейс.Contains("ТСЖ") &&
                           !УпперКейс.Contains("ТСЖ")) || УпперКейс.Contains("ПАО");
            return побитое;
        }


        /// <summary>
        /// Splits on single spaces and takes the first three parts as surname, name and patronymic.
        /// Missing parts become empty strings and parts past the third are dropped, so 'A B' gives
        /// (A, B, ''). A doubled space produces an empty part that shifts the rest.
        /// </summary>
        public static ФИОТип flToFnsFIO(this String value)
        {
            String[] splitedValue = value.Split(' ');
            String ФАМИЛИЯ = null;
            String ИМЯ = null;
            String ОТЧЕСТВО = null;
            if (splitedValue.Length != 0)
                ФАМИЛИЯ = splitedValue[0];
            if (splitedValue.Length > 1)
                ИМЯ = splitedValue[1];
            if (splitedValue.Length > 2)
                ОТЧЕСТВО = splitedValue[2];
            return new ФИОТип(ФАМИЛИЯ ?? "", ИМЯ ?? "", ОТЧЕСТВО ?? "");
        }

        /// <summary>
        /// Parses with the current culture, formats to at most two decimals and parses back. Where
        /// '.' is the decimal separator, '12.345' becomes 12.35; unparsable text throws.
        /// </summary>
        public static decimal FormatSum(String summ)
        {
            return decimal.Parse(String.Format("{0:0.##}", decimal.Parse(summ)));
        }


        /// <summary>
        /// Empty input yields FakeDate when the date is required, and null otherwise. Text that
        /// TryParse accepts under the current culture comes back as dd.MM.yyyy; anything else
        /// yields null, even when required.
        /// </summary>
        public static String DateValideAndFormat(String date, bool isRequired)
        {
            if (string.IsNullOrEmpty(date))
            {
                if (isRequired)
                    return FakeDate();
                else
                    return null;
            }
            else
            {
                if (DateTime.TryParse(date, out DateTime dateTemp))
                {
                    String dateString = "";
                    try
                    {
                        dateString = dateTemp.ToString("dd.MM.yyyy");
                        return dateString;
                    }
                    catch (Exception)
                    {
                        return null;
                    }
                }
                else
                {
                    return null;

                }
            }
        }

        /// <summary>
        /// Always returns 20 characters: longer input keeps its first 20, and shorter input is
        /// left-padded with zeros, so '12345' gets 15 zeros. A null number throws at Length.
        /// </summary>
        public static String FormatCardNumber(String number)
        {
            if (number.Length >= 20)
            {
                return number.Truncate(20);
            }
            else
            {
                StringBuilder builder = new StringBuilder();
                int loops = 20 - number.Length;
                for (int i = 0; i < loops; i++)
                {
                    builder.Append('0');
                }

                builder.Append(number);
                return builder.ToString();
            }
        }

        public static string Truncate(this string value, int maxLength)
        {
            if (string.IsNullOrEmpty(value)) return value;
            return value.Length <= maxLength ? value : value.Substring(0, maxLength);
        }


        public static string FakeInn(Boolean isFL)
        {
            if (isFL)
                return "111111111111";
            else
                return "1111111111";
        }

        public static string FakeDate()
        {
            return "01.01.1970";
        }

        /// <summary>
        /// Only an empty value that is optional becomes null. With isOptional false, an empty
        /// string passes through unchanged.
        /// </summary>
        public static string PutCheckedValue(this String value, bool isOptional = true)
        {
            if (String.IsNullOrEmpty(value) & isOptional)
            {
                return null;
            }
            return value;
        }


        /// <summary>
        /// Strips ' г.', swaps each month word between spaces for its two-digit number between
        /// dots, and adds a leading zero when the first dot is at index 1, so '5 марта ...' becomes
        /// '05.03...'. The result is then parsed as an optional date.
        /// </summary>
        public static String FormatWordedDate(String Дата_текстом)
        {
            string ТекущаяДата = Дата_текстом;

            ТекущаяДата = ТекущаяДата.Replace(" г.", "");
            ТекущаяДата = ТекущаяДата.Replace(" января ", ".01.");
            ТекущаяДата = ТекущаяДата.Replace(" февраля ", ".02.");
            ТекущаяДата = ТекущаяДата.Replace(" марта ", ".03.");
            ТекущаяДата = ТекущаяДата.Replace(" апреля ", ".04.");
            ТекущаяДата = ТекущаяДата.Replace(" мая ", ".05.");
            ТекущаяДата = ТекущаяДата.Replace(" июня ", ".06.");
            ТекущаяДата = ТекущаяДата.Replace(" июля ", ".07.");
            ТекущаяДата = ТекущаяДата.Replace(" августа ", ".08.");
            ТекущаяДата = ТекущаяДата.Replace(" сентября ", ".09.");
            ТекущаяДата = ТекущаяДата.Replace(" октября ", ".10.");
            ТекущаяДата = ТекущаяДата.Replace(" ноября ", ".11.");
            ТекущаяДата = ТекущаяДата.Replace(" декабря ", ".12.");

            int точкаПоз = ТекущаяДата.IndexOf('.');
            if (1 == точкаПоз) ТекущаяДата = "0" + ТекущаяДата;
            return DateValideAndFormat(ТекущаяДата, false);
        }


        /// <summary>
        /// Quoting the slashes makes them match a literal '/' instead of the ru-RU date separator,
        /// so '03/15/...' gives '15.03...'. Empty input returns an empty string, and text that does
        /// not match throws ArgumentException.
        /// </summary>
        public static String FormatDate(string dateTimeString, string expectedFormat = "MM/dd/yyyy")
        {
            if (string.IsNullOrEmpty(dateTimeString))
                return "";
            else
            {
                if (DateTime.TryParseExact(dateTimeString, expectedFormat.Replace("/", "'/'"), ruRU,
                                           DateTimeStyles.AllowLeadingWhite, out DateTime date))
                {
                    return date.ToString("dd.MM.yyyy");
                }
                else
                {
                    throw new ArgumentException(dateTimeString);
                }
            }
        }
    }
}
