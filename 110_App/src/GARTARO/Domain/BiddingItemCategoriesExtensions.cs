/*
 * Translates between BiddingItemCategories values and their Russian display names in both
 * directions for six categories.
 */
namespace GARTARO.Domain
{
    public static class BiddingItemCategoriesExtensions
    {
        public static string GetNameByValue(this BiddingItemCategories cat)
        {
            // Any value without a case, including None, yields null.
            switch (cat)
            {
                case BiddingItemCategories.Immovable:
                    return "Недвижимость";
                case BiddingItemCategories.Movable:
                    return "Транспортные средства";
                case BiddingItemCategories.Equipment:
                    return "Оборудование";
                case BiddingItemCategories.Securities:
                    return "Ценные бумаги";
                case BiddingItemCategories.DebtorDebts:
                    return "Дебиторская задолженность";
                case BiddingItemCategories.Other:
                    return "Прочее";
                default:
                    return null;
            }
        }

        public static BiddingItemCategories GetByName(string name)
        {
            // Matching is exact and case-sensitive; a null or unknown name falls to default and
            // returns None, so GetByName(GetNameByValue(x)) gives back x for each of the six
            // listed categories.
            switch (name)
            {
                case "Недвижимость":
                    return BiddingItemCategories.Immovable;
                case "Транспортные средства":
                    return BiddingItemCategories.Movable;
                case "Оборудование":
                    return BiddingItemCategories.Equipment;
                case "Ценные бумаги":
                    return BiddingItemCategories.Securities;
                case "Дебиторская задолженность":
                    return BiddingItemCategories.DebtorDebts;
                case "Прочее":
                    return BiddingItemCategories.Other;
                default:
                    return BiddingItemCategories.None;
            }
        }
    }
}
