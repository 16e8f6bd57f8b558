/*
 * Recognizes parts of free-form address or name text with regular expressions, and adds three
 * markers for address kinds. AddressParser wraps the patterns and returns the first Regex match.
 * ZipCodeParser, ProvinceParser, CityParser and AddressLineParser each trim commas and spaces from
 * that match and copy it to every address of the item. AddressFullParser chains all four and falls
 * back to storing the whole text as the address line. Each recognizer catches ArgumentException on
 * its own and shows a message box, so a failure in one does not stop the next.
 */
namespace GALRIRIX.Economic.Subjects.Import
{
    using System;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using Economic.Subjects.Mock;

    using Economic.Import;
    using OBVEVO.Common.CS.USettings;

    /// <summary>
    /// Chains the four recognizers over the same text and then checks whether the result looks
    /// complete.
    /// </summary>
    public class AddressFullParser : ICellParser
    {
        public const string _name = "Распознать: Адрес полностью";

        public char Id
        {
            get { return 'I'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new AddressFullParser();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Null or empty text leaves the item unchanged. Each recognizer below scans the whole
            // original txt on its own and writes only its own field. A part it does not find keeps
            // its earlier value.
            if (String.IsNullOrEmpty(txt)) return;
            (new ZipCodeParser()).ParseToItem(txt, em);
            (new ProvinceParser()).ParseToItem(txt, em);
            (new CityParser()).ParseToItem(txt, em);
            (new AddressLineParser()).ParseToItem(txt, em);

            // Only the first address decides the fallback. If its province, city or address line
            // is still empty, Province and City are cleared and the whole txt goes to AddressLine
            // on that address, while a recognized ZipCode stays. Example: "123456, Город" has no
            // settlement prefix, so City stays empty (assuming it was empty before) and
            // AddressLine becomes "123456, Город".
            var ads = ParsersForColumnForm.GetAddress((IFullAddressed)em);
            if (ads.Count > 0)
            {
                // Read through IAddress because that type exposes Province, City and AddressLine
                // together.
                IAddress a = ads[0] as IAddress;
                if (String.IsNullOrEmpty(a.Province) || String.IsNullOrEmpty(a.City) || String.IsNullOrEmpty(a.AddressLine))
                {
                    a.Province = String.Empty;
                    a.City = String.Empty;
                    a.AddressLine = txt;
                }
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class AddressLineParser : ICellParser
    {
        public const string _name = "Распознать: Адрес в населённом пункте";

        public char Id
        {
            get { return 'A'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new AddressLineParser();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            Match m = null;
            // A null txt makes Regex.Match throw ArgumentNullException. That is an
            // ArgumentException, so it also ends in the message box.
            try
            {
                m = AddressParser.AddressLine(txt);
                // The first match is trimmed of commas and spaces at both ends. An empty result
                // leaves the addresses alone.
                if (m.Success)
                {
                    string r = m.Value.Trim(',', ' ');
                    if (r != "")
                    {
                        foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                            a.AddressLine = r;
                    }
                }
            }
            catch (ArgumentException) { MessageBox.Show("Ошибка синтаксиса в регекспе!"); }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class ProvinceParser : ICellParser
    {
        public const string _name = "Распознать: Регион";

        public char Id
        {
            get { return 'P'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new ProvinceParser();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            Match m = null;
            try
            {
                m = AddressParser.Province(txt);
                // The zip search runs on m.Value even when the province match failed. The value is
                // then empty, no digits are found, and the Success check below skips the write.
                var zip = AddressParser.ZipCode(m.Value);
                if (m.Success)
                {
                    // Zip digits caught inside the province match are removed. Example: in "123456
                    // Московская область, г. Город" the word run before "область" may include
                    // digits, so the match is "123456 Московская область". Removing "123456" and
                    // trimming gives "Московская область".
                    string r = zip.Success
                        ? m.Value.Replace(zip.Value, "").Trim(',', ' ')
                        : m.Value.Trim(',', ' ');
                    if (r != "")
                    {
                        foreach (OBVEVO.Common.CS.USettings.IAddressWithCustomProvince a in ParsersForColumnForm.GetAddress(ad))
                            a.Province = r;
                    }
                }
            }
            catch (ArgumentException) { MessageBox.Show("Ошибка синтаксиса в регекспе!"); }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class CityParser : ICellParser
    {
        public const string _name = "Распознать: Нас. пункт";

        public char Id
        {
            get { return 'C'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new CityParser();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            Match m = null;
            try
            {
                m = AddressParser.City(txt);
                // Street text caught inside the city match is cut out, because the city pattern's
                // run allows spaces and dots. Example: "г. Город ул. Мира" matches as a whole as
                // the city; AddressLine finds " ул. Мира" inside it, and removal plus trimming
                // leaves "г. Город". The prefix "г." is kept.
                var _addr1 = AddressParser.AddressLine(m.Value);
                if (m.Success)
                {
                    string r = _addr1.Success
                        ? m.Value.Replace(_addr1.Value, "").Trim(',', ' ')
                        : m.Value.Trim(',', ' ');
                    if (r != "")
                    {
                        foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                            a.City = r;
                    }
                }
            }
            catch (ArgumentException) { MessageBox.Show("Ошибка синтаксиса в регекспе!"); }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class ZipCodeParser : ICellParser
    {
        public const string _name = "Распознать: Индекс";

        public char Id
        {
            get { return 'Z'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new ZipCodeParser();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            Match m = null;
            try
            {
                // Takes the first run of five or six digits. In "1234567" the greedy quantifier
                // yields "123456".
                m = AddressParser.ZipCode(txt);
                if (m.Success)
                {
                    string r = m.Value.Trim(',', ' ');
                    if (r != "")
                    {
                        foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                            a.ZipCode = r;
                    }
                }
            }
            catch (ArgumentException) { MessageBox.Show("Ошибка синтаксиса в регекспе!"); }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class LastFirstMiddleNameParser : ICellParser
    {
        public char Id
        {
            get { return 'T'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new LastFirstMiddleNameParser();

        public string Name
        {
            get { return "Распознать: ФИО"; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            Match mc = null;
            try
            {
                // Group 1 is the first run of non-space characters. Group 2 is a word without dots
                // after whitespace, and group 3 another such word after whitespace or a dot. All
                // groups are required, so either all succeed or none do and nothing is written.
                // Example: "Иванов И.И." gives "Иванов", "И", "И"; "Иванов, Иван Петрович" gives
                // "Иванов" once the comma is trimmed.
                mc = Regex.Match(txt, @"([^\s]+)\s+([^\s.][^\s.]*)(?:\s+|\.)([^\s.][^\s.]*)");
                // The item is cast to INaturalPerson, matching this parser's Type.
                if (mc.Groups[1].Success)
                {
                    string r = mc.Groups[1].Value.Trim(',', ' ');
                    if (r != "")
                        ((INaturalPerson)em).LastName = r;
                }
                if (mc.Groups[2].Success)
                {
                    string r = mc.Groups[2].Value.Trim(',', ' ');
                    if (r != "")
                        ((INaturalPerson)em).FirstName = r;
                }
                if (mc.Groups[3].Success)
                {
                    string r = mc.Groups[3].Value.Trim(',', ' ');
                    if (r != "")
                        ((INaturalPerson)em).MiddleName = r;
                }
            }
            catch (ArgumentException) { MessageBox.Show("Ошибка синтаксиса в регекспе!"); }
        }

        public string Type
        {
            get { return typeof(Economic.Subjects.Mock.NaturalPerson).Name; }
        }

        #endregion
    }

    public class AddressLegal : ICellParser, ITypeAddress
    {
        public const string nameAddr = "Юридический адрес";

        /// <summary>
        /// typeAddress gives the short kind word, while Name and nameAddr carry the full column
        /// title.
        /// </summary>
        public string typeAddress
        {
            get { return "Юридический"; }
        }

        public char Id
        {
            get { return 'L'; }
        }

        #region ICellParser Members

        public static AddressLegal Instance = new AddressLegal();

        public string Name
        {
            get { return nameAddr; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Ignores both the text and the item. It only records nameAddr in the static shared
            // typeAddress list, and the Contains check keeps repeated cells from adding
            // duplicates.
            if (!ParsersForColumnForm.typeAddress.Contains(nameAddr))
                ParsersForColumnForm.typeAddress.Add(nameAddr);
        }

        public string Type
        {
            get { return "Address"; }
        }

        #endregion
    }


    public class AddressReal : ICellParser, ITypeAddress
    {
        public const string nameAddr = "Фактический адрес";

        public string typeAddress
        {
            get { return "Фактический"; }
        }

        public char Id
        {
            get { return 'F'; }
        }

        #region ICellParser Members

        public static AddressReal Instance = new AddressReal();

        public string Name
        {
            get { return nameAddr; }
            set { }
        }

        /// <summary>
        /// Same marker behaviour as AddressLegal, recording the actual-address title.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (!ParsersForColumnForm.typeAddress.Contains(nameAddr))
                ParsersForColumnForm.typeAddress.Add(nameAddr);
        }
        public string Type
        {
            get { return "Address"; }
        }
        #endregion
    }


    public class AddressPost : ICellParser, ITypeAddress
    {
        public const string nameAddr = "Почтовый адрес";

        public string typeAddress
        {
            get { return "Почтовый"; }
        }

        public char Id
        {
            get { return 'R'; }
        }

        #region ICellParser Members

        public static AddressPost Instance = new AddressPost();

        public string Name
        {
            get { return nameAddr; }
            set { }
        }

        /// <summary>
        /// Same marker behaviour as AddressLegal, recording the postal-address title.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (!ParsersForColumnForm.typeAddress.Contains(nameAddr))
                ParsersForColumnForm.typeAddress.Add(nameAddr);
        }
        public string Type
        {
            get { return "Address"; }
        }
        #endregion
    }



    public class AddressParser
    {
        public static Match AddressLine(string txt)
        {
            // An optional comma and spaces come first, then a street part: a type word before the
            // name, a type word after the name, or а/я. After that come an optional house marker
            // and number, optional корп and стр blocks, an optional flat or office marker, and a
            // trailing run that may include quotes. Bracket pairs such as [уУ] match either case,
            // while unbracketed markers such as корп and кв. match lower case only.
            string reg =
                @"\,?\s*((([уУ][лЛ][\. ]|[пП][рР]-[тТ][\. ]|[пП][еЕ][рР]-[кК][\. ]?|[пП][рР][\. ]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[шШ][\. ]|[мМ][кК][рР][\. ]|[пП][еЕ][рР][\. ]|[бБ]-[рР]|[нН][аА][бБ][\. ]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА][яЯ]|[вВ][уУ][лЛ][\. ]|[пП][лЛ][\. ]|[пП][лЛ][оО][щЩ][аА][\. ]?|[мМ][аА][йЙ][дД][\. ]?|[бБ][уУ][лЛ][\. ]|[бБ]-[рР]|[пП][рР][оО][сС][пП][\. ]?|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[пП][аА][рР][кК][\.]?)\s?[\w\s\.\-\d\/]+)|([\w\s\.\-\d\/]+\s([пП][еЕ][рР][еЕ][уУ][лЛ][оО][кК]|[шШ][\. ]|[шШ][оО][сС][сС][еЕ]|[пП][рР][оО][сС][пП][\. ]|[пП][рР]-[тТ][\. ]?|[пП][рР][оО][еЕ][зЗ][дД]|[пП][рР][\. ]|[мМ][кК][рР][\. ]|[нН][аА][бБ][\. ]|[пП][рР][оО][вВ][\. ]|[пП][рР][оО][вВ][уУ][лЛ][оО][кК]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[пП][лЛ][\. ]|[пП][лЛ][оО][щЩ][аА][\. ]?|[мМ][аА][йЙ][дД][\. ]?|[уУ][зЗ][вВ][iI][зЗ]|[сС][пП][уУ][сС][кК]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[шШ][оО][сС][еЕ]|[пП][рР][оО][їЇ][зЗ][дД]|[дД][оО][рР][оО][гГ][аА]|[пП][аА][рР][кК]|[аА][лЛ][еЕ][яЯ]|[тТ][уУ][пП][иИ][кК])|([аА]\/[яЯ])))\,?\s?([дД][\.]|[дД][оО][мМ]|[бБ][уУ][дД][\.]|[бБ][уУ][дД][иИ][нН][оО][кК])?[\s]?[№]?[\s]?[\d\/абвАБВ\-]*\,?\s?(\,?\s?((корп|кор)\.\s?)?[\d\/абвАБВ\-]*\,?\s?)?(\,?\s?(стр\.\s?)?[\d\/абвАБВ\-]*\,?\s?)?((кв\.|оф\.|ком\.|каб\.|офис|к\.|а\/я)\s?)?[\d\w\s\-""]*";
            return AddressParser.Parser(txt, reg);
        }

        public static Match City(string txt)
        {
            // The first alternative is a settlement-type prefix followed by a run of words,
            // spaces, dots, hyphens and digits, which stops at the next comma. The second is a
            // name followed by one of two suffix words.
            string reg =
                @"(([гГ][\. ]|[пП][\. ]|[пП][оО][сС][\. ]|[сС][\. ]|[мМ][\. ]|[сС][мМ][тТ][\. ]|[сС][тТ][\.]|[оО][сС][тТ][рР][\.])\s*[\w \.\-\d]+)|([\w \.\-\d]+\s)([сС][мМ][тТ][\. ]|[оО][сС][тТ][рР][\.]),*";
            return AddressParser.Parser(txt, reg);
        }

        public static Match Province(string txt)
        {
            // Alternation has the lowest precedence, so the leading optional comma and spaces
            // belong only to the first abbreviation. The short capital abbreviations match
            // anywhere in the text, since there are no word boundaries.
            string reg =
                @"\,?\s*РБ|РТ|ЧР|РМЭ|УР|ХМАО|РС ?\(Я\)|ЧАО|ЕАО|РД|КБР|МО|РА|АР [кК][рР][иИ][мМ]|([\w \-]+ ([оО][бБ][лЛ]\.|област[ьи]|кра[яй]))|([\w \)\(\-]*[рР]еспублика[\w \)\(\-]*)|([\w \)\(\-]*[рР]еспублiка[\w \)\(\-]*)|(\w+ (р-н|района?))";
            return AddressParser.Parser(txt, reg);
        }

        public static Match ZipCode(string txt)
        {
            return AddressParser.Parser(txt, @"(\d{5,6})");
        }

        #region Private

        private static Match Parser(string txt, string reg)
        {
            // Static Regex.Match keeps compiled patterns in its cache. An invalid pattern throws
            // ArgumentException, which is the exception the callers catch.
            return Regex.Match(txt, reg);
        }
        #endregion
    }
}
