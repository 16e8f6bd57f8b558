/*
 * Builds the trading-lot text that describes an object. It compares the group id with the GUIDs of
 * the system personal item groups and passes the dynamic item to the matching text builder of this
 * partial class. The first five groups also receive the short-description flag. Any id that
 * matches none of them goes to the custom-group builder.
 */
using System;
using valvinia.retp.item_groups;

namespace valvinia.retp
{
    /// <summary>
    /// НазначЕНИЕ для группы системных типов "Торги"
    /// </summary>
    public static partial class ИГ_для_торгов
    {
        /// <summary>
        /// Возвращает текст лота торгов с описанием объекта по id его группы
        /// </summary>
        public static string текст_в_лот(Guid group_id, dynamic item, bool isShortDesc = false)
        {
            // The checks run in order and the first equal GUID returns, so each id reaches at most
            // one builder.
            if (group_id == SystemPersonalItemGroups.ImmovableProperty.GetGuid())
                return ИГ_для_торгов.получить_текст_недвижимого_имущества(item, isShortDesc);
            if (group_id == SystemPersonalItemGroups.MovableProperty.GetGuid())
                return ИГ_для_торгов.получить_текст_движимого_имущества(item, isShortDesc);
            if (group_id == SystemPersonalItemGroups.Shares.GetGuid())
                return ИГ_для_торгов.получить_текст_для_акций(item, isShortDesc);
            if (group_id == SystemPersonalItemGroups.OtherSecurities.GetGuid())
                return ИГ_для_торгов.получить_текст_для_иных_ценных_бумаг(item, isShortDesc);
            if (group_id == SystemPersonalItemGroups.ValuableProperty.GetGuid())
                return ИГ_для_торгов.получить_текст_для_ценного_имущества(item, isShortDesc);

            // These two builders are called without isShortDesc, so the flag has no effect for
            // receivables or means of individualization.
            if (group_id == SystemPersonalItemGroups.Receivables.GetGuid())
                return ИГ_для_торгов.получить_текст_дебиторской_задолженности(item);
            if (group_id == SystemPersonalItemGroups.MeansOfIndividualization.GetGuid())
                return ИГ_для_торгов.получить_текст_для_исключительных_прав_на_результаты_интеллектуальной_собственности(item);

            // Any other group id, including groups that are not system groups, is treated as a
            // custom group.
            return ИГ_для_торгов.получить_текст_для_объектов_кастомной_группы(item);

        }

    }
}
