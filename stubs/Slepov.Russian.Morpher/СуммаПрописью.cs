// Stand-in for the amount-in-words part of the Slepov Russian Morpher library
// (Slepov.Russian.СуммаПрописью): numbers and sums written out in Russian words with own rules.
// Only the members the callers use.
using System;
using System.Collections.Generic;
using System.Text;

namespace Slepov.Russian.СуммаПрописью
{
    public enum РодЧисло
    {
        Мужской,
        Женский,
        Средний,
    }

    /// <summary>A unit with its forms for 1, 2 and 5 of it (гривна, гривны, гривен).</summary>
    public class ЕдиницаИзмерения
    {
        public ЕдиницаИзмерения(РодЧисло род, string одна, string две, string пять)
        {
            Род = род;
            Одна = одна;
            Две = две;
            Пять = пять;
        }

        internal РодЧисло Род { get; }
        internal string Одна { get; }
        internal string Две { get; }
        internal string Пять { get; }

        /// <summary>The hundredth part of a currency (копейка), null for other units.</summary>
        internal ЕдиницаИзмерения Дробная { get; set; }

        internal string Форма(decimal число)
        {
            decimal lastTwo = число % 100, last = число % 10;
            if (lastTwo >= 11 && lastTwo <= 14 || last == 0 || last >= 5)
            {
                return Пять;
            }
            return last == 1 ? Одна : Две;
        }
    }

    public static class Валюта
    {
        public static readonly ЕдиницаИзмерения Рубли = new ЕдиницаИзмерения(РодЧисло.Мужской, "рубль", "рубля", "рублей")
        {
            Дробная = new ЕдиницаИзмерения(РодЧисло.Женский, "копейка", "копейки", "копеек"),
        };
    }

    public static class Сумма
    {
        /// <summary>
        /// A sum in words with its unit; a currency gets its hundredths in figures:
        /// "сто двадцать три рубля 45 копеек".
        /// </summary>
        public static string Пропись(double сумма, ЕдиницаИзмерения валюта)
        {
            decimal value = Math.Round(Math.Abs((decimal)сумма), 2);
            decimal whole = Math.Floor(value);
            var text = Число.Пропись(whole, валюта.Род, new StringBuilder()).Append(' ').Append(валюта.Форма(whole));
            if (валюта.Дробная != null)
            {
                decimal hundredths = (value - whole) * 100;
                text.Append(' ').Append(hundredths.ToString("00")).Append(' ').Append(валюта.Дробная.Форма(hundredths));
            }
            return text.ToString();
        }
    }

    public static class Число
    {
        private static readonly string[] Units = { "", "один", "два", "три", "четыре", "пять", "шесть", "семь", "восемь", "девять", "десять",
            "одиннадцать", "двенадцать", "тринадцать", "четырнадцать", "пятнадцать", "шестнадцать", "семнадцать", "восемнадцать", "девятнадцать" };
        private static readonly string[] Tens = { "", "", "двадцать", "тридцать", "сорок", "пятьдесят", "шестьдесят", "семьдесят", "восемьдесят", "девяносто" };
        private static readonly string[] Hundreds = { "", "сто", "двести", "триста", "четыреста", "пятьсот", "шестьсот", "семьсот", "восемьсот", "девятьсот" };

        private static readonly ЕдиницаИзмерения[] Classes =
        {
            new ЕдиницаИзмерения(РодЧисло.Женский, "тысяча", "тысячи", "тысяч"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "миллион", "миллиона", "миллионов"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "миллиард", "миллиарда", "миллиардов"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "триллион", "триллиона", "триллионов"),
        };

        /// <summary>The whole number in words followed by the unit: "сорок пять копеек".</summary>
        public static string Пропись(double число, ЕдиницаИзмерения единица)
        {
            decimal value = Math.Round(Math.Abs((decimal)число));
            return Пропись(value, единица.Род, new StringBuilder()).Append(' ').Append(единица.Форма(value)).ToString();
        }

        /// <summary>Appends the whole number in words, in the given gender, to the builder and returns it.</summary>
        public static StringBuilder Пропись(decimal число, РодЧисло род, StringBuilder результат)
        {
            decimal value = Math.Floor(Math.Abs(число));
            if (число < 0)
            {
                результат.Append("минус ");
            }
            if (value == 0)
            {
                return результат.Append("ноль");
            }
            var parts = new List<string>();
            int triad = (int)(value % 1000);
            value = Math.Floor(value / 1000);
            Triad(triad, род, parts);
            for (int i = 0; i < Classes.Length && value > 0; i++)
            {
                triad = (int)(value % 1000);
                value = Math.Floor(value / 1000);
                if (triad == 0)
                {
                    continue;
                }
                var words = new List<string>();
                Triad(triad, Classes[i].Род, words);
                words.Add(Classes[i].Форма(triad));
                parts.InsertRange(0, words);
            }
            return результат.Append(string.Join(" ", parts));
        }

        private static void Triad(int n, РодЧисло род, List<string> words)
        {
            if (n >= 100)
            {
                words.Add(Hundreds[n / 100]);
            }
            n %= 100;
            if (n >= 20)
            {
                words.Add(Tens[n / 10]);
                n %= 10;
            }
            if (n == 1 || n == 2)
            {
                words.Add(n == 1 ? (род == РодЧисло.Женский ? "одна" : род == РодЧисло.Средний ? "одно" : "один")
                                 : (род == РодЧисло.Женский ? "две" : "два"));
            }
            else if (n > 0)
            {
                words.Add(Units[n]);
            }
        }
    }
}
