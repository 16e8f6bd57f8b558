/*
 * Plain data record with a number, three text fields and a decimal sum; it holds no logic.
 */
namespace OBVEVO.Domain.ItemInfo
{
    public class ItemInfo
    {
        public int Номер { get; set; }

        public string Наименование { get; set; }

        public string Группа { get; set; }

        public decimal Сумма { get; set; }

        public string Описание { get; set; }
    }
}
