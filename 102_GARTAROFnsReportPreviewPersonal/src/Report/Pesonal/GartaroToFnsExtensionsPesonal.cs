/*
 * Converts the report models of a personal bankruptcy procedure into the FNS report file classes,
 * with one extension method per report section. Most methods create a fresh target object, copy
 * fields across, pass strings through FnsReportConverterUtil for dates, sums and checked values,
 * and collect results in lists that are returned as arrays. Methods for collections hand each
 * element to the matching single-item toFns overload and concatenate the results in source order.
 * Free-text inputs such as contract numbers, debtor lines and register headings are split or
 * matched by substring to fill structured fields. The class keeps no state between calls, but the
 * creditor-register conversion carries queue, pledge and payment-type settings from each heading
 * row to the creditor rows that follow it.
 */
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.Models;
using СРО = GARTARO.Data.CS.ManagerProcedure.Report.Models.СРО;
using Страхование = GARTARO.Data.CS.ManagerProcedure.Report.Models.Страхование;
using СведенияОСубсидиарке = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке;
using Субсидиарка = GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка;
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Newtonsoft.Json.Linq;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.FnsReportPreviewPersonal.Report.Pesonal
{
    /// <summary>
    /// Static extension holder, so every conversion reads as a method on the source model and the
    /// overloads are chosen by the argument type.
    /// </summary>
    internal static class GartaroToFnsExtensionsPesonal
    {
        #region file name

        /// <summary>
        /// Builds the report file identifier from fixed text, slices of the debtor INN and the
        /// report date, joined by underscores and ending in "_1". For a 12-character INN
        /// "123456789012" the slice is "23456", giving "UT_OTCHAUDT_23456_23456_123456789012_"
        /// followed by the date and "_1".
        /// </summary>
        public static string buildFileId(this Информация_для_отчета_АУ baseModel)
        {
            string result = "UT_OTCHAUDT";
            string inn = baseModel.Должник.ИНН;

            if (inn == null)
            {
                // A missing debtor INN falls back to whatever FakeInn(true) returns, so the later
                // Substring has a value to work on.
                inn = FnsReportConverterUtil.FakeInn(true);
            }
            // Takes five characters starting at the second one, so the INN must be at least six
            // characters long or Substring throws.
            string innS = inn.Substring(1, 5);
            result = $"{result}_{innS}";
            // The same five-character slice is appended a second time, and the full INN follows
            // it.
            result = $"{result}_{innS}";
            result = $"{result}_{inn}";
            // For an INN of any length other than 12, such as a 10-digit one, this fixed text is
            // appended directly after the INN with no separator.
            if (12 != inn.Length)
                result += "183101001";
            // Дата_отчета is expected in day.month.year form with dots. Fewer than three parts
            // makes the indexing below throw.
            string[] procDate = baseModel.Дата_отчета.Split('.');
            
            // The parts are reversed, so day, month and year become year, month and day with no
            // separators.
            result = $"{result}_{procDate[2]}{procDate[1]}{procDate[0]}";
            
            result += "_1";
            return result;
        }

        #endregion

        /// <summary>
        /// Maps a procedure name to the procedure-type code. Two names give Item1 and two give
        /// Item2. Any other text, null included, reaches the default branch and also gives Item1.
        /// </summary>
        public static ФайлДокументОтчетАУТипПроц procedureTypeFromGartaro(string gartaroType)
        {
            switch (gartaroType)
            {
                case "Конкурсное производство":
                case "Отсутствующий должник": return ФайлДокументОтчетАУТипПроц.Item1;
                case "Реализация имущества":
                case "Умерший должник": return ФайлДокументОтчетАУТипПроц.Item2;
                default: return ФайлДокументОтчетАУТипПроц.Item1;// искуственный костыль
            }
        }

        /// <summary>
        /// Builds the manager section: name parts into ФИОТип, the SRO block, an insurance list and
        /// the INN and correspondence address. The insurance list holds the JSON-parsed policies
        /// first and the additional policy, if any, last.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУ toFns(this Управляющий value)
        {
            var fnsValue = new ФайлДокументОтчетАУСведАУ();
            fnsValue.ФИО = new ФИОТип(value.Фамилия, value.Имя, value.Отчество);
            fnsValue.СвСРО = toFns(value.СРО);

            var insuranceList = new System.Collections.Generic.List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            insuranceList.AddRange(parseGartaroInsurance(value.Страховки));

            // add общее страхование
            if (value.Доп_страхование.Договор != null || (value.Доп_страхование.Страховщик != null && value.Доп_страхование.ИНН != null))
            {
                // The additional policy is converted only when it has contract text, or both an
                // insurer and an INN. toFns can still return null for it when the insurer name is
                // missing or the parsed number is empty, hence the null check before adding.
                var addInsuranceTagetValue = toFns(value.Доп_страхование);
                if (addInsuranceTagetValue != null)
                {
                    insuranceList.Add(addInsuranceTagetValue);
                }
            }
            // An empty list gives an empty array, not null, when there are neither JSON policies
            // nor an additional policy.
            fnsValue.ДогСтрОтвАУ = insuranceList.ToArray();

            fnsValue.ИННФЛ = value.ИНН;
            fnsValue.АдресАУ = value.Адрес_корреспонденции;

            return fnsValue;
        }

        // парсинг страховки
        public static System.Collections.Generic.List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> parseGartaroInsurance(string value)
        {
            // A null or empty input returns an empty list without parsing.
            var result = new System.Collections.Generic.List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            if (!string.IsNullOrEmpty(value))
            {
                // The text must be a JSON array. Each element needs Name, Number, StartDate and
                // EndDate; a missing key yields a null token and the member access below throws.
                JArray items = JArray.Parse(value);
                foreach (JToken item in items)
                {
                    ФайлДокументОтчетАУСведАУДогСтрОтвАУ insurance = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
                    insurance.НаимОрг = item["Name"].Value<string>();

                    // The contract text is split on every occurrence of the letters "от", even
                    // inside a word. For "А-12, от <date>" the first piece "А-12, " loses its
                    // comma and spaces to become "А-12", and the last piece is read as the date.
                    var numberData = item["Number"].Value<string>().Split(new[] { "от" }, StringSplitOptions.None);
                    if (numberData.Length > 0)
                    {
                        insurance.НомДог = numberData[0].Replace(",", "").Trim();
                    }
                    else
                    {
                        insurance.НомДог = "0";
                    }
                    // A date is taken only when there are at least two pieces and the last one is
                    // not blank; otherwise FakeDate supplies the contract date.
                    if (numberData.Length > 1 && !string.IsNullOrEmpty(numberData.Last().Trim()))
                    {
                        insurance.ДатаДог = FnsReportConverterUtil.FormatWordedDate(numberData.Last().Trim());
                    }
                    else
                    {
                        insurance.ДатаДог = FnsReportConverterUtil.FakeDate();
                    }

                    // The date text is cut at the first space, which drops any time part. The rest
                    // is parsed as month/day/year by FormatDate, so day-first text would be
                    // misread or rejected.
                    insurance.ДатаНач = FnsReportConverterUtil.FormatDate(item["StartDate"].Value<string>().Split(' ')[0], "MM/dd/yyyy");
                    insurance.ДатаОкон = FnsReportConverterUtil.FormatDate(item["EndDate"].Value<string>().Split(' ')[0], "MM/dd/yyyy");
                    // Every policy read from JSON gets contract type Item1, while the additional
                    // policy gets Item3.
                    insurance.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item1;
                    result.Add(insurance);
                }
            }
            return result;
        }

        /// <summary>
        /// Converts the additional insurance block. Unlike the JSON policies, it also fills the
        /// insurer INN, and its start date is the contract date itself.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУДогСтрОтвАУ toFns(this Страхование value)
        {
            var insurance = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
            insurance.НаимОрг = value.Страховщик;
            insurance.ИННЮЛ = value.ИНН;

            // The null-conditional split leaves numberData null when there is no contract text, so
            // the number becomes "0" and no dates are set from it.
            var numberData = value.Договор?.Split(new[] { "от" }, StringSplitOptions.None);
            if (numberData?.Length > 0)
            {
                insurance.НомДог = numberData[0].Replace(",", "").Trim();
            }
            else
            {
                insurance.НомДог = "0";
            }
            // With a date piece present, the last piece is formatted once and copied to both the
            // contract date and the start date.
            if (numberData?.Length > 1)
            {
                insurance.ДатаДог = FnsReportConverterUtil.FormatWordedDate(numberData.Last().Trim());
                insurance.ДатаНач = insurance.ДатаДог;
            }

            // The end date always comes from FakeDate, whatever the contract text says.
            insurance.ДатаОкон = FnsReportConverterUtil.FakeDate();
            insurance.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item3;

            // Returns null when the insurer name is null or the number is empty. For example, text
            // starting with "от" leaves an empty first piece, so the caller drops the policy.
            if (insurance.НаимОрг == null || string.IsNullOrEmpty(insurance.НомДог)) return null;
            else return insurance;
        }

        /// <summary>
        /// Builds the legal-entity debtor block: name, INN, legal address, a single ОКВЭД code
        /// pulled from free text, and the combined list of cards and accounts.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжЮЛ toFns(this Должник value)
        {
            var fnsValue = new ФайлДокументОтчетАУСвДолжСвДолжЮЛ();
            fnsValue.НаимОрг = value.Наименование;
            fnsValue.ИННЮЛ = value.ИНН;
            fnsValue.АдресЮрд = value.Юридический_адрес;

            if (!string.IsNullOrEmpty(value.ОКВЭД))
            {
                // Alternatives run from the longest code shape to the shortest, so at a given
                // position the longest fitting code wins. For "47.11.2" the first shape fails for
                // lack of a second digit, and the second matches the whole "47.11.2".
                string pattern = @"[0-9]{2}\.[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{2}\.[0-9]{1}|[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{1}|[0-9]{2}";
                Regex regex = new Regex(pattern, RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Singleline);
                MatchCollection matches = regex.Matches(value.ОКВЭД);
                if (matches != null && matches.Count > 0)
                {
                    // Only the leftmost match is used, so any earlier pair of digits in the text
                    // is taken instead of a later code.
                    fnsValue.ОКВЭД = matches[0].Value.ToString();
                }
            }
            // Cards are listed before accounts. Both collections must be non-null, because they
            // are enumerated without a check.
            var accounts = new System.Collections.Generic.List<СчетКартТип>();
            foreach (var card in value.Банковские_карты_должника)
            {
                accounts.Add(card.toFns());
            }
            foreach (var account in value.Счета_должника)
            {
                accounts.Add(account.toFns());
            }
            fnsValue.СвСчетКарт = accounts.ToArray();

            return fnsValue;
        }
        /// <summary>
        /// Builds the individual debtor block. It parses the name without earlier names into ФИО
        /// parts and reuses the card and account conversion of the legal-entity version.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжФЛ toFnsPersonal(this Должник value)
        {
            var fnsValue = new ФайлДокументОтчетАУСвДолжСвДолжФЛ();

            fnsValue.ФИО = FnsReportConverterUtil.flToFnsFIO(value.Наименование_без_предыдущего_ФИО);
            fnsValue.СНИЛС = value.СНИЛС;
            // The registration address is filled from the model's Юридический_адрес field.
            fnsValue.АдресРег = value.Юридический_адрес;
            // A missing INN falls back to FakeInn(true), just as buildFileId does, so the file
            // name and this block are built from matching values only when the model has an INN.
            fnsValue.ИННФЛ = value.ИНН != null ? value.ИНН : FnsReportConverterUtil.FakeInn(true); ;

            var accounts = new System.Collections.Generic.List<СчетКартТип>();
            foreach (var card in value.Банковские_карты_должника)
            {
                accounts.Add(card.toFns());
            }
            foreach (var account in value.Счета_должника)
            {
                accounts.Add(account.toFns());
            }
            fnsValue.СвСчетКарт = accounts.ToArray();

            return fnsValue;
        }

        /// <summary>
        /// Copies the case details and the procedure date strings as they stand, with no date
        /// formatting or validation.
        /// </summary>
        public static ФайлДокументОтчетАУСвДелБанкр toFns(this СудебноеДело value)

        {
            var fnsValue = new ФайлДокументОтчетАУСвДелБанкр();
            fnsValue.НаимАрбСуд = value.Суд;
            fnsValue.НомерДел = value.Номер;
            fnsValue.ДатаПринЗв = value.Даты.Принято_заявление;
            fnsValue.ДатаПринАкт = value.Даты.Введена_процедура;
            fnsValue.ДатаВнес = value.Даты.Резолютивная_часть;
            fnsValue.ДатаНазнач = value.Даты.Назначен_АУ;          
            fnsValue.ДатаЗавер = value.Даты.Конец;
            fnsValue.ДатаПрод = value.Даты.Продлена_до;
          
            fnsValue.ОснПрод = value.ОснованиеРод;

            return fnsValue;
        }

        /// <summary>
        /// The single SRO Адрес value fills both the legal and the actual address fields.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУСвСРО toFns(this СРО сро)
        {
            var fnsValue = new ФайлДокументОтчетАУСведАУСвСРО();
            fnsValue.НаимОрг = сро.Название;
            fnsValue.АдресЮрд = сро.Адрес;

            fnsValue.РегНом = сро.ЕГРСРОАУ;
            fnsValue.ИННЮЛ = сро.ИНН;
            fnsValue.АдресФакт = сро.Адрес;

            return fnsValue;
        }

        /// <summary>
        /// Current assets come first, with the flag true, then non-current assets, with the flag
        /// false, in one array.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this КонкурснаяМасса value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвИнвИмущ>();
            target.AddRange(toFns(value.Оборотные_активы, true));
            target.AddRange(toFns(value.Внеоборотные_активы, false));
            return target.ToArray();
        }

        /// <summary>
        /// Walks groups, then categories, then subcategories, and makes one item per subcategory.
        /// The four sums are read from the category level, so every subcategory of one category
        /// repeats the same totals: a category with three subcategories yields three identical-sum
        /// items.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this Активы list, bool in_rotation)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвИнвИмущ>();

            foreach (var root in list.Группы_объектов)
            {
                foreach (var rootSub in root.Категории_объектов)
                {
                    foreach (var subLast in rootSub.Подкатегории_объектов_КМ)
                    {
                        var item = new ФайлДокументОтчетАУСвИнвИмущ();
                        // Each item starts as not pledged; this method never changes that.
                        item.ПрЗалог = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0; // по умолчанию нет залога

                        item.БалСтИскл = (decimal)rootSub.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;
                        item.БалСтВкл = (decimal)rootSub.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;
                        item.РынСтИскл = (decimal)rootSub.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;
                        item.РынСтВкл = (decimal)rootSub.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;

                        item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17; // по умолчанию разное

                        // The group name must equal a SystemItemGroups description exactly. The
                        // first equal entry sets the property kind, and a name matching none keeps
                        // the Item17 default.
                        if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Resources).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item1;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.CashAssets).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.DeptorsDebt).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item15;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.IntangibleAssets).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.OS).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item4;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.LongInvestments).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item5;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.ExtrafloatingOthers).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item7;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Внеоборотные_ТМЦ).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item8;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.FloatingOthers).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item9;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Имущественные_права).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item10;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.NDS).Equals(root.Наименование))
                        {
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item16;
                        }

                        target.Add(item);
                    }
                }
            }

            return target.ToArray();
        }

        /// <summary>
        /// The citizen's property is converted by flattening its object categories through the list
        /// overload below.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this ИмуществоГражданина value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвИнвИмущ>();
            target.AddRange(toFns(value.Список_объектов));
            return target.ToArray();
        }

        /// <summary>
        /// Makes one item per object in each category, sets the pledge mark per object, and chooses
        /// the property kind from the category name.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this System.Collections.Generic.List<Категория_объектов_ИГ> value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвИнвИмущ>();

            foreach (var root in value)
            {
                // This flag is reset for each object, so only objects with a pledgee are marked as
                // pledged.
                ФайлДокументОтчетАУСвИнвИмущПрЗалог залогPR = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
                foreach (var rootSub in root.Список_объектов)
                {
                    var item = new ФайлДокументОтчетАУСвИнвИмущ();
                    залогPR = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
                    // An object counts as pledged when its pledgee text is non-null and non-empty.
                    if (rootSub.Залогодержатель != null && rootSub.Залогодержатель.Length>0)
                    {
                        залогPR = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item1;// есть залог
                    }
                    // Only the cost values that are present are copied. Absent ones leave the
                    // target field at its default.
                    if (rootSub.Сведения_о_стоимости.Включается.Стоимость_от_АУ.HasValue)
                        item.БалСтВкл = (decimal)rootSub.Сведения_о_стоимости.Включается.Стоимость_от_АУ.Value;

                    if (rootSub.Сведения_о_стоимости.Включается.Стоимость_от_оценщика.HasValue)
                        item.РынСтВкл = (decimal)rootSub.Сведения_о_стоимости.Включается.Стоимость_от_оценщика.Value;

                    if (rootSub.Сведения_о_стоимости.Исключается.Стоимость_от_АУ.HasValue)
                        item.БалСтИскл = (decimal)rootSub.Сведения_о_стоимости.Исключается.Стоимость_от_АУ.Value;

                    if (rootSub.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика.HasValue)
                        item.РынСтИскл = (decimal)rootSub.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика.Value;

                    item.НаимИмущ = rootSub.Наименование_объекта;
                    item.ПрЗалог = залогPR;
                    item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17; // по умолчанию разное

                    //тут нужно учесть, что группы могут содержать любые индасы
                    if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.ImmovableProperty)))
                    {
                        // Contains rather than Equals lets category names carrying extra text
                        // still match. Within immovable property, an object whose name holds
                        // "Земельный участок" in any letter case is switched to Item13.
                        item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item11;
                        if (rootSub.Наименование_объекта.ToLower().Contains("Земельный участок".ToLower()))
                        {//есть группа Земельный участок
                            item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item13;
                        }
                    }
                    else if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.IncomplConstr)))
                    {
                        item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item12;
                    }
                    else if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.MovableProperty)))
                    {
                        item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                    }
                    else if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.Ценные_бумаги)))
                    {
                        item.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                    }
                    else if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.Цифровые_активы)))
                    {
                        //FNS не реализовали
                    }
                    else if (root.Наименование.Contains(CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Имущественные_права)))
                    {
                        //FNS не реализовали
                    }
                    // Categories for digital assets or property rights, and names matching none of
                    // the checks, keep the Item17 default.
                    target.Add(item);
                }
            }

            return target.ToArray();
        }

        /// <summary>
        /// Makes one record per receipt: the source passes through PutCheckedValue, the sum through
        /// FormatSum, and the date is copied unchanged.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмДенСр[] toFns(this Поступление[] value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвРазмДенСр>();
            foreach (var item in value)
            {
                var arrive = new ФайлДокументОтчетАУСвРазмДенСр();
                arrive.СвИсточ = FnsReportConverterUtil.PutCheckedValue(item.Источник, true); ;
                arrive.СуммПост = FnsReportConverterUtil.FormatSum(item.Сумма);
                arrive.ДатаПост = item.Дата;
                target.Add(arrive);
            }
            return target.ToArray();
        }

        /// <summary>
        /// Makes one record per receivable. It sets the sums, the share of total debt, the claim
        /// and court dates, and the debtor as a legal entity or an individual depending on the INN
        /// found.
        /// </summary>
        public static ФайлДокументОтчетАУСвВзысЗадол[] toFns(this СведенияОДебиторке value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвВзысЗадол>();
            foreach (var item in value.Дебиторка)
            {
                var node = new ФайлДокументОтчетАУСвВзысЗадол();
                node.СуммЗадол = FnsReportConverterUtil.FormatSum(item.Сумма);
                node.СуммУдЗад = FnsReportConverterUtil.FormatSum(item.Сумма_от_взыскания);
                // The share text must contain '%'; the part before it is parsed as a decimal and
                // truncated to an int. "45%" gives 45. A missing '%' makes Remove throw.
                int per = (int)decimal.Parse(item.Доля_в_общей_задолженности.Remove(item.Доля_в_общей_задолженности.IndexOf('%')));
                // A share of 0 or above 100 is left out (null), so "0%" and "150%" produce no
                // share field.
                node.ДолОбщЗад = per == 0 || per > 100 ? null : per.ToString();

                if (item.Заседание_суда != null && item.Заседание_суда?.Дата_отправления_иска != null)
                {
                    // The send date is turned to text, cut at the first space to drop any time,
                    // and formatted with the day.month.year pattern.
                    node.ДатаНапрЗв = FnsReportConverterUtil.FormatDate(item.Заседание_суда?.Дата_отправления_иска?.ToString().Split(' ')[0], "dd.MM.yyyy");
                    // Заявление в суд (дата отправки иска). Было "Судебное заседание назначено (дата)";
                }
                if (item.Претензия != null && item.Претензия?.Дата_отправки != null)
                {
                    node.ДатаНапрПр = FnsReportConverterUtil.FormatDate(item.Претензия?.Дата_отправки?.ToString().Split(' ')[0], "dd.MM.yyyy");
                    // * Претензия кредитору (дата отправки)
                }
                // The order date always comes from FakeDate.
                node.ДатаПрик = FnsReportConverterUtil.FakeDate();

                // A debtor line such as "Name, ИНН: 1234567890" splits into the name and the INN.
                // Without that marker, data holds only the whole line.
                var data = item.Дебитор.Split(new[] { ", ИНН: " }, StringSplitOptions.None);
                string inn = item.ИНН;
                // An INN set on the record takes precedence over the one found in the debtor line.
                if (string.IsNullOrEmpty(inn))
                {
                    if (data.Length == 2 && !string.IsNullOrEmpty(data[1]))
                    {
                        inn = data[1];
                    }
                }

                // A numeric INN of exactly 10 characters gives a legal entity. A numeric INN of
                // any other length gives an individual whose name is parsed into ФИО parts. A
                // non-numeric or missing INN gives a legal entity with only a name.
                if (long.TryParse(inn, out long num))
                {
                    if (10 == inn.Length)
                        node.Item = new СвЮЛНТип() { НаимОрг = data[0], ИННЮЛ = inn};
                    else
                        node.Item = new СвФЛНТип() { ФИО= FnsReportConverterUtil.flToFnsFIO(data[0]), ИННФЛ = inn};
                }
                else
                {
                    node.Item = new СвЮЛНТип() { НаимОрг = data[0] };
                }
                target.Add(node);
            }
            return target.ToArray();
        }
        /// <summary>
        /// Makes one record per measure, with type Item7 for all of them. The result text is set
        /// only when non-empty, and a null date stays null.
        /// </summary>
        public static ФайлДокументОтчетАУМерОбСохр[] toFns(this Мера[] value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУМерОбСохр>();
            foreach (var item in value)
            {
                var node = new ФайлДокументОтчетАУМерОбСохр();
                //если Результат принятия меры не пустое не null, выводим значение
                if (!String.IsNullOrEmpty(item.Результат))
                    node.РезПринМер = item.Результат;
                node.ТипМер = ФайлДокументОтчетАУМерОбСохрТипМер.Item7;
                node.ДатаПринМер = item.Дата_принятой_меры?.ToString("dd.MM.yyyy");
                node.СутьМер = item.Принятая_мера;
                target.Add(node);
            }
            return target.ToArray();
        }

        /// <summary>
        /// Builds the register-formation block: publication details, claim counts and sums from the
        /// model, register-holder contract details, and the manager as the person concerned.
        /// </summary>
        public static ФайлДокументОтчетАУФормРеестр toFns(this ФормированиеРеестра value, Управляющий управляющий, Реестродержатель реестродержатель)
        {
            var node = new ФайлДокументОтчетАУФормРеестр();

            node.НомГазет = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_газеты, true);
            node.НомОбъяв = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_объявления, true);
            node.ДатаОбъяв = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Дата_объявлениея, true);
            node.НомПублЕФРСБ = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_публикации_ЕФРСБ, true);
            node.ДатаОбЕФРСБ = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Дата_объявления_ЕФРСБ, true);

            // The closing date goes through FormatWordedDate, while the publication and contract
            // dates go through PutCheckedValue only.
            node.ДатаЗакр = FnsReportConverterUtil.FormatWordedDate(value.Дата_закрытия_реестра);
            node.ВсегоЗаяв = FnsReportConverterUtil.PutCheckedValue(value.Всего_рассмотрено_заявленных_требований.ToString(), true);
            // Общая_сумма_требований fills both the claimed total here and ОбщСумм below.
            node.ВсегоЗаявСум = value.Общая_сумма_требований;
            node.ЗаявВозр = FnsReportConverterUtil.PutCheckedValue(value.Заявлено_и_рассмотрено_возражений.ToString(), true);
            node.РешОтказ = FnsReportConverterUtil.PutCheckedValue(value.Принято_решений_об_отказе.ToString(), true);
            node.ПринРешВкл = FnsReportConverterUtil.PutCheckedValue(value.Принято_решений_о_включении.ToString(), true);
            node.КолКред = value.Количество_кредиторов_включенных_в_реестр;
            node.ОбщСумм = value.Общая_сумма_требований;
            node.АдрРеесДерж = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Адрес, true);
            node.НомДог = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Номер_договора, true);
            node.ДатаДог = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Дата_договора, true);
            node.Item = new СвФЛТип() { ИННФЛ = управляющий.ИНН, ФИО = new ФИОТип(управляющий.Фамилия, управляющий.Имя, управляющий.Отчество) };


            return node;
        }

        /// <summary>
        /// Counts dismissed and still-working staff, then lists the working ones first with group
        /// Item0 and the dismissed ones after with group Item1. Both groups share the single
        /// notification date.
        /// </summary>
        public static ФайлДокументОтчетАУСвРаботник toFns(this Работники value)
        {
            var node = new ФайлДокументОтчетАУСвРаботник();

            node.КолРабУвол = value.Уволенные.Length.ToString();
            node.КолРабПрод = value.Работающие.Length.ToString();

            var works = new System.Collections.Generic.List<ФайлДокументОтчетАУСвРаботникСвРабот>();
            if (value.Работающие.Length > 0)
            {
                works.AddRange(toFns(value.Работающие, false, value.Дата_уведомления));
            }
            if (value.Уволенные.Length > 0)
            {
                works.AddRange(toFns(value.Уволенные, true, value.Дата_уведомления));
            }
            node.СвРабот = works.ToArray();

            return node;
        }

        /// <summary>
        /// Makes one record per worker. The fired flag picks the group, and the dismissal order
        /// date is set only when given.
        /// </summary>
        public static System.Collections.Generic.List<ФайлДокументОтчетАУСвРаботникСвРабот> toFns(this Работник[] value, bool fired, string notificationDate)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвРаботникСвРабот>();
            foreach (var item in value)
            {
                var work = new ФайлДокументОтчетАУСвРаботникСвРабот();

                work.ИННФЛ = FnsReportConverterUtil.FakeInn(true); // у нас не такой атрибут, пустышка.
                work.ФИО = FnsReportConverterUtil.flToFnsFIO(item.ФИО);
                work.Должн = FnsReportConverterUtil.PutCheckedValue(item.Должность, true);
                work.Группа = fired ? ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item1 : ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item0;
                work.ДатаУведУв = FnsReportConverterUtil.FormatWordedDate(notificationDate);
                if (!string.IsNullOrEmpty(item.Дата_приказа_об_увольнении))
                {
                    work.ДатаПрикУв = FnsReportConverterUtil.FormatWordedDate(item.Дата_приказа_об_увольнении);
                }
                target.Add(work);
            }
            return target;
        }

        /// <summary>
        /// Converts each expense in order through the single-expense overload.
        /// </summary>
        public static ФайлДокументОтчетАУСвРасход[] toFns(this РасходыНаПроцедуру value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвРасход>();
            foreach (var item in value.Расходы)
            {
                target.Add(item.toFns());
            }
            return target.ToArray();
        }

        public static ФайлДокументОтчетАУСвРасход toFns(this Расход value)
        {
            var fnsValue = new ФайлДокументОтчетАУСвРасход();
            // An empty or null expense kind becomes "Иное".
            fnsValue.ВидРасход = string.IsNullOrEmpty(value.Вид_расхода) ? "Иное" : value.Вид_расхода;
            fnsValue.СуммРасход = FnsReportConverterUtil.FormatSum(value.Сумма);
            fnsValue.ЦельРасход = FnsReportConverterUtil.PutCheckedValue(value.Цель_расхода, true);
            // The one Сумма value fills both the spent sum and the received sum.
            fnsValue.СуммПоступ = FnsReportConverterUtil.FormatSum(value.Сумма);
            fnsValue.ДатаПоступ = FnsReportConverterUtil.PutCheckedValue(value.Дата_расхода, true);
            return fnsValue;
        }

        /// <summary>
        /// Complaints whose conversion returns null are skipped, so the array can be shorter than
        /// the input.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб[] toFns(this Жалоба[] value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУИнфЖалоб>();
            foreach (var item in value)
            {
                var gartaro = toFns(item);
                if (gartaro != null)
                {
                    target.Add(gartaro);
                }
            }
            return target.ToArray();
        }

        /// <summary>
        /// Builds the complaint record with the complainant as an individual. It returns null when
        /// the reviewing organization is empty, and the array overload then drops it.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб toFns(this Жалоба value)
        {
            var fnsValue = new ФайлДокументОтчетАУИнфЖалоб();

            fnsValue.СутЖалоб = value.Содержание;
            fnsValue.КвалНаруш = FnsReportConverterUtil.PutCheckedValue(value.Квалификация, true);
            fnsValue.НаимОрг = value.Рассмотрение.Организация;
            fnsValue.НомРеш = FnsReportConverterUtil.PutCheckedValue(value.Документ_по_итогам, true);
            fnsValue.ДатаРеш = FnsReportConverterUtil.PutCheckedValue(value.Рассмотрение.Дата, true);
            fnsValue.ПринРеш = FnsReportConverterUtil.PutCheckedValue(value.Рассмотрение.Решение, true);
            fnsValue.СвПересм = FnsReportConverterUtil.PutCheckedValue(value.Сведения_о_пересмотре, true);
            fnsValue.Item = new СвФЛНТип() { ФИО = FnsReportConverterUtil.flToFnsFIO(value.Заявитель) };

            if (string.IsNullOrEmpty(fnsValue.НаимОрг))
            {
                return null;
            }

            return fnsValue;
        }

        public static ФайлДокументОтчетАУПривСпец[] toFns(this Специалист[] value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУПривСпец>();
            foreach (var item in value)
            {
                target.Add(item.toFns());
            }
            return target.ToArray();
        }

        /// <summary>
        /// Builds the record for a hired specialist: contract number, dates, fee and payment
        /// source, plus the party as a legal entity or an individual.
        /// </summary>
        public static ФайлДокументОтчетАУПривСпец toFns(this Специалист value)
        {
            var fnsValue = new ФайлДокументОтчетАУПривСпец();
            fnsValue.НомДог = FnsReportConverterUtil.PutCheckedValue(value.Договор.Номер, true);
            fnsValue.ДатаДог = FnsReportConverterUtil.DateValideAndFormat(value.Договор.Дата, true);
            fnsValue.ДатаОкон = FnsReportConverterUtil.PutCheckedValue(value.Договор.Срок.Конец.Дата, true);
            fnsValue.СуммВознаг = FnsReportConverterUtil.FormatSum(value.Оплата.Размер);
            fnsValue.ИсточОпл = FnsReportConverterUtil.PutCheckedValue(value.Оплата.Источник, true);
            // Type "Организация" or a 10-character INN gives a legal entity, and this check runs
            // first, so a "Специалист" with a 10-digit INN is still a legal entity. Any other type
            // with any other INN leaves Item unset.
            if ("Организация".Equals(value.Тип) || (!string.IsNullOrEmpty(value.ИНН) && value.ИНН.Length == 10))
            {
                fnsValue.Item = new СвЮЛТип() {  НаимОрг = value.Наименование, ИННЮЛ = value.ИНН};
            }
            else if ("Специалист".Equals(value.Тип))
            {
                fnsValue.Item = new СвФЛТип() { ФИО = FnsReportConverterUtil.flToFnsFIO(value.Наименование) };
            }
            
            return fnsValue;
        }

        /// <summary>
        /// Flattens every queue's current claims into one array, keeping queue order and then claim
        /// order.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this СведенияОТекущихТребованияхКредиторов value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвСуммОбяз>();
            foreach (var item in value.Текущие_требования_очереди)
            {
                target.AddRange(item.toFns());
            } 
            return target.ToArray();
        }

        /// <summary>
        /// Converts one queue's claim list. A null or empty list gives an empty array.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this ТекущиеТребованияОчередь value)
        {
            var result = new System.Collections.Generic.List<ФайлДокументОтчетАУСвСуммОбяз>();
            if (value.Список_требований != null && value.Список_требований.Count > 0)
            {
                value.Список_требований.ForEach(item =>
                {
                    var fnsValue = new ФайлДокументОтчетАУСвСуммОбяз();
                    // An empty amount becomes zero; any other text goes to decimal.Parse, which
                    // throws on non-numeric input. The paid and unpaid amounts below follow the
                    // same rule.
                    if (item.Сумма.Length > 0)
                    {
                        fnsValue.Начислено = decimal.Parse(item.Сумма);
                    }
                    else
                    {
                        fnsValue.Начислено = decimal.Zero;
                    }
                    if (item.Погашено.Length > 0)
                    {
                        fnsValue.Погашено = decimal.Parse(item.Погашено);
                    }
                    else
                    {
                        fnsValue.Погашено = decimal.Zero;
                    }
                    if (item.Непогашенный_остаток.Length > 0)
                    {
                        fnsValue.НепогОст = decimal.Parse(item.Непогашенный_остаток);
                    }
                    else
                    {
                        fnsValue.НепогОст = decimal.Zero;
                    }
                    
                    if (!string.IsNullOrEmpty(item.Назначение))
                    {
                        fnsValue.НазнПлат = item.Назначение;
                    }
                    if (!string.IsNullOrEmpty(item.Основание_возникновения))
                    {
                        fnsValue.ОснОбрЗад = item.Основание_возникновения;
                    }                   
                    if (!string.IsNullOrEmpty(item.Процедура))
                    {
                        // A non-empty procedure name is mapped by the string toFns overload at the
                        // end of this class.
                        fnsValue.ПроцОбст = item.Процедура.toFns();
                    }
                    // IsNotPersonal decides from the creditor name alone whether the creditor is a
                    // legal entity or an individual.
                    if (FnsReportConverterUtil.IsNotPersonal(item.Наименование_кредитора))
                    {
                        fnsValue.Item = new СвЮЛНТип() { НаимОрг = item.Наименование_кредитора };
                    }
                    else
                    {
                        fnsValue.Item = new СвФЛНТип() { ФИО = FnsReportConverterUtil.flToFnsFIO(item.Наименование_кредитора) };
                    }
                    result.Add(fnsValue);
                });
            }
            return result.ToArray();
        }

        /// <summary>
        /// Walks the register rows in order as a small state machine. Heading rows set the current
        /// queue, pledge mark and payment type. Each creditor row after them is emitted with those
        /// settings, so the row order of the list decides each creditor's queue.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмТреб[] toFns(this СведенияОРеестреТребованийКредиторов value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвРазмТреб>();
            // These initial values apply to creditor rows that come before any heading.
            var currentOchered = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
            var payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
            var privilege = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
            foreach (var node in value.Список_требований_кредиторов)
            {
                // перечень кредиторов
                if (node.Признак_кредитора)
                {
                    var item = new ФайлДокументОтчетАУСвРазмТреб();
                    item.ОчерУпл = currentOchered;
                    item.ПрЗалог = privilege;
                    item.ТипПлат = payType;
                    item.СуммТК = FnsReportConverterUtil.FormatSum(node.Сумма);
                    
                    // Only the last space-separated token of the repayment text is kept, and it is
                    // set only when DateValideAndFormat accepts it.
                    var datePogash = node.Дата_погашения.Trim().Split(' ').Last();
                    if (FnsReportConverterUtil.DateValideAndFormat(datePogash, false) != null)
                    {
                        item.ДатаПогаш = FnsReportConverterUtil.DateValideAndFormat(datePogash, false);                              
                    }
                    
                    item.СуммПогаш = string.IsNullOrEmpty(node.Погашено) ? 0 : decimal.Parse(node.Погашено);
                    // The percent is truncated to an int. It is written only when that int is
                    // non-zero and the parsed value is positive, so "0.5" gives 0 and is left out.
                    int percent = string.IsNullOrEmpty(node.Процент_погашения) ? 0 : (int)decimal.Parse(node.Процент_погашения);
                    if (percent != 0 && decimal.Parse(node.Процент_погашения) > decimal.Zero)
                    {
                        item.ПроцПогаш = percent.ToString();
                    }
                    // A name judged non-personal or a 10-character INN gives a legal entity;
                    // anything else gives an individual whose INN is passed through as given.
                    if (FnsReportConverterUtil.IsNotPersonal(node.Наименование) || (node.ИНН_Кредитора != null && node.ИНН_Кредитора.Length == 10))
                    {
                        item.Item = new СвЮЛНТип() { НаимОрг = node.Наименование, ИННЮЛ = node.ИНН_Кредитора };
                    }
                    else
                    {
                        item.Item = new СвФЛНТип() { ФИО = FnsReportConverterUtil.flToFnsFIO(node.Наименование), ИННФЛ = node.ИНН_Кредитора };
                    }
                    target.Add(item);
                }
                // структура
                else
                {
                    // Heading rows are told apart by ordinal words in their names. The first and
                    // second queues reset the payment type but keep the last pledge mark.
                    if (node.Наименование.Contains("Первая"))
                    {
                        currentOchered = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
                        payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                    }
                    else if (node.Наименование.Contains("Вторая"))
                    {
                        currentOchered = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item2;
                        payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                    }
                    else if (node.Наименование.Contains("Третья"))
                    {
                        currentOchered = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item3;
                        payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                        // "не обеспеченные залогом" is tested first because it contains
                        // "обеспеченные залогом"; in the other order, unsecured headings would be
                        // marked as secured.
                        if (node.Наименование.Contains("не обеспеченные залогом"))
                        {
                            privilege = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                        }
                        else if (node.Наименование.Contains("обеспеченные залогом"))
                        {
                            privilege = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item0;
                        }
                        else
                        {
                            privilege = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                        }

                        // Both checks run, so a heading naming both interest and "штрафы, пени"
                        // ends with Item2.
                        if (node.Наименование.Contains("проценты"))
                        {
                            payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item1;
                        }
                        if (node.Наименование.Contains("штрафы, пени"))
                        {
                            payType = ФайлДокументОтчетАУСвРазмТребТипПлат.Item2;
                        }
                    }
                    else
                    {
                        // Any other heading sets queue Item5 and keeps the pledge mark and payment
                        // type left by earlier headings.
                        currentOchered = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item5;
                    }
                }
            }
            return target.ToArray();
        }

        /// <summary>
        /// Makes one record per sold object, copying contract details and name. A missing sum
        /// becomes zero.
        /// </summary>
        public static ФайлДокументОтчетАУСвХодРеал[] toFns(this СведенияОПродажеИмущества value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвХодРеал>();
            foreach (var item in value.Проданные_объекты_КМ)
            {
                var realized = new ФайлДокументОтчетАУСвХодРеал();
                realized.НомерДог = item.РеквизитыДоговора;
                realized.ДатаДог = item.ДатаПродажи;
                realized.НаимРеалИм = item.Наименование;
                if (item.Сумма.HasValue)
                {
                    realized.СуммДог = item.Сумма.Value;
                }
                else
                {
                    realized.СуммДог = decimal.Zero;
                }
                target.Add(realized);
            }

            return target.ToArray();
        }

        public static ФайлДокументОтчетАУСвТретЛиц[] toFns(this СведенияОСубсидиарке value)
        {
            var target = new System.Collections.Generic.List<ФайлДокументОтчетАУСвТретЛиц>();
            foreach (var item in value.Список_субсидиарок)
            {
                // One record per person held liable, as in the legal entities' export.
                foreach (var kdl in item.Привлечённые_лица)
                {
                    target.Add(item.toFns(kdl.Наименование));
                }
            }
            return target.ToArray();
        }

        /// <summary>
        /// Builds one third-party record for one liable person. The result text is cut to 1000
        /// characters before the checked-value step, and the person is always written as an
        /// individual.
        /// </summary>
        public static ФайлДокументОтчетАУСвТретЛиц toFns(this Субсидиарка subsidiary, string kdlName)
        {
            var fnsValue = new ФайлДокументОтчетАУСвТретЛиц();
            fnsValue.СуммТреб = FnsReportConverterUtil.FormatSum(subsidiary.Сумма_требований);
            fnsValue.ДатаТреб = FnsReportConverterUtil.DateValideAndFormat(subsidiary.Дата_требований, true);
            fnsValue.РезПрРаб = FnsReportConverterUtil.PutCheckedValue(FnsReportConverterUtil.Truncate(subsidiary.Результат, 1000), true);
            fnsValue.Item = new СвФЛНТип() { ФИО = FnsReportConverterUtil.flToFnsFIO(kdlName) };
            return fnsValue;
        }

        /// <summary>
        /// A card gives the bank name and a card number reformatted by FormatCardNumber, with no
        /// dates.
        /// </summary>
        public static СчетКартТип toFns(this GARTARO.ReportPreviewPersonal.Report.Models.Карта value)
        {
            var fnsValue = new СчетКартТип();
            fnsValue.НаимБанк = value.Наименование_банка;
            fnsValue.НомСчет = FnsReportConverterUtil.FormatCardNumber(value.Номер_карты);
            return fnsValue;
        }

        public static СчетКартТип toFns(this Счет value)
        {
            var fnsValue = new СчетКартТип();
            fnsValue.НаимБанк = value.Наименование_банка;
            string[] data = value.Тип_и_номер_счета.Split('№');
            if (data.Length > 0)
            {
                // The account number is the text after the last '№', trimmed, so "Счет № 123"
                // gives "123". Without '№' the whole text is used.
                fnsValue.НомСчет = value.Тип_и_номер_счета.Split('№')[data.Length - 1].Trim();
                fnsValue.НомСчет = FnsReportConverterUtil.FormatCardNumber(fnsValue.НомСчет);
            }
            // Opening and closing dates go through DateValideAndFormat with the false flag.
            fnsValue.ДатаОткрСч = FnsReportConverterUtil.DateValideAndFormat(value.Дата_открытия_счета, false);
            fnsValue.ДатаЗакрСч = FnsReportConverterUtil.DateValideAndFormat(value.Дата_закрытия_блокировки_счета, false);
            return fnsValue;
        }

        /// <summary>
        /// Maps a procedure name to its code by exact, case-sensitive comparison, and unknown names
        /// fall back to Item1. A null value throws on Equals, so callers check for empty first, as
        /// the queue conversion does.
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
            else return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item1;
        }
    }
}
