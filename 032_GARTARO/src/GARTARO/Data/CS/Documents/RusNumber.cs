using System;
using System.Text;

using OBVEVO.Common;
using OBVEVO.Data;

namespace GARTARO.Data.CS.Documents
{
    public static class RusNumber
    {
        /// <summary>
        /// Indexed by the hundreds digit, 0 to 9. Each word carries a trailing space so the parts
        /// can be joined directly.
        /// </summary>
        private static readonly string[] units = 
			{
				"",
				"сто ",
				"двести ",
				"триста ",
				"четыреста ",
				"пятьсот ",
				"шестьсот ",
				"семьсот ",
				"восемьсот ",
				"девятьсот "
			};

        /// <summary>
        /// Indexed by the tens digit for values from 20 to 99. Index 1 is never reached, because 10
        /// to 19 are taken from the hundred array.
        /// </summary>
        private static readonly string[] tenth = 
			{
				"",
				"десять ",
				"двадцать ",
				"тридцать ",
				"сорок ",
				"пятьдесят ",
				"шестьдесят ",
				"семьдесят ",
				"восемьдесят ",
				"девяносто "
			};

        /// <summary>
        /// Indexed by a number from 0 to 19. Index 0 is empty, so a round value like 40 gets no
        /// units word.
        /// </summary>
        private static readonly string[] hundred = 
			{
				"",
				"один ",
				"два ",
				"три ",
				"четыре ",
				"пять ",
				"шесть ",
				"семь ",
				"восемь ",
				"девять ",
				"десять ",
				"одиннадцать ",
				"двенадцать ",
				"тринадцать ",
				"четырнадцать ",
				"пятнадцать ",
				"шестнадцать ",
				"семнадцать ",
				"восемнадцать ",
				"девятнадцать "
			};

        /// <summary>
        /// Имена для целых рублей
        /// </summary>
        private static readonly string[] rubles1 = new string[] { string.Empty, string.Empty, string.Empty };

        /// <summary>
        /// Имена для тысяч
        /// </summary>
        private static readonly string[] thousands = new string[] { "тысяча", "тысячи", "тысяч" };

        /// <summary>
        /// Имена для миллионов
        /// </summary>
        private static readonly string[] millions = new string[] { "миллион", "миллиона", "миллионов" };

        /// <summary>
        /// Имена для миллиардов
        /// </summary>
        private static readonly string[] billions = new string[] { "миллиард", "миллиарда", "миллиардов" };

        /// <summary>
        /// Имена для трилионов
        /// </summary>
        private static readonly string[] tilions = new string[] { "триллион", "триллиона", "триллионов" };

        /// <summary>
        /// Имена для триллиардов
        /// </summary>
        private static readonly string[] trilions = new string[] { "триллиард", "триллиарда", "триллиардов" };

        /// <summary>
        /// Spells the lowest three digits of value and adds the form of nameNum that fits them.
        /// Example: for 342, "триста " + "сорок " + "два " + the ending. A group equal to 0 gives
        /// an empty string, so 1000000 gives no "тысяч".
        /// </summary>
        private static string Parse(double value, string[] nameNum, bool useFemale = false)
        {
            // Остаток от деления на тысячу
            double remainder = value % 1000;
            if (0 == remainder)
                return string.Empty;

            StringBuilder sb = new StringBuilder(units[(int)Math.Truncate(remainder / 100)]);
            // The numbers 10 to 19 have their own words and cannot be built from a tens word plus
            // a units word.
            if ((remainder % 100) < 20)
                sb.Append(Parse((int)Math.Truncate(remainder % 100), useFemale));
            else
            {
                sb.Append(tenth[(int)Math.Truncate((remainder % 100) / 10)]);
                sb.Append(Parse((int)Math.Truncate(remainder % 10), useFemale));
            }

            // В зависимости от значения присоединим нужное окончание
            sb.Append(StringUtils.GetNumEnding((int)Math.Truncate(remainder), nameNum));

            if (sb.Length != 0)
                sb.Append(" ");

            return sb.ToString();
        }

        /// <summary>
        /// Возвращает число меньше двадцати прописью
        /// </summary>
        /// <param name="number">число от 0 до 19</param>
        /// <param name="useFemale">использовать женский род</param>
        private static string Parse(int number, bool useFemale = false)
        {
            string name = hundred[number];

            // если нужен женский род
            if (useFemale)
            {
                // Female forms are needed for thousands: 2000 gives "две тысячи", not "два".
                if (number == 1)
                    name = "одна ";

                if (number == 2)
                    name = "две ";
            }

            return name;
        }

        private static string Value(StringBuilder builder)
        {
            return builder.ToString().Trim();
        }

        public static string NumberToString(decimal value)
        {
            // Conversion to double can lose exact digits for values beyond about 15 significant
            // digits.
            return NumberToString((double)value);
        }

        public static string NumberToString(int value)
        {
            return NumberToString((double)value);
        }

        public static string NumberToString(double value)
        {
            StringBuilder res = new StringBuilder();
            // The sign and fractional part are dropped: -12.7 is spelled as 12. Zero returns an
            // empty string, not "ноль".
            value = Math.Truncate(Math.Abs(value));
            if (0 == value)
                return string.Empty;

            // сотни, десятки и единицы
            res.Append(Parse(value, rubles1, false));

            // Продолжаем, только если остались старшие разряды
            value = Math.Truncate(value / 1000);
            // Since value < 1000 and value % 1000 == 0 together hold only when value is 0, this
            // stops as soon as no higher digits remain.
            if ((value % 1000) == 0 && value < 1000)
                return Value(res);

            // тысячи (женский род: "одна тысяча")
            res.Insert(0, Parse(value, thousands, true));

            // Продолжаем, только если остались старшие разряды
            value = Math.Truncate(value / 1000);
            if ((value % 1000) == 0 && value < 1000)
                return Value(res);

            // миллионы
            res.Insert(0, Parse(value, millions));

            // Продолжаем, только если остались старшие разряды
            value = Math.Truncate(value / 1000);
            if ((value % 1000) == 0 && value < 1000)
                return Value(res);

            // миллиарды
            res.Insert(0, Parse(value, billions));

            // Продолжаем, только если остались старшие разряды
            value = Math.Truncate(value / 1000);
            if ((value % 1000) == 0 && value < 1000)
                return Value(res);

            // триллион
            res.Insert(0, Parse(value, tilions));

            // Продолжаем, только если остались старшие разряды
            value = Math.Truncate(value / 1000);
            if ((value % 1000) == 0 && value < 1000)
                return Value(res);

            // триллиард
            res.Insert(0, Parse(value, trilions));

            return Value(res);
        }
    }
}
