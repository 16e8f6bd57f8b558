/*
 * Maps the GARTARO report model of an arbitration manager's report onto the generated
 * ФайлДокументОтчетАУ… element types of the FNS report document, through static extension methods.
 * Each toFns overload builds one target element or array from one source object. Collection
 * overloads loop over their items and call the single-item overloads, so the output order always
 * follows the source order. No state is shared between calls. Gaps in the source are covered by
 * FnsReportConverterUtil helpers such as FakeInn, FakeDate, PutCheckedValue and FormatSum, and
 * nested objects and arrays are expected to be non-null.
 */
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Data.CS.ManagerProcedure.Report;
using Newtonsoft.Json.Linq;
using System;
using System.IO.Compression;
using System.Text.RegularExpressions;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Common.CS.DataMap;
using Newtonsoft.Json;
using п401_009_01_02 = GARTARO.FnsReportPreviewPersonal;

namespace GARTARO.FnsReportPreviewPersonal.Report.Legal
{
    /// <summary>
    /// Holds only static extension methods, so a converter becomes available on a source model type
    /// wherever this namespace is imported. Overloads are told apart only by the type of the
    /// receiver. A new source type needs its own toFns overload, or calls on it will resolve
    /// elsewhere or fail to compile.
    /// </summary>
    static class GartaroToFnsExtensionsLegal
    {
        /// <summary>
        /// Builds the report file identifier from a fixed prefix, two copies of the INN slice at
        /// positions 1 to 5, the full INN, an optional suffix, the report date reversed to
        /// yyyyMMdd, and "_1". For example, INN "1234567890" with date "05.03.2021" gives slice
        /// "23456" and the result "UT_OTCHAUDT_23456_23456_1234567890183101001_20210305_1".
        /// </summary>
        public static string buildFileId(this GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ baseModel)
        {
            string p_code = "UT_OTCHAUDT";
            string inn = baseModel.Должник.ИНН;
            // A null INN is replaced by FakeInn(false), so the identifier can always be built. The
            // other call sites in this class pass true for a person's INN.
            if (inn == null)
                inn = Report.FnsReportConverterUtil.FakeInn(false);
            // Substring(1, 5) needs an INN of at least six characters, otherwise it throws
            // ArgumentOutOfRangeException. Both segments that follow receive the same
            // five-character slice.
            string prince = inn.Substring(1, 5);
            p_code = p_code + "_" + prince;
            p_code = p_code + "_" + prince;
            p_code = p_code + "_" + inn;
            // Any INN that is not 12 characters long, including the 10-digit form, gets the fixed
            // nine-character suffix glued on with no separator.
            if (inn.Length != 12)
                p_code += "183101001";
            // Дата_отчета must be dot-separated day.month.year. Fewer than three parts make
            // dataArr[2] throw IndexOutOfRangeException, and the parts are reordered without any
            // check.
            string[] dataArr = baseModel.Дата_отчета.Split(new char[] { '.' });
            p_code = p_code + "_" + dataArr[2] + dataArr[1] + dataArr[0];
            p_code += "_1";
            return p_code;
        }

        /// <summary>
        /// Turns the procedure name into the document's procedure-type enum. The two listed pairs
        /// of names map to Item1 and Item2.
        /// </summary>
        public static ФайлДокументОтчетАУТипПроц procedureTypeFromGartaro(string gartaroType)
        {
            switch (gartaroType)
            {
                case "Конкурсное производство":
                case "Отсутствующий должник":
                    {
                        return ФайлДокументОтчетАУТипПроц.Item1;
                    }
                case "Реализация имущества":
                case "Умерший должник":
                    {
                        return ФайлДокументОтчетАУТипПроц.Item2;
                    }
                // Any other text, including null, falls back to Item1, the same value as
                // "Конкурсное производство". A misspelled name therefore goes unnoticed.
                default:
                    {
                        return ФайлДокументОтчетАУТипПроц.Item1;
                    }
            }
        }

        /// <summary>
        /// Builds the manager block from name, SRO, insurance contracts, INN and correspondence
        /// address. The contract array holds the JSON-listed policies first, then at most one
        /// additional policy.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУ toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Управляющий value)
        {
            ФайлДокументОтчетАУСведАУ result = new ФайлДокументОтчетАУСведАУ();
            result.ФИО = new ФИОТип(value.Фамилия, value.Имя, value.Отчество);
            // Fills the SRO element through the СРО overload below, so СРО must not be null.
            result.СвСРО = value.СРО.toFns();

            // Check и Добавление поля
            List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> properties = new List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            // Страховки is a JSON array string parsed by parseGartaroInsurance. A null or empty
            // string adds no entries.
            properties.AddRange(parseGartaroInsurance(value.Страховки));
            // The additional policy is tried when its contract text is not "", or when both
            // insurer and INN are not "". Null values count as "not empty" here, because
            // "".Equals(null) is false. For example, Договор = null with empty insurer and INN
            // still passes this test.
            if ("".Equals(value.Доп_страхование.Договор) == false 
                || ("".Equals(value.Доп_страхование.Страховщик) == false && "".Equals(value.Доп_страхование.ИНН) == false))
            {
                ФайлДокументОтчетАУСведАУДогСтрОтвАУ additional = value.Доп_страхование.toFns();
                // A null result means the Страхование converter rejected the policy, because it
                // has no insurer or its contract number is empty. Such a policy is left out of the
                // array.
                if (additional != null)
                { 
                    properties.Add(value.Доп_страхование.toFns());
                }
            }
            result.ДогСтрОтвАУ = properties.ToArray();

            result.ИННФЛ = value.ИНН;
            result.АдресАУ = value.Адрес_корреспонденции;

            return result;
        }

        /// <summary>
        /// Reads a JSON array of objects with Name, Number, StartDate and EndDate keys into
        /// contract entries of type Item1. A null or empty string yields an empty list.
        /// </summary>
        public static List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> parseGartaroInsurance(string value)
        {
            List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ> properties = new List<ФайлДокументОтчетАУСведАУДогСтрОтвАУ>();
            if (!string.IsNullOrEmpty(value))
            {
                // JArray.Parse throws JsonReaderException when the text is not a JSON array, and
                // that exception stops the whole conversion.
                JArray list = JArray.Parse(value);
                // Сведения из списка
                foreach (JToken item in list)
                {
                    ФайлДокументОтчетАУСведАУДогСтрОтвАУ property = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
                    property.НаимОрг = item["Name"].Value<String>();

                    // Number is split on the substring "от". The first piece, without commas and
                    // trimmed, becomes the number, and the last piece becomes the date. For
                    // example, "123, от 5 мая 2020" gives НомДог "123" and a worded date "5 мая
                    // 2020".
                    string[] agreement = item["Number"].Value<String>().Split(new[] { "от" }, StringSplitOptions.None);
                    if(agreement.Length > 0)
                    {
                        property.НомДог = agreement[0].Replace(",", "").Trim();
                    }
                    else
                    {
                        property.НомДог = "0";
                    }
                    // A date is parsed only when there is a second piece and it is not blank.
                    // Otherwise FakeDate fills the field, so ДатаДог is never left unset here.
                    if(agreement.Length > 1 && !string.IsNullOrEmpty(agreement.Last().Trim()))
                    {
                        property.ДатаДог = Report.FnsReportConverterUtil.FormatWordedDate(agreement.Last().Trim());
                    } else
                    {
                        property.ДатаДог = Report.FnsReportConverterUtil.FakeDate();
                    }
                    // Only the text before the first space is kept, which drops a time part. For
                    // example, "03/15/2020 00:00:00" is passed as "03/15/2020" with the pattern
                    // MM/dd/yyyy.
                    property.ДатаНач = Report.FnsReportConverterUtil.FormatDate(item["StartDate"].Value<String>().Split(' ')[0], "MM/dd/yyyy");
                    property.ДатаОкон = Report.FnsReportConverterUtil.FormatDate(item["EndDate"].Value<String>().Split(' ')[0], "MM/dd/yyyy");
                    // Contracts read from the JSON list are always typed Item1. The single
                    // additional policy converted below is typed Item3.
                    property.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item1;
                    properties.Add(property);
                }
            }
            return properties;
        }

        /// <summary>
        /// Converts the additional insurance policy. It returns null instead of an element when the
        /// insurer is null or the contract number came out as "", and callers must check for that.
        /// </summary>
        public static ФайлДокументОтчетАУСведАУДогСтрОтвАУ toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Страхование value)
        {
            ФайлДокументОтчетАУСведАУДогСтрОтвАУ result = new ФайлДокументОтчетАУСведАУДогСтрОтвАУ();
            result.НаимОрг = value.Страховщик;
            result.ИННЮЛ = value.ИНН;

            // The null-conditional operator leaves agreement null when Договор is null. In that
            // case НомДог and the dates stay unset, and because НомДог stays null rather than "",
            // the check below does not reject the policy.
            string[] agreement = value.Договор?.Split(new[] { "от" }, StringSplitOptions.None);
            if(agreement != null && agreement.Length > 0)
            {
                result.НомДог = agreement[0].Replace(",", "").Trim();
            }
            if(agreement != null && agreement.Length > 1)
            {
                result.ДатаДог = Report.FnsReportConverterUtil.FormatWordedDate(agreement.Last().Trim());
                // The start date is the same as the contract date. No end date is set for this
                // kind of policy.
                result.ДатаНач = result.ДатаДог;
            }

            result.ТипДог = ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог.Item3;

            // Rejects the policy when there is no insurer, or when the text before "от" was blank
            // or only commas, for example ", от 1 мая 2020".
            if(result.НаимОрг == null || "".Equals(result.НомДог))
                return null;
            return result;
        }

        /// <summary>
        /// Builds the block for a legal-entity debtor: name, INN, legal address, the first OKVED
        /// code found, and all cards and accounts.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжЮЛ toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Должник value)
        {
            ФайлДокументОтчетАУСвДолжСвДолжЮЛ result = new ФайлДокументОтчетАУСвДолжСвДолжЮЛ();
            result.НаимОрг = value.Наименование;
            result.ИННЮЛ = value.ИНН;
            result.АдресЮрд = value.Юридический_адрес;

            if (!string.IsNullOrEmpty(value.ОКВЭД))
            {
                // The alternatives are tried left to right at each position, longest form first,
                // so the longest code wins. For example, "47.11.2 Торговля" fails the xx.xx.xx
                // form and matches "47.11.2".
                string RegexCode = @"[0-9]{2}\.[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{2}\.[0-9]{1}|[0-9]{2}\.[0-9]{2}|[0-9]{2}\.[0-9]{1}|[0-9]{2}";
                Regex _Regex = new Regex(RegexCode, RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Singleline);
                MatchCollection _Matches = _Regex.Matches(value.ОКВЭД);
                if (_Matches != null && _Matches.Count > 0)
                {
                    // Only the first match is kept. A string with no two-digit run leaves ОКВЭД
                    // unset.
                    result.ОКВЭД = _Matches[0].Value.ToString();
                }
            }

            // Счета и карты
            List<СчетКартТип> cards = new List<СчетКартТип>();
            // Cards are listed before accounts in СвСчетКарт. Both collections must be non-null,
            // since foreach over null throws.
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Карта item in value.Банковские_карты_должника)
            {
                cards.Add(item.toFns());
            }
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Счет item in value.Счета_должника)
            {
                cards.Add(item.toFns());
            }
            result.СвСчетКарт = cards.ToArray();

            return result;
        }

        /// <summary>
        /// Builds the block for a debtor who is a person. It uses the name without a previous full
        /// name, SNILS, the registration address taken from Юридический_адрес, and the same card
        /// and account list as the legal-entity overload.
        /// </summary>
        public static ФайлДокументОтчетАУСвДолжСвДолжФЛ toFnsPersonal(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Должник value)
        {
            ФайлДокументОтчетАУСвДолжСвДолжФЛ result = new ФайлДокументОтчетАУСвДолжСвДолжФЛ();
            result.ФИО = FnsReportConverterUtil.flToFnsFIO(value.Наименование_без_предыдущего_ФИО);
            result.СНИЛС = value.СНИЛС;
            result.АдресРег = value.Юридический_адрес;
            // A missing INN is replaced by FakeInn(true). Unlike buildFileId, the call passes true
            // here.
            result.ИННФЛ = value.ИНН != null ? value.ИНН : FnsReportConverterUtil.FakeInn(true);

            // Счета и карты
            List<СчетКартТип> cards = new List<СчетКартТип>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Карта item in value.Банковские_карты_должника)
            {
                cards.Add(item.toFns());
            }
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Счет item in value.Счета_должника)
            {
                cards.Add(item.toFns());
            }
            result.СвСчетКарт = cards.ToArray();

            return result;
        }

        /// <summary>
        /// Copies court, case number and the procedure dates field by field, with no formatting.
        /// Даты must be non-null.
        /// </summary>
        public static ФайлДокументОтчетАУСвДелБанкр toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СудебноеДело value)
        {
            ФайлДокументОтчетАУСвДелБанкр result = new ФайлДокументОтчетАУСвДелБанкр();
            result.НаимАрбСуд = value.Суд;
            result.НомерДел = value.Номер;
            result.ДатаПринЗв = value.Даты.Принято_заявление;
            result.ДатаПринАкт = value.Даты.Введена_процедура;
            result.ДатаВнес = value.Даты.Резолютивная_часть;
            result.ДатаНазнач = value.Даты.Назначен_АУ;
            result.ДатаЗавер = value.Даты.Конец;
            result.ДатаПрод = value.Даты.Продлена_до;
            result.ОснПрод = value.ОснованиеРод;

            return result;
        }

        /// <summary>
        /// The SRO's single address fills both the legal address (АдресЮрд) and the actual address
        /// (АдресФакт).
        /// </summary>
        public static ФайлДокументОтчетАУСведАУСвСРО toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СРО сро)
        {
            ФайлДокументОтчетАУСведАУСвСРО result = new ФайлДокументОтчетАУСведАУСвСРО();
            result.НаимОрг = сро.Название;
            result.АдресЮрд = сро.Адрес;
            result.РегНом = сро.ЕГРСРОАУ;
            result.ИННЮЛ = сро.ИНН;
            result.АдресФакт = сро.Адрес;
            return result;
        }

        /// <summary>
        /// Joins the inventory entries of current assets (Оборотные_активы) and then non-current
        /// assets (Внеоборотные_активы) into one array, in that order.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.КонкурснаяМасса value)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> assets = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            assets.AddRange(value.Оборотные_активы.toFns(true));
            assets.AddRange(value.Внеоборотные_активы.toFns(false));
            return assets.ToArray();
        }

        /// <summary>
        /// Produces one inventory entry for each subcategory in each category of each group. A
        /// category with no subcategories produces nothing.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Активы list, bool in_rotation)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> assets = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Группа_объектов_КМ item in list.Группы_объектов)
            {
                foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Категория_объектов_КМ subItem in item.Категории_объектов)
                {
                    foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Подкатегория_объектов_КМ subItem1 in subItem.Подкатегории_объектов_КМ)
                    {
                        // The four sums are read from the enclosing category (subItem), not from
                        // subItem1. A category with three subcategories therefore yields three
                        // entries carrying the same four sums.
                        ФайлДокументОтчетАУСвИнвИмущ asset = new ФайлДокументОтчетАУСвИнвИмущ();
                        // Entries built from these assets are always marked Item0 in ПрЗалог,
                        // whatever the caller passes in in_rotation.
                        asset.ПрЗалог = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
                        asset.БалСтИскл = (decimal)subItem.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;
                        asset.БалСтВкл = (decimal)subItem.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;
                        asset.РынСтИскл = (decimal)subItem.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;
                        asset.РынСтВкл = (decimal)subItem.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;
                        // Item17 is the fallback. The chain below compares the group name with the
                        // description text of each group enum value, and the first exact,
                        // case-sensitive match wins.
                        asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17;

                        if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.RealEstate).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item1;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Права__требования).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.IntangibleAssets).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item15;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Others).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.DeptorsDebt).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item4;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Resources).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item5;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Transport).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item7;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.Shares).Equals(item.Наименование))
                        {
                            // Shares are matched against SystemPersonalItemGroups, while every
                            // other branch in this chain uses SystemItemGroups.
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item8;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.CashAssets).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item9;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.OtherSecurities).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item10;
                        }
                        else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Отложенные_налоговые_активы).Equals(item.Наименование))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item16;
                        }
                        assets.Add(asset);
                    }
                }
            }
            return assets.ToArray();
        }

        /// <summary>
        /// Joins the citizen's pledged objects and then the objects not in pledge into one array.
        /// The flag passed in sets ПрЗалог for every entry.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.ИмуществоГражданина value)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> assets = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            assets.AddRange(value.Объекты_в_залоге.toFns(true));
            assets.AddRange(value.Объекты_не_в_залоге.toFns(false));
            return assets.ToArray();
        }

        /// <summary>
        /// Produces one entry per object in each category, all typed Item1 in ТипИмущ. The pledge
        /// flag is worked out once and then applied to every entry.
        /// </summary>
        public static ФайлДокументОтчетАУСвИнвИмущ[] toFns(this List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Категория_объектов_ИГ> value, bool deposit)
        {
            List<ФайлДокументОтчетАУСвИнвИмущ> assets = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            ФайлДокументОтчетАУСвИнвИмущПрЗалог pledge = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item0;
            if (deposit)
            {
                pledge = ФайлДокументОтчетАУСвИнвИмущПрЗалог.Item1;
            }
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Категория_объектов_ИГ item in value)
            {
                foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Объект_ИГ subItem in item.Список_объектов)
                {
                    ФайлДокументОтчетАУСвИнвИмущ asset = new ФайлДокументОтчетАУСвИнвИмущ();
                    asset.ТипИмущ = ФайлДокументОтчетАУСвИнвИмущТипИмущ.Item1;
                    // For both included and excluded sums, the balance values come from the
                    // manager's figure (Стоимость_от_АУ) and the market values from the
                    // appraiser's figure (Стоимость_от_оценщика).
                    asset.БалСтВкл = (decimal)subItem.Сведения_о_стоимости.Включается.Стоимость_от_АУ;
                    asset.РынСтВкл = (decimal)subItem.Сведения_о_стоимости.Включается.Стоимость_от_оценщика;
                    asset.БалСтИскл = (decimal)subItem.Сведения_о_стоимости.Исключается.Стоимость_от_АУ;
                    asset.РынСтИскл = (decimal)subItem.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика;

                    asset.НаимИмущ = subItem.Наименование_объекта;
                    asset.ПрЗалог = pledge;

                    // категория
                    asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item17;
                    if (CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.ImmovableProperty).Equals(item.Наименование))
                    {
                        asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item11;
                        // Inside immovable property, an object whose subgroup is exactly
                        // "Земельные участки" becomes Item13. Every other object there stays
                        // Item11.
                        if ("Земельные участки".Equals(subItem.Подгруппа))
                        {
                            asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item13;
                        }
                    }
                    else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.IntangibleAssets).Equals(item.Наименование))
                    {
                        asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item12;
                    }
                    else if (CodeAndDescriptionAttribute.GetDescription(SystemPersonalItemGroups.Shares).Equals(item.Наименование))
                    {
                        asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item3;
                    }
                    else if (CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.Права__требования).Equals(item.Наименование))
                    {
                        asset.ВидИмущ = ФайлДокументОтчетАУСвИнвИмущВидИмущ.Item6;
                    }
                    assets.Add(asset);
                }
            }
            return assets.ToArray();
        }

        /// <summary>
        /// Converts each receipt into source, sum and date, keeping the array order. ДатаПост is
        /// copied as-is.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмДенСр[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Поступление[] value)
        {
            List<ФайлДокументОтчетАУСвРазмДенСр> props = new List<ФайлДокументОтчетАУСвРазмДенСр>();

            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Поступление item in value)
            {
                ФайлДокументОтчетАУСвРазмДенСр property = new ФайлДокументОтчетАУСвРазмДенСр();
                property.СвИсточ = FnsReportConverterUtil.PutCheckedValue(item.Источник);
                property.СуммПост = FnsReportConverterUtil.FormatSum(item.Сумма);
                property.ДатаПост = item.Дата;
                props.Add(property);
            }
            return props.ToArray();
        }

        /// <summary>
        /// Converts each receivable into debt sums, a share, claim dates and a debtor element. The
        /// debtor is a company or a person depending on the INN found.
        /// </summary>
        public static ФайлДокументОтчетАУСвВзысЗадол[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке value)
        {
            List<ФайлДокументОтчетАУСвВзысЗадол> props = new List<ФайлДокументОтчетАУСвВзысЗадол>();

            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.ДебиторскаяЗадолженность item in value.Дебиторка)
            {
                ФайлДокументОтчетАУСвВзысЗадол property = new ФайлДокументОтчетАУСвВзысЗадол();
                property.СуммЗадол = FnsReportConverterUtil.FormatSum(item.Сумма);
                property.СуммУдЗад = FnsReportConverterUtil.FormatSum(item.Сумма_от_взыскания);
                // необязательное поле - фикция, если не число или <= 0
                int procent = (int)decimal.Parse(item.Доля_в_общей_задолженности.Remove(item.Доля_в_общей_задолженности.IndexOf('%')));
                // A share of 0 or above 100 leaves ДолОбщЗад null. For example, "150%" gives null,
                // and "0.4%" truncates to 0 and also gives null.
                property.ДолОбщЗад = procent != default(int) && procent <= 100 ? procent.ToString() : (string)null;

                // Only the text before the first space of the date's ToString() is passed on, and
                // it is read with the pattern dd.MM.yyyy. Each date is set only when its holder
                // and its date are both non-null.
                if(item.Заседание_суда != null && item.Заседание_суда?.Дата_отправления_иска != null)
                {
                    property.ДатаНапрЗв = FnsReportConverterUtil.FormatDate(item.Заседание_суда?.Дата_отправления_иска?.ToString().Split(' ')[0], "dd.MM.yyyy");
                }
                if (item.Претензия != null && item.Претензия?.Дата_отправки != null)
                {
                    property.ДатаНапрПр = FnsReportConverterUtil.FormatDate(item.Претензия?.Дата_отправки?.ToString().Split(' ')[0], "dd.MM.yyyy");
                }

                // The order date is always FakeDate. No source field feeds it.
                property.ДатаПрик = Report.FnsReportConverterUtil.FakeDate();

                // Дебитор is split on ", ИНН: ". For example, "X, ИНН: 1234567890" gives the name
                // "X" and "1234567890". That second piece is used only when item.ИНН is empty and
                // the split gave exactly two parts.
                string[] debtor = item.Дебитор.Split(new[] { ", ИНН: " }, StringSplitOptions.None);
                string ИНН = item.ИНН;
                if (string.IsNullOrEmpty(ИНН))
                {
                    if (debtor.Length == 2 && !string.IsNullOrEmpty(debtor[1]))
                    {
                        ИНН = debtor[1];
                    }
                }

                long code = 0;
                // A numeric INN of exactly 10 characters makes a company entry. Any other numeric
                // length, such as 12 digits, makes a person entry with a parsed full name.
                if (long.TryParse(ИНН, out code))
                {
                    if (ИНН.Length == 10)
                    {
                        п401_009_01_02.СвЮЛНТип company = new п401_009_01_02.СвЮЛНТип();
                        company.НаимОрг = debtor[0];
                        company.ИННЮЛ = ИНН;
                        property.Item = company;
                    }
                    else
                    {
                        п401_009_01_02.СвФЛНТип person = new п401_009_01_02.СвФЛНТип();
                        person.ФИО = FnsReportConverterUtil.flToFnsFIO(debtor[0]);
                        person.ИННФЛ = ИНН;
                        property.Item = person;
                    }
                }
                else
                {
                    // An empty or non-numeric INN still yields a company entry, holding only the
                    // name and no INN.
                    п401_009_01_02.СвЮЛНТип company = new п401_009_01_02.СвЮЛНТип();
                    company.НаимОрг = debtor[0];
                    property.Item = company;
                }
                props.Add(property);
            }
            return props.ToArray();
        }

        /// <summary>
        /// Converts each preservation measure. The result, the date in dd.MM.yyyy and the
        /// description are taken from the source item.
        /// </summary>
        public static ФайлДокументОтчетАУМерОбСохр[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Мера[] value)
        {
            List<ФайлДокументОтчетАУМерОбСохр> props = new List<ФайлДокументОтчетАУМерОбСохр>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Мера item in value)
            {
                ФайлДокументОтчетАУМерОбСохр property = new ФайлДокументОтчетАУМерОбСохр();
                // Only the empty string is skipped. A null Результат leaves the field null anyway.
                if (!"".Equals(item.Результат)) property.РезПринМер = item.Результат;
                // Every measure gets the same type, Item7.
                property.ТипМер = ФайлДокументОтчетАУМерОбСохрТипМер.Item7;
                property.ДатаПринМер = item.Дата_принятой_меры?.ToString("dd.MM.yyyy");
                property.СутьМер = item.Принятая_мера;
                props.Add(property);
            }
            return props.ToArray();
        }

        /// <summary>
        /// Builds the registry-formation block from the publication data, the closing date, the
        /// claim counts and sums, the registry holder's contract, and the manager as the person who
        /// keeps the registry.
        /// </summary>
        public static ФайлДокументОтчетАУФормРеестр toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.ФормированиеРеестра value,
            GARTARO.Data.CS.ManagerProcedure.Report.Models.Управляющий управляющий,
            GARTARO.Data.CS.ManagerProcedure.Report.Models.Реестродержатель реестродержатель
            )
        {
            ФайлДокументОтчетАУФормРеестр result = new ФайлДокументОтчетАУФормРеестр();
            result.НомГазет = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_газеты);
            result.НомОбъяв = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_объявления);
            result.ДатаОбъяв = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Дата_объявлениея);
            result.НомПублЕФРСБ = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Номер_публикации_ЕФРСБ);
            result.ДатаОбЕФРСБ = FnsReportConverterUtil.PutCheckedValue(value.Публикация_о_введении.Дата_объявления_ЕФРСБ);
            result.ДатаЗакр = FnsReportConverterUtil.FormatWordedDate(value.Дата_закрытия_реестра);
            result.ВсегоЗаяв = FnsReportConverterUtil.PutCheckedValue(value.Всего_рассмотрено_заявленных_требований.ToString());
            // ВсегоЗаявСум and ОбщСумм both come from Общая_сумма_требований, so they are always
            // equal.
            result.ВсегоЗаявСум = value.Общая_сумма_требований;
            result.ЗаявВозр = FnsReportConverterUtil.PutCheckedValue(value.Заявлено_и_рассмотрено_возражений.ToString());
            result.РешОтказ = FnsReportConverterUtil.PutCheckedValue(value.Принято_решений_об_отказе.ToString());
            result.ПринРешВкл = FnsReportConverterUtil.PutCheckedValue(value.Принято_решений_о_включении.ToString());
            // The creditor count is cast to decimal and is not passed through PutCheckedValue,
            // unlike the counts above.
            result.КолКред = (decimal)value.Количество_кредиторов_включенных_в_реестр;
            result.ОбщСумм = value.Общая_сумма_требований;
            result.АдрРеесДерж = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Адрес);
            result.НомДог = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Номер_договора);
            result.ДатаДог = FnsReportConverterUtil.PutCheckedValue(реестродержатель.Дата_договора);

            // The manager fills the Item choice as a person (СвФЛТип) with INN and full name,
            // built from the same Управляющий that the caller passes in.
            п401_009_01_02.СвФЛТип mng = new п401_009_01_02.СвФЛТип();
            mng.ИННФЛ = управляющий.ИНН;
            mng.ФИО = new п401_009_01_02.ФИОТип(управляющий.Фамилия, управляющий.Имя, управляющий.Отчество);
            result.Item = mng;

            return result;
        }

        /// <summary>
        /// Builds the employee block. КолРабУвол and КолРабПрод hold the array lengths as strings,
        /// so both arrays must be non-null, even when empty.
        /// </summary>
        public static ФайлДокументОтчетАУСвРаботник toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Работники value)
        {
            ФайлДокументОтчетАУСвРаботник result = new ФайлДокументОтчетАУСвРаботник();
            result.КолРабУвол = value.Уволенные.Length.ToString();
            result.КолРабПрод = value.Работающие.Length.ToString();
            List<ФайлДокументОтчетАУСвРаботникСвРабот> props = new List<ФайлДокументОтчетАУСвРаботникСвРабот>();

            // Working employees are listed before dismissed ones. One shared notification date
            // goes to everyone.
            if (value.Работающие.Length > 0)
            {
                props.AddRange(value.Работающие.toFns(false, value.Дата_уведомления));
            }
            if (value.Уволенные.Length > 0)
            {
                props.AddRange(value.Уволенные.toFns(true, value.Дата_уведомления));
            }

            result.СвРабот = props.ToArray();
            return result;
        }

        /// <summary>
        /// Converts each employee. The fired flag picks Группа: Item0 for working employees and
        /// Item1 for dismissed ones.
        /// </summary>
        public static List<ФайлДокументОтчетАУСвРаботникСвРабот> toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Работник[] value, bool fired, string notificationDate)
        {
            List<ФайлДокументОтчетАУСвРаботникСвРабот> props = new List<ФайлДокументОтчетАУСвРаботникСвРабот>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Работник item in value)
            {
                ФайлДокументОтчетАУСвРаботникСвРабот property = new ФайлДокументОтчетАУСвРаботникСвРабот();

                // The INN is always made up with FakeInn(true). No source INN is read.
                property.ИННФЛ = Report.FnsReportConverterUtil.FakeInn(true);
                property.ФИО = Report.FnsReportConverterUtil.flToFnsFIO(item.ФИО);
                property.Должн = Report.FnsReportConverterUtil.PutCheckedValue(item.Должность);
                property.Группа = fired == false ? ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item0 : ФайлДокументОтчетАУСвРаботникСвРаботГруппа.Item1;
                property.ДатаУведУв = Report.FnsReportConverterUtil.FormatWordedDate(notificationDate);
                // Only "" skips the dismissal-order date. A null value still goes to
                // FormatWordedDate.
                if (!"".Equals(item.Дата_приказа_об_увольнении))
                {
                    property.ДатаПрикУв = Report.FnsReportConverterUtil.FormatWordedDate(item.Дата_приказа_об_увольнении);
                }
                props.Add(property);
            }
            return props;
        }

        /// <summary>
        /// Converts each expense in list order through the single-expense overload.
        /// </summary>
        public static ФайлДокументОтчетАУСвРасход[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.РасходыНаПроцедуру value)
        {
            List<ФайлДокументОтчетАУСвРасход> props = new List<ФайлДокументОтчетАУСвРасход>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Расход item in value.Расходы)
            {
                props.Add(item.toFns());
            }
            return props.ToArray();
        }
        public static ФайлДокументОтчетАУСвРасход toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Расход value)
        {
            ФайлДокументОтчетАУСвРасход result = new ФайлДокументОтчетАУСвРасход();
            // An empty or null expense kind becomes the text "Иное".
            result.ВидРасход = string.IsNullOrEmpty(value.Вид_расхода) ? "Иное" : value.Вид_расхода;
            result.СуммРасход = FnsReportConverterUtil.FormatSum(value.Сумма);
            result.ЦельРасход = Report.FnsReportConverterUtil.PutCheckedValue(value.Цель_расхода);
            // The expense sum also fills the receipt sum, so СуммРасход and СуммПоступ always
            // match.
            result.СуммПоступ = FnsReportConverterUtil.FormatSum(value.Сумма);
            result.ДатаПоступ = Report.FnsReportConverterUtil.PutCheckedValue(value.Дата_расхода);
            return result;
        }

        /// <summary>
        /// Converts each complaint and drops those for which the single-complaint converter
        /// returned null, so the result can be shorter than the input.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Жалоба[] value)
        {
            List<ФайлДокументОтчетАУИнфЖалоб> props = new List<ФайлДокументОтчетАУИнфЖалоб>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Жалоба item in value)
            {
                ФайлДокументОтчетАУИнфЖалоб result = item.toFns();
                if (result != null)
                {
                    props.Add(result);
                }
            }
            return props.ToArray();
        }

        /// <summary>
        /// Builds a complaint with its content, qualification, reviewing body, decision and review
        /// details. The complainant is always entered as a person with a parsed full name.
        /// </summary>
        public static ФайлДокументОтчетАУИнфЖалоб toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Жалоба value)
        {
            ФайлДокументОтчетАУИнфЖалоб result = new ФайлДокументОтчетАУИнфЖалоб();
            result.СутЖалоб = value.Содержание;
            result.КвалНаруш = Report.FnsReportConverterUtil.PutCheckedValue(value.Квалификация);
            result.НаимОрг = value.Рассмотрение.Организация;
            result.НомРеш = Report.FnsReportConverterUtil.PutCheckedValue(value.Документ_по_итогам);
            result.ДатаРеш = Report.FnsReportConverterUtil.PutCheckedValue(value.Рассмотрение.Дата);
            result.ПринРеш = Report.FnsReportConverterUtil.PutCheckedValue(value.Рассмотрение.Решение);
            result.СвПересм = Report.FnsReportConverterUtil.PutCheckedValue(value.Сведения_о_пересмотре);

            п401_009_01_02.СвФЛНТип заявитель = new п401_009_01_02.СвФЛНТип();
            //- фикция для 3 версии
            заявитель.ФИО = Report.FnsReportConverterUtil.flToFnsFIO(value.Заявитель);
            result.Item = заявитель;

            // A complaint without a reviewing organisation is rejected by returning null, after
            // all the other fields have been filled.
            if (string.IsNullOrEmpty(result.НаимОрг))
                return null;
            else
                return result;
        }

        /// <summary>
        /// Converts each attracted specialist in order. Unlike complaints, no element is dropped.
        /// </summary>
        public static ФайлДокументОтчетАУПривСпец[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Специалист[] value)
        {
            List<ФайлДокументОтчетАУПривСпец> props = new List<ФайлДокументОтчетАУПривСпец>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Специалист item in value)
            {
                props.Add(item.toFns());
            }
            return props.ToArray();
        }

        /// <summary>
        /// Fills the contract number, dates, fee and payment source. The Item choice is then set
        /// from the type and INN.
        /// </summary>
        public static ФайлДокументОтчетАУПривСпец toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Специалист value)
        {
            ФайлДокументОтчетАУПривСпец property = new ФайлДокументОтчетАУПривСпец();
            property.НомДог = FnsReportConverterUtil.PutCheckedValue(value.Договор.Номер);
            property.ДатаДог = FnsReportConverterUtil.DateValideAndFormat(value.Договор.Дата, true);
            // необязательное поле
            property.ДатаОкон = FnsReportConverterUtil.DateValideAndFormat(value.Договор.Срок.Конец.Дата, false);
            property.СуммВознаг = FnsReportConverterUtil.FormatSum(value.Оплата.Размер);
            property.ИсточОпл = FnsReportConverterUtil.PutCheckedValue(value.Оплата.Источник);

            // The Item is a company (with INN) when Тип is "Организация" or the INN has 10
            // characters. Otherwise Тип "Специалист" gives a person with only a full name. Any
            // other Тип with a different INN leaves Item unset.
            if ("Организация".Equals(value.Тип) || (!string.IsNullOrEmpty(value.ИНН) && value.ИНН.Length == 10))
            {
                п401_009_01_02.СвЮЛТип company = new п401_009_01_02.СвЮЛТип();
                company.НаимОрг = value.Наименование;
                company.ИННЮЛ = value.ИНН;
                property.Item = company;
            }
            else if ("Специалист".Equals(value.Тип))
            {
                п401_009_01_02.СвФЛТип person = new п401_009_01_02.СвФЛТип();
                person.ФИО = FnsReportConverterUtil.flToFnsFIO(value.Наименование);
                property.Item = person;
            }
            return property;
        }

        /// <summary>
        /// Flattens the current claims of every queue into one array, keeping the queue order and
        /// then the claim order.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОТекущихТребованияхКредиторов value)
        {
            List<ФайлДокументОтчетАУСвСуммОбяз> suits = new List<ФайлДокументОтчетАУСвСуммОбяз>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.ТекущиеТребованияОчередь item in value.Текущие_требования_очереди)
            {
                suits.AddRange(item.toFns());
            }
            return suits.ToArray();
        }

        /// <summary>
        /// Converts one queue's claims. A null or empty list yields an empty array.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбяз[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.ТекущиеТребованияОчередь value)
        {
            //Информацию о текущих требованиях кредиторов
            List<ФайлДокументОтчетАУСвСуммОбяз> result =
                new List<ФайлДокументОтчетАУСвСуммОбяз>();
            if ((value.Список_требований != null) && (value.Список_требований.Count > 0))
            {
                value.Список_требований.ForEach(item =>
                {
                    ФайлДокументОтчетАУСвСуммОбяз maParam = new ФайлДокументОтчетАУСвСуммОбяз();
                    // An empty string counts as 0, and other text is parsed with decimal.Parse in
                    // the current culture. A null field would throw on .Length, and non-numeric
                    // text throws FormatException.
                    if (item.Сумма.Length > 0)
                    {
                        maParam.Начислено = decimal.Parse(item.Сумма);
                    }
                    else
                    {
                        maParam.Начислено = 0;
                    }
                    if (item.Погашено.Length > 0)
                    {
                        maParam.Погашено = decimal.Parse(item.Погашено);
                    }
                    else
                    {
                        maParam.Погашено = 0;
                    }
                    if (item.Непогашенный_остаток.Length > 0)
                    {
                        maParam.НепогОст = decimal.Parse(item.Непогашенный_остаток);
                    }
                    else
                    {
                        maParam.НепогОст = 0;
                    }
                    if (!string.IsNullOrEmpty(item.Назначение))
                    {
                        maParam.НазнПлат = item.Назначение;
                    }
                    if (!string.IsNullOrEmpty(item.Основание_возникновения))
                    {
                        maParam.ОснОбрЗад = item.Основание_возникновения;
                    }
                    if (!string.IsNullOrEmpty(item.Процедура))
                    {
                        // The procedure name is mapped by the string extension at the end of this
                        // class, so an unknown name becomes Item1.
                        maParam.ПроцОбст =item.Процедура.toFns();
                    }
                    // IsNotPersonal decides from the creditor's name alone whether the entry is a
                    // company (name only) or a person (parsed full name).
                    if (FnsReportConverterUtil.IsNotPersonal(item.Наименование_кредитора))
                    {
                        п401_009_01_02.СвЮЛНТип company =
                            new п401_009_01_02.СвЮЛНТип();
                        company.НаимОрг = item.Наименование_кредитора;
                        maParam.Item = company;
                    }
                    else
                    {
                        п401_009_01_02.СвФЛНТип person =
                            new п401_009_01_02.СвФЛНТип();
                        //фикция для 3 версии
                        person.ФИО = FnsReportConverterUtil.flToFnsFIO(item.Наименование_кредитора);
                        maParam.Item = person;
                    }

                    result.Add(maParam);
                });
            }

            return result.ToArray();
        }

        /// <summary>
        /// Walks a mixed list in which header rows (Признак_кредитора false) set the queue, payment
        /// type and pledge for the creditor rows after them. Only creditor rows produce output, and
        /// each takes the state left by the latest header.
        /// </summary>
        public static ФайлДокументОтчетАУСвРазмТреб[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОРеестреТребованийКредиторов value)
        {
            List<ФайлДокументОтчетАУСвРазмТреб> props = new List<ФайлДокументОтчетАУСвРазмТреб>();

            // This is the state used for creditor rows that appear before any header: queue Item1,
            // type Item0, pledge Item1.
            ФайлДокументОтчетАУСвРазмТребОчерУпл queue = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
            ФайлДокументОтчетАУСвРазмТребТипПлат type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
            ФайлДокументОтчетАУСвРазмТребПрЗалог pledge = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.ТребованиеКредитора item in value.Список_требований_кредиторов)
            { 
                if (item.Признак_кредитора == true)
                {
                    ФайлДокументОтчетАУСвРазмТреб property = new ФайлДокументОтчетАУСвРазмТреб();

                    property.ОчерУпл = queue;
                    property.ПрЗалог = pledge;
                    property.ТипПлат = type;
                    property.СуммТК = FnsReportConverterUtil.FormatSum(item.Сумма);

                    // The repayment text is trimmed and split on spaces, and only its last word is
                    // validated as a date. For example, "погашено 12.03.2021" checks "12.03.2021".
                    // When validation returns null, ДатаПогаш stays unset.
                    string[] вообще = item.Дата_погашения.Trim().Split(new[] { ' ' });
                    string date = вообще.Last();
                    if (FnsReportConverterUtil.DateValideAndFormat(date, false) != null)
                    {
                        property.ДатаПогаш = FnsReportConverterUtil.DateValideAndFormat(date, false);
                    }

                    // An empty paid amount counts as 0. Other text must be numeric.
                    property.СуммПогаш = string.IsNullOrEmpty(item.Погашено) ? 0 : decimal.Parse(item.Погашено);

                    // The percent is truncated to an integer, so "33.7" gives 33. It is written
                    // only when above 0, so 0 or an empty value leaves ПроцПогаш unset.
                    int percent = string.IsNullOrEmpty(item.Процент_погашения) ? 0 : (int)decimal.Parse(item.Процент_погашения);
                    if (percent > 0)
                    {
                        property.ПроцПогаш = percent.ToString();
                    }

                    // IsNotPersonal on the creditor name chooses between a company entry with the
                    // name and a person entry with a parsed full name.
                    if (FnsReportConverterUtil.IsNotPersonal(item.Наименование))
                    {
                        п401_009_01_02.СвЮЛНТип company = new п401_009_01_02.СвЮЛНТип();
                        company.НаимОрг = item.Наименование;
                        property.Item = company;
                    }
                    else
                    {
                        п401_009_01_02.СвФЛНТип person = new п401_009_01_02.СвФЛНТип();
                        //фикция для 3 версии
                        person.ФИО = FnsReportConverterUtil.flToFnsFIO(item.Наименование);
                        property.Item = person;
                    }

                    props.Add(property);
                }
                else
                {
                    // Header names are matched by substring in case order. A name containing both
                    // "Первая" and "Вторая" takes the first case. The first and second queues
                    // reset the type but keep the pledge from the previous header.
                    switch (item.Наименование)
                    {
                        case var s when s.Contains("Первая"):
                            {
                                queue = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item1;
                                type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                                break;
                            }
                        case var s when s.Contains("Вторая"):
                            {
                                queue = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item2;
                                type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                                break;
                            }
                        case var s when s.Contains("Третья"):
                            {
                                queue = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item3;
                                type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item0;
                                // "не обеспеченные залогом" must be tested before "обеспеченные
                                // залогом", because the longer phrase contains the shorter one. In
                                // the other order, unsecured claims would be marked as pledged.
                                if (item.Наименование.Contains("не обеспеченные залогом"))
                                {
                                    pledge = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                                }
                                else if (item.Наименование.Contains("обеспеченные залогом"))
                                {
                                    pledge = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item0;
                                }
                                else
                                {
                                    pledge = ФайлДокументОтчетАУСвРазмТребПрЗалог.Item1;
                                }
                                // When a header contains both "проценты" and "штрафы, пени", the
                                // later test wins and the type becomes Item2. A third-queue header
                                // without either phrase leaves Item0.
                                if (item.Наименование.Contains("проценты"))
                                {
                                    type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item1;
                                }
                                if (item.Наименование.Contains("штрафы, пени"))
                                {
                                    type = ФайлДокументОтчетАУСвРазмТребТипПлат.Item2;
                                }
                                break;
                            }
                        // Any other header text switches to queue Item5 and keeps the type and
                        // pledge set by earlier headers.
                        default:
                            {
                                queue = ФайлДокументОтчетАУСвРазмТребОчерУпл.Item5;
                                break;
                            }
                    }
                }
            }
            return props.ToArray();
        }

        /// <summary>
        /// Converts each sold object into contract details, sale date, sum and name. The contract
        /// number and date are copied as-is.
        /// </summary>
        public static ФайлДокументОтчетАУСвХодРеал[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества value)
        {
            List<ФайлДокументОтчетАУСвХодРеал> props = new List<ФайлДокументОтчетАУСвХодРеал>();
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеОбъектаКМ item in value.Проданные_объекты_КМ)
            {
                ФайлДокументОтчетАУСвХодРеал property = new ФайлДокументОтчетАУСвХодРеал();
                property.НомерДог = item.РеквизитыДоговора;
                property.ДатаДог = item.ДатаПродажи;
                // A null or empty sum becomes 0. Other text is parsed with decimal.Parse in the
                // current culture and throws FormatException when it is not numeric.
                if (item.Сумма != null && !"".Equals(item.Сумма))
                {
                    property.СуммДог = decimal.Parse(item.Сумма);
                }
                else
                {
                    property.СуммДог = 0;
                }
                property.НаимРеалИм = item.Наименование;
                props.Add(property);
            }
            return props.ToArray();
        }

        public static ФайлДокументОтчетАУСвТретЛиц[] toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке value)
        {
            List<ФайлДокументОтчетАУСвТретЛиц> props = new List<ФайлДокументОтчетАУСвТретЛиц>();
            // Emits one entry per attracted person of each subsidiary claim. A claim against two
            // persons yields two entries with the same sum, date and result.
            foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка subsidiary in value.Список_субсидиарок)
            {
                foreach (GARTARO.Data.CS.ManagerProcedure.Report.Models.Привлечённое_лицо kdl in subsidiary.Привлечённые_лица)
                {
                    props.Add(subsidiary.toFns(kdl.Наименование));
                }
            }
            return props.ToArray();
        }

        /// <summary>
        /// Builds one third-party liability entry. The sum, date and result come from the shared
        /// claim, and the person comes from the given name.
        /// </summary>
        public static ФайлДокументОтчетАУСвТретЛиц toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка subsidiary, string kdlName)
        {
            ФайлДокументОтчетАУСвТретЛиц property = new ФайлДокументОтчетАУСвТретЛиц();
            property.СуммТреб = FnsReportConverterUtil.FormatSum(subsidiary.Сумма_требований);
            // не обязательное поле - фикция если не дата
            property.ДатаТреб = FnsReportConverterUtil.DateValideAndFormat(subsidiary.Дата_требований, true);
            // не обязательное поле
            property.РезПрРаб = FnsReportConverterUtil.Truncate(subsidiary.Результат, 1000);
            // Truncation runs first, so PutCheckedValue receives text of at most 1000 characters.
            property.РезПрРаб = FnsReportConverterUtil.PutCheckedValue(property.РезПрРаб);

            п401_009_01_02.СвФЛНТип person = new п401_009_01_02.СвФЛНТип();
            // фикция для 3 версии
            person.ФИО = FnsReportConverterUtil.flToFnsFIO(kdlName);

            // The person entry carries only a parsed full name, with no INN.
            property.Item = person;
            return property;
        }


        /// <summary>
        /// A card becomes an account-or-card entry with the bank name and the card number run
        /// through FormatCardNumber. No dates are set.
        /// </summary>
        public static СчетКартТип toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Карта value)
        {
            СчетКартТип result = new СчетКартТип();
            result.НаимБанк = value.Наименование_банка;
            result.НомСчет = Report.FnsReportConverterUtil.FormatCardNumber(value.Номер_карты);
            return result;
        }

        /// <summary>
        /// An account entry takes its number from the text after the last '№'. Its opening and
        /// closing dates are validated separately.
        /// </summary>
        public static СчетКартТип toFns(this GARTARO.Data.CS.ManagerProcedure.Report.Models.Счет value)
        {
            СчетКартТип result = new СчетКартТип();
            result.НаимБанк = value.Наименование_банка;
            // For example, "Расчетный № 12345" gives "12345" after trimming. With no '№' the whole
            // string is used, since Split always returns at least one element. A null value
            // throws.
            string[] schetNumber = value.Тип_и_номер_счета.Split(new [] { '№' });
            if (schetNumber.Length > 0)
            {
                result.НомСчет = value.Тип_и_номер_счета.Split(new [] { '№' })[schetNumber.Length-1].Trim();
                result.НомСчет = FnsReportConverterUtil.FormatCardNumber(result.НомСчет);
            }
            // Both dates pass through DateValideAndFormat with false, the same flag used for the
            // optional end date of a specialist contract.
            result.ДатаОткрСч = FnsReportConverterUtil.DateValideAndFormat(value.Дата_открытия_счета, false);
            result.ДатаЗакрСч = FnsReportConverterUtil.DateValideAndFormat(value.Дата_закрытия_блокировки_счета, false);
            return result;
        }

        /// <summary>
        /// Maps a procedure name onto the current-claims procedure enum by exact, case-sensitive
        /// comparison. A null receiver throws NullReferenceException.
        /// </summary>
        public static ФайлДокументОтчетАУСвСуммОбязПроцОбст toFns(this string value)
        {
            if(value.Equals("Наблюдение"))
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
            // Any name not listed above falls back to Item1, the same value as "Наблюдение".
            return ФайлДокументОтчетАУСвСуммОбязПроцОбст.Item1;
        }
    }
}
