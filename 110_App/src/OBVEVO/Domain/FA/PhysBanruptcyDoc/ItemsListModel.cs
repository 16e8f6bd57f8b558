using System;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    /// 5.8.0.6. Строка имущества.
    /// </summary>
    public class ItemsListModel
    {
        /// <summary>
        /// Имущ. Группа имущества
        /// </summary>
        public Guid GroupID { get; set; }

        /// <summary>
        /// Имущ. Название
        /// </summary>
        public String Name { get; set; }

        /// <summary>
        /// Имущ.Цена (по уполномоченному) Балансовая стоимость
        /// </summary>
        public double PriceBalance { get; set; }

        /// <summary>
        /// Имущ.Цена текущая (у контрагента) Действительная стоимость
        /// </summary>
        public double PricePermanent { get; set; }

        /// <summary>
        /// Имущ.Цена оценочная Рыночная стоимость
        /// </summary>
        public double PriceEstimation { get; set; }

        /// <summary>
        /// Имущ.Исключить
        /// </summary>
        public bool Exclude { get; set; }

        /// <summary>
        /// Имущ.Обеспечение
        /// </summary>
        public bool Mortagee { get; set; }

        /// <summary>
        /// Имущ.Количество
        /// </summary>
        public double Quantity { get; set; }

        /// <summary>
        /// Имущ.Discriminator
        /// </summary>
        public String Gname { get; set; }

        /// <summary>
        /// Имущ.Валюта
        /// </summary>
        public String Valuta { get; set; }
    }
}
