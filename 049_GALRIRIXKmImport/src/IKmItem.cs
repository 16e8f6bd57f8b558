using System;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Read-only view of an estate item as the importers produce it.
    /// </summary>
    public interface IKmItem : ICloneable
    {
        /// <summary>
        /// Инвентарный номер объекта конкурсной массы
        /// </summary>
        string InventoryNumber { get; }

        /// <summary>
        /// Наименование объекта конкурсной массы
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Показатель "количества"
        /// </summary>
        double Count { get; }

        /// <summary>
        /// Текущая цена
        /// </summary>
        double PriceBalance { get; }

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        typeKM TypeKM { get; }

        /// <summary>
        /// Единица измерения количества для объекта конкурсной массы
        /// </summary>
        string CountUnit { get; }

        /// <summary>
        /// Краткий комментарий к объекту
        /// </summary>
        string Comment { get; }

    }//IKmItem
}
