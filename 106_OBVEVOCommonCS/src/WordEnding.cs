/*
 * Picks one of three noun forms for a count: the form for 1, the form for 2–4, or the form for
 * everything else. Each instance stores its three forms and passes them to the static selector.
 * Static properties expose shared instances for days, months, years and several other nouns. Their
 * word properties have public setters, so changing one changes it for every caller.
 */
namespace OBVEVO.Common.CS
{
    public class WordEnding
    {
        private static readonly WordEnding _day = new WordEnding("день", "дня", "дней");
        private static readonly WordEnding _month = new WordEnding("месяц", "месяца", "месяцев");
        private static readonly WordEnding _year = new WordEnding("год", "года", "лет");

        private static readonly WordEnding _objects = new WordEnding("объект", "объекта", "объектов");
        private static readonly WordEnding _string = new WordEnding("строка", "строки", "строк");
        private static readonly WordEnding _sendings = new WordEnding("отправление", "отправления", "отправлений");
        private static readonly WordEnding _rubs = new WordEnding("рубль", "рубля", "рублей");

        public string Word_1 { get; set; }
        public string Word_234 { get; set; }
        public string WordOther { get; set; }

        public WordEnding(string word_1, string word_234, string wordOther)
        {
            Word_1 = word_1;
            Word_234 = word_234;
            WordOther = wordOther;
        }

        public string GetWordEnding(int num)
        {
            return GetWordEnding(num, Word_1, Word_234, WordOther);
        }

        public static string GetWordEnding(int num, string word_1, string word_234, string wordOther)
        {
            // Counts whose last two digits are 11–19, such as 12 or 111, always take the other
            // form, before the last digit is looked at.
            if ((num % 100 > 10) && (num % 100 < 20))
                return wordOther;

            // Otherwise the last digit decides: 21 gives word_1, 34 gives word_234, and 25 or 30
            // gives wordOther.
            switch (num % 10)
            {
                case 1:
                    return (word_1);
                case 2:
                case 3:
                case 4:
                    return (word_234);
                default:
                    return (wordOther);
            }
        }

        public static WordEnding Days { get { return _day; } }
        public static WordEnding Monthes { get { return _month; } }
        public static WordEnding Years { get { return _year; } }

        public static WordEnding Objects { get { return _objects; } }
        public static WordEnding Strings { get { return _string; } }
        public static WordEnding Sendings { get { return _sendings; } }
        public static WordEnding Rubs { get { return _rubs; } }
    }
}
