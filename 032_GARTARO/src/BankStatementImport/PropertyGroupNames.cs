using System;
using System.Collections.Generic;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

namespace BankStatementImport
{
    /// <summary>
    /// Вспомогательный класс для работы с группами и подгруппами в залоговом имуществе
    /// </summary>
    internal class PropertyGroupNames
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(PropertyGroupNames));

        /// <summary>
        /// Возвращает наименование подгруппы по объекту залогового имущества и его группы
        /// </summary>
        /// <param name="item">Объект залогового имущества</param>
        /// <param name="group">Группа залогового имущества</param>
        /// <returns>Наименование подгруппы</returns>
        internal static string GetSubgroupName(PersonalPropertyItem item, PersonalPropertyGroup group)
        {
            // A null group yields an empty name before ItemInfo is parsed, so an item with no
            // group never reaches the JSON step.
            if (group == null)
            {
                return string.Empty;
            }
            // Any failure (null item, null or malformed ItemInfo, a JSON value that is not an
            // object) is logged and turns into an empty name, so callers never see an exception
            // from here.
            try
            {
                string h = string.Empty;
                var i = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                // A missing key and an explicit JSON null both leave the subgroup code empty,
                // which the title helpers map to their catch-all subgroup.
                if (i.ContainsKey("type") && i["type"] != null)
                {
                    h = i["type"].ToString();
                }
                else
                {
                    h = string.Empty;
                }

                // Group titles are matched exactly and case-sensitively; renaming a group title
                // elsewhere silently sends it to the default branch and an empty name.
                switch (group.Title)
                {
                    case "Недвижимое имущество":
                        return GetRealEstateSubGroupTitle(h);
                    case "Движимое имущество":
                        return GetMovablePropertySubGroupTitle(h);
                    case "Денежные средства":
                        // Cash items keep their subgroup code under "vid" instead of "type". A
                        // present but null "vid" throws here and ends in the catch, giving an
                        // empty name.
                        h = i.ContainsKey("vid") ? i["vid"].ToString() : string.Empty;
                        return GetCashSubGroupTitle(h);
                    case "Акции и иное участие в коммерческих организациях":
                        return GetShareItemSubGroupTitle(h);
                    case "Ценные бумаги":
                        return GetSecuritiesSubGroupTitle(h);
                    case "Ценное имущество":
                        return GetPreciusItemSubGroupTitle(h);
                    case "Дебиторская задолженность":
                        return GetDebitorDebtSubGroupTitle(h);
                    case "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации":
                        return GetItemIntellectualRightSubGroupTitle(h);

                    // Unknown groups get an empty name rather than a catch-all subgroup.
                    default:
                        return string.Empty;
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении наименования подгруппы: {0}", ex);

                return string.Empty;
            }
        }

        /// <summary>
        /// Возвращает наименование подгруппы Недвижимое имущество
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы Недвижимое имущество</returns>
        private static string GetRealEstateSubGroupTitle(string subgroupType)
        {
            // Code "4" and any unknown or empty code both map to the catch-all title, so an item
            // without a type is reported as other real estate.
            switch (subgroupType)
            {
                case "0":
                    return "Земельные участки";
                case "1":
                    return "Жилые дома";
                case "2":
                    return "Квартиры";
                case "3":
                    return "Гаражи";
                case "4":
                    return "Иное недвижимое имущество";
                default:
                    return "Иное недвижимое имущество";
            }
        }

        /// <summary>
        /// Возвращает наименование подгруппы Движимое имущество
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы Движимое имущество</returns>
        private static string GetMovablePropertySubGroupTitle(string subgroupType)
        {
            // Code "6" and any unknown or empty code both give the catch-all vehicle title.
            switch (subgroupType)
            {
                case "0":
                    return "Автомобили легковые";
                case "1":
                    return "Автомобили грузовые";
                case "2":
                    return "Мототранспортные средства";
                case "3":
                    return "Сельскохозяйственная техника";
                case "4":
                    return "Водный транспорт";
                case "5":
                    return "Воздушный транспорт";
                case "6":
                    return "Иные транспортные средства";
                default:
                    return "Иные транспортные средства";
            }
        }

        /// <summary>
        /// Возвращает наименование подгруппы Денежные средства
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы Денежные средства</returns>
        private static string GetCashSubGroupTitle(string subgroupType)
        {
            // Only "1" means cash on hand; "0", empty and any other code fall back to money on
            // settlement accounts.
            switch (subgroupType)
            {
                case "1":
                    return "Наличные денежные средства";
                case "0":
                default:
                    return "Денежные средства на расчетных счетах";
            }
        }

        /// <summary>
        /// Возвращает наименование подгруппы Акции и иное участие в коммерческих организациях
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы Акции и иное участие в коммерческих организациях</returns>
        private static string GetShareItemSubGroupTitle(string subgroupType)
        {
            // This group has no subgroups: the code is ignored and the name is always empty.
            return string.Empty;
        }

        /// <summary>
        /// Возвращает наименование подгруппы ценные бумаги
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы ценные бумаги</returns>
        private static string GetSecuritiesSubGroupTitle(string subgroupType)
        {
            return string.Empty;
        }

        /// <summary>
        /// Возвращает наименование подгруппы Ценное имущество
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>
        /// <returns>Наименование подгруппы Ценное имущество</returns>
        private static string GetPreciusItemSubGroupTitle(string subgroupType)
        {
            // Code "3" and any unknown or empty code both give the catch-all valuables title.
            switch (subgroupType)
            {
                case "0":
                    return "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши";
                case "1":
                    return "Предметы искусства";
                case "2":
                    return "Имущество, необходимое для профессиональных занятий";
                case "3":
                    return "Иное ценное имущество";
                default:
                    return "Иное ценное имущество";
            }
        }

        /// <summary>
        /// Возвращает наименование подгруппы Дебиторская задолженность
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>    
        /// <returns>Наименование подгруппы Дебиторская задолженность</returns>
        private static string GetDebitorDebtSubGroupTitle(string subgroupType)
        {
            // The code is ignored; this group always gets an empty subgroup name.
            return string.Empty;
        }

        /// <summary>
        /// Возвращает наименование подгруппы Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации
        /// </summary>
        /// <param name="subgroupType">тип подгруппы в Core</param>    
        /// <returns>Наименование подгруппы Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации</returns>
        private static string GetItemIntellectualRightSubGroupTitle(string subgroupType)
        {
            // The code is ignored; this group always gets an empty subgroup name.
            return string.Empty;
        }

        /// <summary>
        /// Возвращает тип подгруппы по объекту залогового имущества и его группы
        /// </summary>
        /// <param name="item">Объект залогового имущества</param>
        /// <param name="group">Группа залогового имущества</param>
        /// <returns>Тип подгруппы</returns>
        internal static int GetSubgroupType(PersonalPropertyItem item, PersonalPropertyGroup group)
        {
            // This must stay consistent with GetSubgroupName: cash reads "vid", other groups read
            // "type". Every failure, including a null group, becomes 0.
            try
            {
                var i = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                // Unlike GetSubgroupName, a null group is not checked first; it throws here and is
                // caught, returning 0.
                if (group.Title == "Денежные средства")
                {
                    if (i.ContainsKey("vid"))
                    {
                        // A non-numeric "vid" leaves k at 0, so it counts as the
                        // settlement-account subgroup.
                        int.TryParse(i["vid"].ToString(), out int k);

                        return k;
                    }

                    return 0;
                }

                if (i.ContainsKey("type"))
                {
                    int type = 0;

                    // A non-numeric type such as "abc" gives 0, the same as the first subgroup, so
                    // 0 does not tell a missing type apart from a real type 0.
                    if (int.TryParse(i["type"].ToString(), out type))
                    {
                        return type;
                    }

                    return 0;
                }

                return 0;
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении типа подгруппы: {0}", ex);

                return 0;
            }
        }
    }
}
