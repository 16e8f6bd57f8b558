/*
 * Converts the report models of the manager's procedure into the element objects of the
 * ФайлДокументОтчетАУ report document, with one extension method for each source model.
 * Section-level toFns overloads loop over their source collections and call lower-level overloads,
 * so the mapping nests from whole sections down to single cards, accounts, people and sums. Shared
 * helpers normalise raw text along the way: FormatSum rounds money strings, FormatDate,
 * FormatWordedDate and DateValideAndFormat turn differently shaped date strings into dd.MM.yyyy,
 * flToFnsFIO splits a full name, and PutCheckedValue turns empty optional strings into null. Where
 * a value is absent, FakeInn and FakeDate supply fixed strings, and buildFileId assembles the file
 * identifier from the debtor's INN and the report date. The class keeps no mutable state, and its
 * only field is the ru-RU culture used for exact date parsing.
 */
using GARTARO.Data.CS.ManagerProcedure.Report;
using Newtonsoft.Json.Linq;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data.DBCommon;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GARTARO.FnsReportPreviewPersonal.Report
{
    /// <summary>
    /// Stateless set of extension and helper methods, so callers can map each model section on its
    /// own and in any order.
    /// </summary>
    public static class AmaToFnsExtensions
    {
        /// <summary>
        /// Builds the identifier as underscore-separated parts: prefix, region code twice, INN
        /// (plus a suffix for 10-digit INNs), report date as yyyyMMdd, and a trailing 1.
        /// </summary>
        public static string buildFileId(this Информация_для_отчета_АУ baseModel)
        {
            // Constant head of the identifier, and every later step appends to it.
            string FileId = "\u0055\u0054_\u004F\u0054\u0043\u0048\u0041\u0055\u0044\u0054"; // UT_OTCHAUDT
            string innOfDebtor = baseModel.Должник.ИНН;
            // A missing INN is replaced by a fixed string whose length follows the debtor
            // category, 12 characters for "Физическое лицо" and 10 otherwise, so the later length
            // test still tells the two kinds apart.
            if (innOfDebtor == null)
            {
                if ("Физическое лицо".Equals(baseModel.Должник.Категория))
                {
                    innOfDebtor = FakeInn(true);
                }
                else
                {
                    innOfDebtor = FakeInn(false);
                }
            }
            // Takes characters 2 to 6 of the INN, so the INN must have at least six characters or
            // Substring throws. For INN "1234567890" this gives "23456".
            string innRegCode = innOfDebtor.Substring(1, 5);
            FileId += "_" + innRegCode;
            // The same code is appended a second time, so the identifier carries two identical
            // segments, e.g. "_23456_23456".
            FileId += "_" + innRegCode;
            FileId += "_" + innOfDebtor;
            // Only INNs whose length is not 12 get the nine-digit code, and it is appended
            // straight after the INN with no underscore, e.g. "_1234567890183101001".
            if (12 != innOfDebtor.Length)
                FileId += "183101001"; //! код причины постановки на учет (КПП)
            // Дата_отчета is split on dots and assumed to be dd.MM.yyyy. The parts are reversed
            // into yyyyMMdd, and a string with fewer than three parts throws
            // IndexOutOfRangeException.
            string[] date = baseModel.Дата_отчета.Split('.');
            FileId += "_" + date[2] + date[1] + date[0];
            FileId += "_1";
            return FileId;
        }

        /// <summary>
        /// Maps the procedure name to the report's procedure type. The two listed property-sale
        /// cases give Item2, and every other name, known or not, gives Item1.
        /// </summary>
        public static ФайлДокументОтчетАУТипПроц procedureTypeFromAma(string amaType)
        {
            switch (amaType)
            {
                case "Конкурсное производство": return ФайлДокументОтчетАУТипПроц.Item1;
                case "Отсутствующий должник": return ФайлДокументОтчетАУТипПроц.Item1;
                case "Реализация имущества": return ФайлДокументОтчетАУТипПроц.Item2;
                case "Умерший должник": return ФайлДокументОтчетАУТипПроц.Item2;
                default: return ФайлДокументОтчетАУТипПроц.Item1;
            }
        }
        

        /// <summary>
        /// Assembles the manager block: the name parts go straight into ФИОТип, the SRO comes from
        /// its own overload, and the insurance list joins the JSON-listed policies with the extra
        /// policy.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУ toFns(this Data.CS.ManagerProcedure.Report.Models.Управляющий value)
        {
            ФайлДокументОтчетАУСведАУ resultFnsAu = new ФайлДокументОтчетАУСведАУ();
            resultFnsAu.ФИО = new ФИОТип(value.Фамилия, value.Имя, value.Отчество);
            resultFnsAu.СвСРО = toFns(value.СРО);
            List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> insurances = new List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            // Policies parsed from the JSON text come first in the array, and the extra policy is
            // appended after them.
            insurances.AddRange(parseAmaInsurance(value.Страховки));
            // That overload returns null when the insurer name or contract number is missing, so
            // the extra policy is added only when both are present.
            ФайлДокументОтчетАУСведАУДогСтрОтвАУ _extra_insurance = toFns(value.Доп_страхование);
            if (_extra_insurance != null)
            {
                insurances.Add(_extra_insurance);
            }
            resultFnsAu.ДогСтрОтвАУ = insurances.ToArray();
            resultFnsAu.ИННФЛ = value.ИНН;
            resultFnsAu.АдресАУ = value.Адрес_корреспонденции;
            return resultFnsAu;
        }

        /// <summary>
        /// Returns Item1 for any input, and amaType is not read. procedureTypeFromAma is the method
        /// that actually maps names.
        /// </summary>
        public static ФайлДокументОтчетАУТипПроц getFnsFromAmaType(string amaType)
        {
            return ФайлДокументОтчетАУТипПроц.Item1;
        }

        /// <summary>
        /// Parses a JSON array of policy objects into contract records. A null or empty string
        /// yields an empty list, and each element is read through its "Name", "Number", "StartDate"
        /// and "EndDate" keys.
        /// </summary>
        public static List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> parseAmaInsurance(string value)
        {
            List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> insurances = new List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            if (!string.IsNullOrEmpty(value))
            {
                // JArray.Parse throws if the text is not a JSON array, so any other JSON shape
                // fails here.
                JArray insurancesJson = (JArray)JArray.Parse(value);
                foreach (var insuranceToken in insurancesJson)
                {
                    ФайлДокументОтчетАУСведАУДогСтрОтвАУ insurance = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
                    insurance.НаимОрг = insuranceToken["Name"].Value<string>();
                    
                    // The "Number" text is split on every occurrence of "от". For "123, от 5 марта
                    // YYYY г." this gives "123, " and " 5 марта YYYY г.", that is, the number
                    // before the first "от" and the date after the last one.
                    string[] numberAndDate = insuranceToken["Number"].Value<string>().Split(new string[] { "от" }, StringSplitOptions.None);
                    if (numberAndDate.Length != 0)
                    {
                        // Commas and surrounding spaces are stripped from the number part, so
                        // "123, " becomes "123".
                        insurance.НомДог = numberAndDate[0].Replace(",", "").Trim();
                    } else
                    {
                        insurance.НомДог = "0";
                    }
                    // The worded date is used only when a non-blank part follows "от".
                    // FormatWordedDate can still return null if the result does not parse, and
                    // with no date part the fixed date from FakeDate is used.
                    if (numberAndDate.Length > 1 && !string.IsNullOrEmpty(numberAndDate.Last().Trim()))
                    {
                        insurance.ДатаДог = FormatWordedDate(numberAndDate.Last().Trim());
                    }
                    else 
                    {
                        insurance.ДатаДог = FakeDate();
                    }
                    // Start and end values are expected as "MM/dd/yyyy" followed by a
                    // space-separated time. Only the date token is kept and reformatted to
                    // dd.MM.yyyy, and any other shape makes FormatDate throw ArgumentException.
                    insurance.ДатаНач = FormatDate(insuranceToken["StartDate"].Value<string>().Split(' ')[0]);
                    insurance.ДатаОкон = FormatDate(insuranceToken["EndDate"].Value<string>().Split(' ')[0]);
                    // Policies from the JSON list get contract type Item1, whereas the extra
                    // policy mapped from Страхование gets Item3.
                    insurance.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item1;
                    insurances.Add(insurance);
                }
            }
            return insurances;
        }
        
        /// <summary>
        /// Reformats a date string in a given exact format to dd.MM.yyyy. Empty or null input
        /// returns an empty string rather than null, and input that does not match the format
        /// throws.
        /// </summary>
        private static string FormatDate(string dateTimeString, string expectedFormat = "MM/dd/yyyy")
        {
            if (string.IsNullOrEmpty(dateTimeString))
                return "";
            // In a custom format "/" means the culture's date separator, which is a dot for ru-RU.
            // Quoting it as "'/'" makes the slash literal, so "MM/dd/yyyy" matches slash-separated
            // input, while formats without slashes such as "dd.MM.yyyy" pass through unchanged.
            if (DateTime.TryParseExact(dateTimeString, expectedFormat.Replace("/", "'/'"), ruRU, DateTimeStyles.AllowLeadingWhite, out DateTime dateA))
            {
                return dateA.ToString("dd.MM.yyyy");
            } else
            {
                // The exception message is the rejected input itself, and nothing here catches it,
                // so it propagates to the caller of the mapping method.
                throw new ArgumentException(dateTimeString);
            }
        }

        /// <summary>
        /// Turns a Russian worded date into dd.MM.yyyy. For example, "5 марта YYYY г." loses " г.",
        /// becomes "5.03.YYYY" and then "05.03.YYYY", and is finally parsed and reformatted. The
        /// input must not be null, because Replace is called on it directly.
        /// </summary>
        public static string FormatWordedDate(string Дата_текстом)
        {
            string result = Дата_текстом;
            // The year marker is removed first. Month names are matched only with a space on each
            // side, so a month at the very start or end of the string is left as a word and the
            // final parse then fails.
            result = result.Replace(" г.", "");
            result = result.Replace(" января ", ".01.");
            result = result.Replace(" февраля ", ".02.");
            result = result.Replace(" марта ", ".03.");
            result = result.Replace(" апреля ", ".04.");
            result = result.Replace(" мая ", ".05.");
            result = result.Replace(" июня ", ".06.");
            result = result.Replace(" июля ", ".07.");
            result = result.Replace(" августа ", ".08.");
            result = result.Replace(" сентября ", ".09.");
            result = result.Replace(" октября ", ".10.");
            result = result.Replace(" ноября ", ".11.");
            result = result.Replace(" декабря ", ".12.");

            // A dot at index 1 means a single-digit day, which is padded with a leading zero.
            int indOfDot = result.IndexOf('.');
            // 5. -> 05.
            if (1 == indOfDot)
                result = "0" + result;

            // isRequired is false here, so an unparsable result yields null rather than the fixed
            // date.
            return DateValideAndFormat(result, false);
        }

        /// <summary>
        /// Maps the extra liability insurance into a contract record, or returns null when it lacks
        /// an insurer name or contract number.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУДогСтрОтвАУ toFns(this Data.CS.ManagerProcedure.Report.Models.Страхование value)
        {
            ФайлДокументОтчетАУСведАУДогСтрОтвАУ insurance = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
            insurance.НаимОрг = value.Страховщик;
            insurance.ИННЮЛ = value.ИНН;
            // Договор may be null, and the null-conditional call then leaves numberAndDate null,
            // which sends the method down the "0" number and fixed-date branches.
            string[] numberAndDate = value.Договор?.Split(new string[] { "от" }, StringSplitOptions.None);
            if (numberAndDate != null && numberAndDate.Length != 0)
            {
                insurance.НомДог = numberAndDate[0].Replace(",", "").Trim();
            }
            else
            {
                insurance.НомДог = "0";
            }
            // Unlike parseAmaInsurance, any part after "от" is treated as a date here, even a
            // blank one, and FormatWordedDate then returns null for it.
            if (numberAndDate != null && numberAndDate.Length > 1)
            { 
                //! В АМА только один раз упоминается дата договора, поэтому дата начала совпадает с датой заключения договора
                insurance.ДатаДог = FormatWordedDate(numberAndDate.Last().Trim());
                insurance.ДатаНач = insurance.ДатаДог;
            }
            else
            {
                insurance.ДатаДог = FakeDate();
                insurance.ДатаНач = FakeDate();
            }
            // The end date is always the fixed value from FakeDate.
            insurance.ДатаОкон = FakeDate();
            insurance.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item3;
            
            // An empty number, as produced by a contract text that starts with "от", rejects the
            // record; the "0" fallback does not, because it is non-empty.
            if (insurance.НаимОрг == null || string.IsNullOrEmpty(insurance.НомДог))
                return null;
            return insurance;
        }

        /// <summary>
        /// Maps a legal-entity debtor: name, INN, legal address, the first OKVED code found in the
        /// free text, and all cards and accounts.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжЮЛ toFns(this Data.CS.ManagerProcedure.Report.Models.Должник value)
        {
            ФайлДокументОтчетАУСвДолжСвДолжЮЛ resultFnsDtor = new ФайлДокументОтчетАУСвДолжСвДолжЮЛ();
            resultFnsDtor.НаимОрг = value.Наименование;
            resultFnsDtor.ИННЮЛ = value.ИНН;
            resultFnsDtor.АдресЮрд = value.Юридический_адрес;
            if (!string.IsNullOrEmpty(value.ОКВЭД))
            {
                // The alternatives run from the longest code form to the shortest, so at each
                // position the regex takes the fullest match, e.g. "47.11.2 Торговля" yields
                // "47.11.2" rather than "47.11".
                string regexExp = @"[0-9]{2}\.[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{2}\.[0-9]{1}|[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{1}|[0-9]{2}";
                Regex regex = new Regex(regexExp,
                    RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Singleline);
                // Only the first match is kept, and text with no two-digit run leaves ОКВЭД unset.
                MatchCollection matches = regex.Matches(value.ОКВЭД);
                if (matches != null && matches.Count > 0)
                {
                    resultFnsDtor.ОКВЭД = matches[0].Value.ToString();
                }
            }

            // Cards come before accounts in the resulting array. Both source collections must be
            // non-null, or foreach throws.
            List<СчетКартТип> fnsCards = new List<СчетКартТип>();
            foreach (var card in value.Банковские_карты_должника)
            { 
                fnsCards.Add(toFns(card));
            }
            foreach (var account in value.Счета_должника)
            { 
                fnsCards.Add(toFns(account));
            }
            resultFnsDtor.СвСчетКарт = fnsCards.ToArray();

            return resultFnsDtor;
        }

        /// <summary>
        /// Maps a debtor who is a private person. The full name is split into its parts, the legal
        /// address goes to the registration address, and cards and accounts are collected exactly
        /// as for a legal entity.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжФЛ toFnsPersonal(this Data.CS.ManagerProcedure.Report.Models.Должник value)
        {
            ФайлДокументОтчетАУСвДолжСвДолжФЛ resultFnsDtor = new ФайлДокументОтчетАУСвДолжСвДолжФЛ();
            // The name field without any previous full name is split on spaces, so only its first
            // three words are kept.
            resultFnsDtor.ФИО = flToFnsFIO(value.Наименование_без_предыдущего_ФИО);
            resultFnsDtor.СНИЛС = value.СНИЛС;
            resultFnsDtor.АдресРег = value.Юридический_адрес;
            // A missing INN is replaced by the fixed 12-character value, which matches the length
            // used for private persons in buildFileId.
            resultFnsDtor.ИННФЛ = value.ИНН != null ? value.ИНН : FakeInn(true);

            List<СчетКартТип> fnsCards = new List<СчетКартТип>();
            foreach (var card in value.Банковские_карты_должника)
            {
                fnsCards.Add(toFns(card));
            }
            foreach (var account in value.Счета_должника)
            {
                fnsCards.Add(toFns(account));
            }
            resultFnsDtor.СвСчетКарт = fnsCards.ToArray();

            return resultFnsDtor;
        }

        /// <summary>
        /// Copies the court-case fields one to one. All dates are taken as strings exactly as
        /// stored in Даты, with no reformatting.
        /// </summary>
        public static ФайлДокументОтчетАУСвДелБанкр toFns(this Data.CS.ManagerProcedure.Report.Models.СудебноеДело value)
        {
            ФайлДокументОтчетАУСвДелБанкр resultLegalCase = new ФайлДокументОтчетАУСвДелБанкр();
            resultLegalCase.НаимАрбСуд = value.Суд;
            resultLegalCase.НомерДел = value.Номер;
            resultLegalCase.ДатаПринЗв = value.Даты.Принято_заявление;
            resultLegalCase.ДатаПринАкт = value.Даты.Введена_процедура;
            resultLegalCase.ДатаВнес = value.Даты.Резолютивная_часть;
            resultLegalCase.ДатаНазнач = value.Даты.Назначен_АУ;
            resultLegalCase.ДатаЗавер = value.Даты.Конец;
            resultLegalCase.ДатаПрод = value.Даты.Продлена_до;
            resultLegalCase.ОснПрод = value.ОснованиеРод;
            return resultLegalCase;
        }
        
        /// <summary>
        /// Maps the SRO block. The single Адрес value fills both the legal and the actual address.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУСвСРО toFns(this Data.CS.ManagerProcedure.Report.Models.СРО сро)
        {
            ФайлДокументОтчетАУСведАУСвСРО resultFnsSro = new ФайлДокументОтчетАУСведАУСвСРО();
            resultFnsSro.НаимОрг = сро.Название;
            resultFnsSro.АдресЮрд = сро.Адрес;
            resultFnsSro.РегНом = сро.ЕГРСРОАУ;
            resultFnsSro.ИННЮЛ = сро.ИНН;
            resultFnsSro.АдресФакт = сро.Адрес;
            return resultFnsSro;
        }

        /// <summary>
        /// Concatenates the two asset sections, current assets first and then non-current assets.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this Data.CS.ManagerProcedure.Report.Models.КонкурснаяМасса value)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> арёsult = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            арёsult.AddRange(toFns(value.Оборотные_активы, true));
            арёsult.AddRange(toFns(value.Внеоборотные_активы, false));
            return арёsult.ToArray();
        }
        
        /// <summary>
        /// Emits one record for each subcategory of each category of each group. Every record takes
        /// the four sums from the enclosing category's totals, so a category with two subcategories
        /// yields two records with the same sums, and a category with no subcategories yields none.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this Data.CS.ManagerProcedure.Report.Models.Активы list, bool in_rotation)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> result = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            foreach (var group in list.Группы_объектов)
            {
                foreach (var categories in group.Категории_объектов)
                {
                    foreach (var subcategories in categories.Подкатегории_объектов_КМ)
                    {
                        ФайлДокументОтчетАУСвИнвИмущ fnsSelf = new ФайлДокументОтчетАУСвИнвИмущ();
                        // The pledge flag is set to Item0 for every record built here, whatever
                        // the in_rotation argument.
                        fnsSelf.ПрЗалог = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
                        // Each cost value is converted by an explicit cast to decimal, with the
                        // balance and market values for inclusion and exclusion kept apart.
                        fnsSelf.БалСтИскл = (decimal)categories.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;
                        fnsSelf.БалСтВкл = (decimal)categories.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;
                        fnsSelf.РынСтИскл = (decimal)categories.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;
                        fnsSelf.РынСтВкл = (decimal)categories.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;

                        // Item17 is the default kind of property, and it stays in place when the
                        // group name matches none of the descriptions below.
                        fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17;
                        // The group name is compared, exactly and case-sensitively, with the
                        // description of each SystemItemGroups member, and the first match picks
                        // the kind.
                        if (SystemItemGroups.Деньги.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item1;
                        } else if (SystemItemGroups.Краткосрочные_финансовые_вложения.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                        } else if (SystemItemGroups.Доля_в_обществе.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item15;
                        } else if (SystemItemGroups.Дебиторка.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                        } else if (SystemItemGroups.Земля.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item4;
                        } else if (SystemItemGroups.Доля_в_иностр_компании.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item5;
                        } else if (SystemItemGroups.Высоколиквидное.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item7;
                        } else if (SystemItemGroups.Долгосрочные_финансовые_вложения.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item8;
                        } else if (SystemItemGroups.Ценные_бумаги.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item9;
                        } else if (SystemItemGroups.Материалы_и_МПЗ_и_запасы_и_незавершка.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item10;
                        } else if (SystemItemGroups.Объекты_культурного_наследия.GetDescription().Equals(group.Наименование))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item16;
                        }
                        result.Add(fnsSelf);
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Concatenates the citizen's property, pledged objects first (pledge flag set) and then
        /// objects not under pledge.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this Data.CS.ManagerProcedure.Report.Models.ИмуществоГражданина value)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> result = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            result.AddRange(toFns(value.Объекты_в_залоге, true));
            result.AddRange(toFns(value.Объекты_не_в_залоге, false));
            return result.ToArray();
        }
        
        /// <summary>
        /// Emits one record for each object in each category, with the pledge flag set from the
        /// deposit argument: Item1 when true and Item0 when false.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this List<Data.CS.ManagerProcedure.Report.Models.Категория_объектов_ИГ> value, bool deposit)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> result = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            ФайлДокументОтчетАУСвИнвИмущПрЗалог depositValue = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
            if (deposit)
            {
                depositValue = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item1;
            }
            
            foreach (var category in value)
            {
                foreach (var item in category.Список_объектов)
                {
                    ФайлДокументОтчетАУСвИнвИмущ fnsSelf = new ФайлДокументОтчетАУСвИнвИмущ();
                    // Every record built here gets property type Item1.
                    fnsSelf.ТипИмущ = ФайлДокументОтчетАУСвИнвИмущТипИмущ.Item1;
                    // For a citizen's property the manager's estimate fills the balance-cost
                    // fields and the appraiser's estimate fills the market-cost fields, for both
                    // inclusion and exclusion.
                    fnsSelf.БалСтВкл = (decimal)item.Сведения_о_стоимости.Включается.Стоимость_от_АУ;
                    fnsSelf.РынСтВкл = (decimal)item.Сведения_о_стоимости.Включается.Стоимость_от_оценщика;
                    fnsSelf.БалСтИскл = (decimal)item.Сведения_о_стоимости.Исключается.Стоимость_от_АУ;
                    fnsSelf.РынСтИскл = (decimal)item.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика;
                    fnsSelf.НаимИмущ = item.Наименование_объекта;
                    fnsSelf.ПрЗалог = depositValue;
                    // Item17 is the fallback kind when the category name matches none of the
                    // SystemPersonalItemGroups descriptions tested below.
                    fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17;

                    // An immovable-property category gives Item11, but an object whose Подгруппа
                    // is exactly "Земельные участки" inside it is switched to Item13.
                    if (SystemPersonalItemGroups.ImmovableProperty.GetDescription().Equals(category.Наименование))
                    {
                        fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item11;
                        //! Just in case
                        if ("Земельные участки".Equals(item.Подгруппа))
                        {
                            fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item13;
                        }
                    }
                    else if (SystemPersonalItemGroups.Транспортные_средства.GetDescription().Equals(category.Наименование))
                    {
                        fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item12;
                    }
                    else if (SystemPersonalItemGroups.Права_требования.GetDescription().Equals(category.Наименование))
                    {
                        fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                    }
                    else if (SystemPersonalItemGroups.Жилье.GetDescription().Equals(category.Наименование))
                    {
                        fnsSelf.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                    }
                    result.Add(fnsSelf);
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps each cash receipt into one record, keeping the order of the source array. The array
        /// must be non-null.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмДенСр[] toFns(this Data.CS.ManagerProcedure.Report.Models.Поступление[] value)
        {
            List<ФайлДокументОтчетАУСвРазмДенСр> list = new List<ФайлДокументОтчетАУСвРазмДенСр>();
            foreach (var item in value)
            {
                ФайлДокументОтчетАУСвРазмДенСр fnsMoneySrc = new ФайлДокументОтчетАУСвРазмДенСр();
                // An empty source becomes null, so the element is left out rather than written as
                // an empty string.
                fnsMoneySrc.СвИсточ = PutCheckedValue(item.Источник, true);
                // The sum string is rounded to two decimal places through FormatSum, while the
                // date is copied as it is.
                fnsMoneySrc.СуммПост = FormatSum(item.Сумма);
                fnsMoneySrc.ДатаПост = item.Дата;
                list.Add(fnsMoneySrc);
            }
            return list.ToArray();
        }

        /// <summary>
        /// Builds one debt-collection record per receivable. It rounds the sums, reduces the share
        /// to an integer percentage, reformats the claim and lawsuit dates, and decides from the
        /// INN whether the debtor is an organisation or a person.
        /// </summary>
        public static ФайлДокументОтчетАУСвВзысЗадол[] toFns(this Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке value)
        {
            List<ФайлДокументОтчетАУСвВзысЗадол> list = new List<ФайлДокументОтчетАУСвВзысЗадол>();
            foreach (var item in value.Дебиторка)
            {
                ФайлДокументОтчетАУСвВзысЗадол fnsInfoAbDebtInd = new ФайлДокументОтчетАУСвВзысЗадол();
                fnsInfoAbDebtInd.СуммЗадол = FormatSum(item.Сумма);
                fnsInfoAbDebtInd.СуммУдЗад = FormatSum(item.Сумма_от_взыскания);
                // Everything from the '%' sign onward is removed and the rest is parsed as a
                // decimal and truncated, so "12.7%" gives 12. A value without '%' makes Remove
                // receive -1 and throw.
                int nShare = (int)decimal.Parse(item.Доля_в_общей_задолженности.Remove(item.Доля_в_общей_задолженности.IndexOf('%')));
                // A share of 0 or above 100 leaves the field null.
                fnsInfoAbDebtInd.ДолОбщЗад = (nShare != 0 && nShare <= 100) ? $"{nShare}" : null;

                if (item.Заседание_суда?.Дата_отправления_иска != null)
                {
                    // The date's string form is cut at the first space and parsed as dd.MM.yyyy.
                    // If the current culture prints dates in another order, FormatDate throws.
                    fnsInfoAbDebtInd.ДатаНапрЗв = FormatDate(item.Заседание_суда?.Дата_отправления_иска?.ToString()?.Split(' ')[0], "dd.MM.yyyy");
                }
                if (item.Претензия?.Дата_отправки != null)
                {
                    fnsInfoAbDebtInd.ДатаНапрПр = FormatDate(item.Претензия?.Дата_отправки?.ToString()?.Split(' ')[0], "dd.MM.yyyy");
                }

                // The order date always gets the fixed value from FakeDate.
                fnsInfoAbDebtInd.ДатаПрик = FakeDate();

                // Дебитор is expected as "Name, ИНН: digits". srcMas[0] is always the name part,
                // and a second part appears only when the separator occurs.
                string[] srcMas = item.Дебитор.Split(new string[] { ", ИНН: " }, StringSplitOptions.None);
                string inn = item.ИНН;
                if (string.IsNullOrEmpty(inn))
                {
                    // The INN embedded in Дебитор is used only when the dedicated ИНН field is
                    // empty and the text splits into exactly two parts.
                    if (2 == srcMas.Length && !string.IsNullOrEmpty(srcMas[1])) 
                    { 
                        inn = srcMas[1];
                    }
                }
                // A missing or non-numeric INN fails long.TryParse, and the debtor is then written
                // as an organisation with its name only.
                bool isDigit = long.TryParse(inn, out long result);
                if (isDigit)
                {
                    // A numeric 10-digit INN denotes an organisation. Any other numeric length,
                    // such as 12 digits, is treated as a private person whose name is split into
                    // surname, name and patronymic.
                    if (10 == inn.Length)
                    {
                        fnsInfoAbDebtInd.Item = new СвЮЛНТип { НаимОрг = srcMas[0], ИННЮЛ = inn };
                    }
                    else
                    {
                        fnsInfoAbDebtInd.Item = new СвФЛНТип { ФИО = flToFnsFIO(srcMas[0]), ИННФЛ = inn };
                    }
                }
                else
                {
                    fnsInfoAbDebtInd.Item = new СвЮЛНТип { НаимОрг = srcMas[0] };
                }
                list.Add(fnsInfoAbDebtInd);
            }
            return list.ToArray();
        }

        /// <summary>
        /// Maps each measure into a record with the fixed measure type Item7, the measure text, its
        /// date as dd.MM.yyyy, and its result.
        /// </summary>
        public static ФайлДокументОтчетАУМерОбСохр[] toFns(this Data.CS.ManagerProcedure.Report.Models.Мера[] value)
        {
            List<ФайлДокументОтчетАУМерОбСохр> list = new List<ФайлДокументОтчетАУМерОбСохр>();
            foreach (var item in value)
            {
                ФайлДокументОтчетАУМерОбСохр fnsProMerInfo = new ФайлДокументОтчетАУМерОбСохр();
                // An empty result leaves the field unset, i.e. null.
                if (!string.IsNullOrEmpty(item.Результат))
                    fnsProMerInfo.РезПринМер = item.Результат;
                fnsProMerInfo.ТипМер = ФайлДокументОтчетАУМерОбСохрТипМер.Item7;
                // A null date gives a null string through the null-conditional call.
                fnsProMerInfo.ДатаПринМер = item.Дата_принятой_меры?.ToString("dd.MM.yyyy");
                fnsProMerInfo.СутьМер = item.Принятая_мера;
                list.Add(fnsProMerInfo);
            }
            return list.ToArray();
        }

        /// <summary>
        /// Fills the register-formation block from three sources: publication details and counts
        /// from the register model, the register holder's address and contract, and the manager as
        /// the responsible person.
        /// </summary>
        public static ФайлДокументОтчетАУФормРеестр toFns(this Data.CS.ManagerProcedure.Report.Models.ФормированиеРеестра value, Data.CS.ManagerProcedure.Report.Models.Управляющий управляющий, Data.CS.ManagerProcedure.Report.Models.Реестродержатель реестродержатель)
        {
            ФайлДокументОтчетАУФормРеестр resultFormingRegister = new ФайлДокументОтчетАУФормРеестр();
            resultFormingRegister.НомГазет = PutCheckedValue(value.Публикация_о_введении.Номер_газеты, true);
            resultFormingRegister.НомОбъяв = PutCheckedValue(value.Публикация_о_введении.Номер_объявления, true);
            resultFormingRegister.ДатаОбъяв = PutCheckedValue(value.Публикация_о_введении.Дата_объявлениея, true);
            resultFormingRegister.НомПублЕФРСБ = PutCheckedValue(value.Публикация_о_введении.Номер_публикации_ЕФРСБ, true);
            resultFormingRegister.ДатаОбЕФРСБ = PutCheckedValue(value.Публикация_о_введении.Дата_объявления_ЕФРСБ, true);
            // Дата_закрытия_реестра must be non-null, because FormatWordedDate calls Replace on it
            // directly.
            resultFormingRegister.ДатаЗакр = FormatWordedDate(value.Дата_закрытия_реестра);
            // Counts are converted to strings before the empty check, so a zero count stays "0"
            // and is not dropped.
            resultFormingRegister.ВсегоЗаяв = PutCheckedValue(value.Всего_рассмотрено_заявленных_требований.ToString(), true);
            // The same total fills both ВсегоЗаявСум and ОбщСумм.
            resultFormingRegister.ВсегоЗаявСум = value.Общая_сумма_требований;
            resultFormingRegister.ЗаявВозр = PutCheckedValue(value.Заявлено_и_рассмотрено_возражений.ToString(), true);
            resultFormingRegister.РешОтказ = PutCheckedValue(value.Принято_решений_об_отказе.ToString(), true);
            resultFormingRegister.ПринРешВкл = PutCheckedValue(value.Принято_решений_о_включении.ToString(), true);
            resultFormingRegister.КолКред = (decimal)value.Количество_кредиторов_включенных_в_реестр;
            resultFormingRegister.ОбщСумм = value.Общая_сумма_требований;
            resultFormingRegister.АдрРеесДерж = PutCheckedValue(реестродержатель.Адрес, true);
            resultFormingRegister.НомДог = PutCheckedValue(реестродержатель.Номер_договора, true);
            resultFormingRegister.ДатаДог = PutCheckedValue(реестродержатель.Дата_договора, true);
            // The manager is written as a private person with INN and name; the name parts are
            // taken directly, not split from one string.
            resultFormingRegister.Item = new СвФЛТип { ИННФЛ = управляющий.ИНН, ФИО = new ФИОТип(управляющий.Фамилия, управляющий.Имя, управляющий.Отчество) };
            return resultFormingRegister;
        }

        /// <summary>
        /// Counts dismissed and remaining employees from the array lengths, then lists the
        /// remaining employees first and the dismissed ones after them. Both arrays must be
        /// non-null.
        /// </summary>
        public static ФайлДокументОтчетАУСвРаботник toFns(this Data.CS.ManagerProcedure.Report.Models.Работники value)
        {
            ФайлДокументОтчетАУСвРаботник resultInfoEmployees = new ФайлДокументОтчетАУСвРаботник();
            resultInfoEmployees.КолРабУвол = value.Уволенные.Length.ToString();
            resultInfoEmployees.КолРабПрод = value.Работающие.Length.ToString();
            List<ФайлДокументОтчетАУСвРаботникСвРабот> resultRecordEmployees = new List<ФайлДокументОтчетАУСвРаботникСвРабот>();
            if (value.Работающие.Length != 0)
            {
                resultRecordEmployees.AddRange(toFns(value.Работающие, false, value.Дата_уведомления));
            }
            if (value.Уволенные.Length != 0)
            {
                resultRecordEmployees.AddRange(toFns(value.Уволенные, true, value.Дата_уведомления));
            }
            resultInfoEmployees.СвРабот = resultRecordEmployees.ToArray();
            return resultInfoEmployees;
        }

        /// <summary>
        /// Maps each employee, with the fired flag picking the group and one shared notification
        /// date applied to every record.
        /// </summary>
        public static List<ФайлДокументОтчетАУСвРаботникСвРабот> toFns(this Data.CS.ManagerProcedure.Report.Models.Работник[] value, bool fired, string notificationDate)
        {
            List<ФайлДокументОтчетАУСвРаботникСвРабот> result = new List<ФайлДокументОтчетАУСвРаботникСвРабот>();
            foreach (var item in value)
            {
                ФайлДокументОтчетАУСвРаботникСвРабот fnsEmployee = new ФайлДокументОтчетАУСвРаботникСвРабот();
                // Every employee gets the same fixed 12-character INN from FakeInn.
                fnsEmployee.ИННФЛ = FakeInn(true);
                fnsEmployee.ФИО = flToFnsFIO(item.ФИО);
                fnsEmployee.Должн = PutCheckedValue(item.Должность, true);
                // Employees still working get group Item0, and fired employees get Item1.
                fnsEmployee.Группа = (!fired) ? ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item0 : ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item1;

                // notificationDate must be non-null, as FormatWordedDate does not accept null.
                fnsEmployee.ДатаУведУв = FormatWordedDate(notificationDate);
                // The dismissal-order date is written only when present, and is otherwise left
                // null.
                if (!string.IsNullOrEmpty(item.Дата_приказа_об_увольнении))
                {
                    fnsEmployee.ДатаПрикУв = FormatWordedDate(item.Дата_приказа_об_увольнении);
                }
                result.Add(fnsEmployee);
            }
            return result;
        }

        /// <summary>
        /// Maps every expense of the procedure, one record each, in source order.
        /// </summary>
        public static ФайлДокументОтчетАУСвРасход[] toFns(this Data.CS.ManagerProcedure.Report.Models.РасходыНаПроцедуру value)
        {
            List<ФайлДокументОтчетАУСвРасход> result = new List<ФайлДокументОтчетАУСвРасход>();
            foreach (var item in value.Расходы)
            {
                result.Add(toFns(item));
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps one expense. The same Сумма fills both the expense amount and the receipt amount,
        /// each rounded by FormatSum.
        /// </summary>
        public static ФайлДокументОтчетАУСвРасход toFns(this Data.CS.ManagerProcedure.Report.Models.Расход value)
        {
            ФайлДокументОтчетАУСвРасход fnsInfoProcedExpenses = new ФайлДокументОтчетАУСвРасход();
            // An empty expense type falls back to the literal "Иное".
            fnsInfoProcedExpenses.ВидРасход = string.IsNullOrEmpty(value.Вид_расхода) ? "Иное" : value.Вид_расхода; 
            fnsInfoProcedExpenses.СуммРасход = FormatSum(value.Сумма);
            fnsInfoProcedExpenses.ЦельРасход = PutCheckedValue(value.Цель_расхода, true);
            fnsInfoProcedExpenses.СуммПоступ = FormatSum(value.Сумма);
            fnsInfoProcedExpenses.ДатаПоступ = PutCheckedValue(value.Дата_расхода, true);
            return fnsInfoProcedExpenses;
        }

        /// <summary>
        /// Maps complaints one by one and leaves out those for which the single-item overload
        /// returns null.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб[] toFns(this Data.CS.ManagerProcedure.Report.Models.Жалоба[] value)
        {
            List<ФайлДокументОтчетАУИнфЖалоб> result = new List<ФайлДокументОтчетАУИнфЖалоб>();
            foreach (var item in value)
            {
                ФайлДокументОтчетАУИнфЖалоб fnsPrcInfoComp = toFns(item);
                if (fnsPrcInfoComp != null)
                {
                    result.Add(fnsPrcInfoComp);
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps one complaint, or returns null when the reviewing organisation's name is empty, so
        /// that its record is dropped.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб toFns(this Data.CS.ManagerProcedure.Report.Models.Жалоба value)
        {
            ФайлДокументОтчетАУИнфЖалоб fnsPrcInfoComp = new ФайлДокументОтчетАУИнфЖалоб();
            fnsPrcInfoComp.СутЖалоб = value.Содержание;
            fnsPrcInfoComp.КвалНаруш = PutCheckedValue(value.Квалификация, true);
            fnsPrcInfoComp.НаимОрг = value.Рассмотрение.Организация;
            fnsPrcInfoComp.НомРеш = PutCheckedValue(value.Документ_по_итогам, true);
            fnsPrcInfoComp.ДатаРеш = PutCheckedValue(value.Рассмотрение.Дата, true);
            fnsPrcInfoComp.ПринРеш = PutCheckedValue(value.Рассмотрение.Решение, true);
            fnsPrcInfoComp.СвПересм = PutCheckedValue(value.Сведения_о_пересмотре, true);
            // The applicant is always written as a private person, and the name is split on
            // spaces; a null Заявитель throws.
            fnsPrcInfoComp.Item = new СвФЛНТип { ФИО = flToFnsFIO(value.Заявитель) };
            if (string.IsNullOrEmpty(fnsPrcInfoComp.НаимОрг))
                return null;
            return fnsPrcInfoComp;
        }

        /// <summary>
        /// Maps every engaged specialist, one record each, with no filtering.
        /// </summary>
        public static ФайлДокументОтчетАУПривСпец[] toFns(this Data.CS.ManagerProcedure.Report.Models.Специалист[] value)
        {
            List<ФайлДокументОтчетАУПривСпец> result = new List<ФайлДокументОтчетАУПривСпец>();
            foreach (var item in value)
            {
                result.Add(toFns(item));
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps one engaged specialist's contract, fee and party data.
        /// </summary>
        public static ФайлДокументОтчетАУПривСпец toFns(this Data.CS.ManagerProcedure.Report.Models.Специалист value)
        {
            ФайлДокументОтчетАУПривСпец fnsSpecInvolv = new ФайлДокументОтчетАУПривСпец();
            fnsSpecInvolv.НомДог = PutCheckedValue(value.Договор.Номер, true);
            // isRequired is true, so an empty contract date becomes the fixed FakeDate value,
            // while an unparsable one becomes null.
            fnsSpecInvolv.ДатаДог = DateValideAndFormat(value.Договор.Дата, true);
            fnsSpecInvolv.ДатаОкон = PutCheckedValue(value.Договор.Срок.Конец.Дата, true);
            fnsSpecInvolv.СуммВознаг = FormatSum(value.Оплата.Размер);
            fnsSpecInvolv.ИсточОпл = PutCheckedValue(value.Оплата.Источник, true);
            // A party counts as an organisation when its type is "Организация" or when it has a
            // 10-character INN, and the INN test applies whatever the type says.
            if ("Организация".Equals(value.Тип) || (!string.IsNullOrEmpty(value.ИНН) && value.ИНН.Length == 10))
            {
                fnsSpecInvolv.Item = new СвЮЛТип { НаимОрг = value.Наименование, ИННЮЛ = value.ИНН };
            } else if ("Специалист".Equals(value.Тип))
            {
                // A party of type "Специалист" without a 10-character INN becomes a person. Any
                // other type leaves Item unset.
                fnsSpecInvolv.Item = new СвФЛТип { ФИО = flToFnsFIO(value.Наименование) };
            }
            return fnsSpecInvolv;
        }

        /// <summary>
        /// Flattens every queue of current claims into one array, keeping the queue order.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this Data.CS.ManagerProcedure.Report.Models.СведенияОТекущихТребованияхКредиторов value)
        {
            List<ФайлДокументОтчетАУСвСуммОбяз> result = new List<ФайлДокументОтчетАУСвСуммОбяз>();
            foreach (var item in value.Текущие_требования_очереди)
            {
                result.AddRange(toFns(item));
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps the claims of one queue. A null or empty list yields an empty array.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this Data.CS.ManagerProcedure.Report.Models.ТекущиеТребованияОчередь value)
        {
            List<ФайлДокументОтчетАУСвСуммОбяз> result = new List<ФайлДокументОтчетАУСвСуммОбяз>();
            if (value.Список_требований != null && value.Список_требований.Count > 0)
            {
                value.Список_требований.ForEach(item =>
                {
                    ФайлДокументОтчетАУСвСуммОбяз fnsInfoCurOblCred = new ФайлДокументОтчетАУСвСуммОбяз();
                    // The three amounts are parsed with decimal.Parse in the current culture, so a
                    // null or non-numeric string throws and stops the whole mapping.
                    fnsInfoCurOblCred.Начислено = decimal.Parse(item.Сумма);
                    fnsInfoCurOblCred.Погашено = decimal.Parse(item.Погашено);
                    fnsInfoCurOblCred.НепогОст = decimal.Parse(item.Непогашенный_остаток);

                    if (!string.IsNullOrEmpty(item.Назначение))
                    {
                        fnsInfoCurOblCred.НазнПлат = item.Назначение;
                    }

                    if (!string.IsNullOrEmpty(item.Основание_возникновения))
                    {
                        fnsInfoCurOblCred.ОснОбрЗад = item.Основание_возникновения;
                    }

                    if (!string.IsNullOrEmpty(item.Процедура))
                    {
                        // The procedure name is mapped through the string overload, where an
                        // unrecognised name gives Item1.
                        fnsInfoCurOblCred.ПроцОбст = toFns(item.Процедура);
                    }


                    // The creditor's kind is guessed from keywords in its name through
                    // isNotPersonal, and a name without any of them is split as a person's name.
                    if (isNotPersonal(item.Наименование_кредитора))
                    {
                        fnsInfoCurOblCred.Item = new СвЮЛНТип { НаимОрг = item.Наименование_кредитора };
                    }
                    else
                    {
                        fnsInfoCurOblCred.Item = new СвФЛНТип { ФИО = flToFnsFIO(item.Наименование_кредитора) };
                    }
                    result.Add(fnsInfoCurOblCred);
                });
            }
            return result.ToArray();
        }

        /// <summary>
        /// Walks the register list in order as a small state machine. Rows with Признак_кредитора
        /// false are section headers that set the current queue, payment type and pledge flag, and
        /// creditor rows take whatever state is current. A header therefore must come before its
        /// creditors, and creditors before any header get Item1/Item0/Item1.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмТреб[] toFns(this Data.CS.ManagerProcedure.Report.Models.СведенияОРеестреТребованийКредиторов value)
        {
            List<ФайлДокументОтчетАУСвРазмТреб> result = new List<ФайлДокументОтчетАУСвРазмТреб>();
            ФайлДокументОтчетАУСвРазмТребОчерУпл crrCases = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
            ФайлДокументОтчетАУСвРазмТребТипПлат crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
            ФайлДокументОтчетАУСвРазмТребПрЗалог crrGeneral = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
            foreach (var item in value.Список_требований_кредиторов)
            {
                // Only creditor rows produce output, and header rows only change state.
                if (item.Признак_кредитора)
                {
                    ФайлДокументОтчетАУСвРазмТреб fnsSpecInfoClaim = new ФайлДокументОтчетАУСвРазмТреб();
                    fnsSpecInfoClaim.ОчерУпл = crrCases;
                    fnsSpecInfoClaim.ПрЗалог = crrGeneral;
                    fnsSpecInfoClaim.ТипПлат = crrPayments;
                    fnsSpecInfoClaim.СуммТК = FormatSum(item.Сумма);

                    // The last space-separated token of the repayment text is taken as the date,
                    // e.g. "погашено dd.MM.yyyy" gives its date. The text must be non-null, and an
                    // unparsable token leaves ДатаПогаш unset.
                    string paymentDateStr = item.Дата_погашения.Trim().Split(' ').Last();
                    if (DateValideAndFormat(paymentDateStr, false) != null)
                    {
                        fnsSpecInfoClaim.ДатаПогаш = DateValideAndFormat(paymentDateStr, false);
                    }
                    fnsSpecInfoClaim.СуммПогаш = decimal.Parse(item.Погашено);

                    // The percentage is truncated toward zero, so 37.9 gives 37.
                    int percentOfPayment = (int)decimal.Parse(item.Процент_погашения);
                    // Values from 0 up to below 1, 0 itself included, are reported as 1, e.g. 0.4
                    // gives "1". A negative value such as -0.5 truncates to 0 and stays 0.
                    if (percentOfPayment == 0 && decimal.Parse(item.Процент_погашения) >= 0)
                    {
                        ++percentOfPayment;
                    }
                    fnsSpecInfoClaim.ПроцПогаш = "" + percentOfPayment;

                    if (isNotPersonal(item.Наименование))
                    {
                        fnsSpecInfoClaim.Item = new СвЮЛНТип { НаимОрг = item.Наименование };
                    }
                    else
                    {
                        fnsSpecInfoClaim.Item = new СвФЛНТип { ФИО = flToFnsFIO(item.Наименование) };
                    }
                    result.Add(fnsSpecInfoClaim);
                }
                else
                {
                    // Header keywords are tested in order, first, second and third queue. The
                    // first two reset the payment type but keep the pledge flag left by an earlier
                    // header.
                    if (item.Наименование.Contains("Первая"))
                    {
                        crrCases = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
                        crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                    }
                    else if (item.Наименование.Contains("Вторая"))
                    {
                        crrCases = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item2;
                        crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                    }
                    else if (item.Наименование.Contains("Третья"))
                    {
                        crrCases = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item3;
                        crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                        // "не обеспеченные залогом" is tested before "обеспеченные залогом"
                        // because the latter is contained in the former. In the reverse order,
                        // unsecured claims would be marked as secured (Item0).
                        if (item.Наименование.Contains("не обеспеченные залогом"))
                        {
                            crrGeneral = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                        }
                        else if (item.Наименование.Contains("обеспеченные залогом"))
                        {
                            crrGeneral = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item0;
                        } else
                        {
                            crrGeneral = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                        }
                        // Both keywords are checked independently, so a header naming both
                        // interest and penalties ends with Item2, because that test runs last.
                        if (item.Наименование.Contains("проценты"))
                        {
                            crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item1;
                        }
                        if (item.Наименование.Contains("штрафы, пени"))
                        {
                            crrPayments = ФайлДокументОтчетАУСвРазмТребТипПлат.Item2;
                        }
                    }
                    else 
                    {
                        // Any other header sets the queue to Item5 and leaves the payment type and
                        // pledge flag as they were.
                        crrCases = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item5;
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Decides that a name belongs to an organisation if its upper-cased form contains any of
        /// the listed letter groups anywhere, not only as whole words. A null name throws.
        /// </summary>
        private static bool isNotPersonal(string name)
        {
            string upper = name.ToUpper();
            return upper.Contains("АО")
                || upper.Contains("ОАО")
                || upper.Contains("ООО")
                || upper.Contains("БАНК")
                || upper.Contains("МЕЖРАЙОННАЯ") 
                || upper.Contains("УФК")
                || upper.Contains("ТСЖ")
                || upper.Contains("ТСЖ")
                || upper.Contains("ПАО");
        }

        /// <summary>
        /// Maps each sold object into a sale record; the sum is parsed as given, without the
        /// two-decimal rounding FormatSum applies.
        /// </summary>
        public static ФайлДокументОтчетАУСвХодРеал[] toFns(this Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества value)
        {
            List<ФайлДокументОтчетАУСвХодРеал> result = new List<ФайлДокументОтчетАУСвХодРеал>();
            foreach (var item in value.Проданные_объекты_КМ)
            {
                ФайлДокументОтчетАУСвХодРеал fnsSalePropInfo = new ФайлДокументОтчетАУСвХодРеал();
                fnsSalePropInfo.НомерДог = item.РеквизитыДоговора;
                fnsSalePropInfo.ДатаДог = item.ДатаПродажи;
                fnsSalePropInfo.СуммДог = decimal.Parse(item.Сумма);
                fnsSalePropInfo.НаимРеалИм = item.Наименование;
                result.Add(fnsSalePropInfo);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Emits one third-party record for each person involved in each subsidiary-liability case,
        /// so a case with three persons yields three records carrying the same claim data.
        /// </summary>
        public static ФайлДокументОтчетАУСвТретЛиц[] toFns(this Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке value)
        {
            List<ФайлДокументОтчетАУСвТретЛиц> result = new List<ФайлДокументОтчетАУСвТретЛиц>();
            foreach (var item in value.Список_субсидиарок)
            {
                foreach (var vip in item.Привлечённые_лица)
                {
                    result.Add(toFns(item, vip.Наименование));
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Builds one record from the case's claim sum, claim date and result, with the given
        /// person's name as the party.
        /// </summary>
        public static ФайлДокументОтчетАУСвТретЛиц toFns(this Data.CS.ManagerProcedure.Report.Models.Субсидиарка subsidiary, string kdlName)
        {
            ФайлДокументОтчетАУСвТретЛиц resultInfo = new ФайлДокументОтчетАУСвТретЛиц();
            resultInfo.СуммТреб = FormatSum(subsidiary.Сумма_требований);
            // isRequired is true, so an empty claim date becomes the fixed FakeDate value.
            resultInfo.ДатаТреб = DateValideAndFormat(subsidiary.Дата_требований, true);
            // The result text is cut to its first 1000 characters, and an empty one becomes null.
            resultInfo.РезПрРаб = PutCheckedValue(subsidiary.Результат.Truncate(1000), true);
            resultInfo.Item = new СвФЛНТип { ФИО = flToFnsFIO(kdlName) };
            return resultInfo;
        }

        /// <summary>
        /// Splits a full name on single spaces into surname, name and patronymic. Missing parts
        /// become empty strings, words after the third are dropped, and a double space yields an
        /// empty part. A null value throws.
        /// </summary>
        public static ФИОТип flToFnsFIO(this string value)
        {
            string[] srcMas = value.Split(' ');//разбитие по пробелам
            string surnameVal = null;
            string nameVal = null;
            string patronymicVal = null;
            if (srcMas.Length != 0) surnameVal = srcMas[0];//присвоение фамилии
            if (srcMas.Length > 1) nameVal = srcMas[1];//присвоение имени
            if (srcMas.Length > 2) patronymicVal = srcMas[2];//присвоение отчества
            // Null parts are swapped for "" so that ФИОТип always receives three non-null strings.
            return new ФИОТип(surnameVal != null ? surnameVal : "", nameVal != null ? nameVal : "", patronymicVal != null ? patronymicVal : "");
        }


        /// <summary>
        /// Maps a card to its bank name and its number padded or cut to 20 characters.
        /// </summary>
        public static СчетКартТип toFns(this Data.CS.ManagerProcedure.Report.Models.Карта value)
        {
            СчетКартТип resultCard = new СчетКартТип();
            resultCard.НаимБанк = value.Наименование_банка;
            resultCard.НомСчет = formatCardNumber(value.Номер_карты);
            return resultCard;
        }

        /// <summary>
        /// Maps an account. The number is the text after the last "№" in Тип_и_номер_счета, which
        /// is then trimmed and padded or cut to 20 characters, and the open and close dates are
        /// reformatted.
        /// </summary>
        public static СчетКартТип toFns(this Data.CS.ManagerProcedure.Report.Models.Счет value)
        {
            СчетКартТип resultCard = new СчетКартТип();
            resultCard.НаимБанк = value.Наименование_банка;
            // Split always returns at least one element, so the last element is the whole string
            // when no "№" is present, e.g. "Текущий № 123" gives "123".
            string[] str = value.Тип_и_номер_счета.Split(new string[] { "№" }, StringSplitOptions.None);
            if (str.Length != 0)
            {
                resultCard.НомСчет = value.Тип_и_номер_счета.Split(new string[] { "№" }, StringSplitOptions.None)[str.Length - 1].Trim();
                resultCard.НомСчет = formatCardNumber(resultCard.НомСчет);
            }
            // Both dates are optional. Empty or unparsable values become null, not the fixed date.
            resultCard.ДатаОткрСч = DateValideAndFormat(value.Дата_открытия_счета, false);
            resultCard.ДатаЗакрСч = DateValideAndFormat(value.Дата_закрытия_блокировки_счета, false);
            return resultCard;
        }

        /// <summary>
        /// Rounds a money string to at most two decimal places and returns it as a decimal, e.g.
        /// "123.456" becomes 123.46. Parsing and formatting both use the current culture, and a
        /// null or non-numeric input throws.
        /// </summary>
        private static decimal FormatSum(string summ)
        {
            return decimal.Parse(String.Format("{0:0.##}", decimal.Parse(summ)));
        }

        /// <summary>
        /// Parses a free-form date with DateTime.TryParse in the current culture and returns it as
        /// dd.MM.yyyy. Empty input gives the fixed FakeDate value when isRequired is true and null
        /// otherwise, and unparsable input gives null in both cases.
        /// </summary>
        private static string DateValideAndFormat(string date, bool isRequired)
        {
            if (string.IsNullOrEmpty(date))
            {
                if (isRequired)
                    return FakeDate();
                return null;
            }

            if (DateTime.TryParse(date, out DateTime res))
            {
                string ret = "";
                try
                {
                    ret = res.ToString("dd.MM.yyyy");
                    return ret;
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

        /// <summary>
        /// Brings a card or account number to exactly 20 characters, so a 16-digit card number
        /// gains four leading zeros and a longer string keeps its first 20 characters. A null
        /// number throws.
        /// </summary>
        private static string formatCardNumber(string number)
        {
            if (number.Length >= 20)
            {
                return number.Truncate(20);
            }
            else
            {
                StringBuilder stringBuilder = new StringBuilder();
                // The pad count is the shortfall from 20, e.g. "1234" needs 16 zeros.
                int diff = 20 - number.Length;
                for (int i = 0; i < diff; i++)
                {
                    stringBuilder.Append('0');
                }
                stringBuilder.Append(number);
                return stringBuilder.ToString();
            }
        }

        /// <summary>
        /// Maps a procedure name to the obligation's procedure type by exact, case-sensitive
        /// comparison. A null value throws, and any unlisted name gives Item1, the same as
        /// "Наблюдение".
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбязПроцОбст toFns(this string value)
        {
            if (value.Equals("Наблюдение"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item1;
            }
            else if (value.Equals("Финансовое оздоровление"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item2;
            }
            else if (value.Equals("Внешнее управление"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item3;
            }
            else if (value.Equals("Конкурсное производство"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item4;
            }
            else if (value.Equals("Мировое соглашение"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item5;
            }
            else if (value.Equals("Реструктуризация долгов"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item6;
            }
            else if (value.Equals("Реализация имущества"))
            {
                return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item7;
            }
            else
            return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item1;

        }

        /// <summary>
        /// Returns null or empty input unchanged, otherwise at most the first maxLength characters.
        /// </summary>
        public static string Truncate(this string value, int maxLength)
        {
            if (string.IsNullOrEmpty(value))
                return value;
            return value.Length <= maxLength ? value : value.Substring(0, maxLength);
        }

        /// <summary>
        /// Culture used by FormatDate for exact parsing. The quoted slash in its format makes the
        /// culture's own date separator irrelevant.
        /// </summary>
        private static CultureInfo ruRU = new CultureInfo("ru-RU");

        /// <summary>
        /// Returns a fixed 12-character INN for a private person and a 10-character one otherwise,
        /// the same lengths other methods use to tell the two apart.
        /// </summary>
        private static string FakeInn(bool isFL)
        {
            if (isFL)
                return "111111111111";
            else
                return "1111111111";
        }

        /// <summary>
        /// Fixed dd.MM.yyyy date returned wherever a required date is empty.
        /// </summary>
        private static string FakeDate()
        {
            return "01.01.1970";
        }

        /// <summary>
        /// Returns null for a null or empty optional value, so the element is omitted. With
        /// isOptional false the value is returned unchanged, even if empty.
        /// </summary>
        private static string PutCheckedValue(this string value, bool isOptional = true)
        {
            // The non-short-circuit & evaluates both sides, which changes nothing here because
            // neither side has side effects.
            if (string.IsNullOrEmpty(value) & isOptional)
            {
                return null;
            }
            return value;
        }
    }
}
