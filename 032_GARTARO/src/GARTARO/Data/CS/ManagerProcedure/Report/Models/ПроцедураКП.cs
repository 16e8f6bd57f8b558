/*
 * Aggregates nine sections of one report into a single object: cash receipts, typed records of
 * several kinds, two strings for inventory and valuation, employees, the estate and excluded
 * objects. Each property simply exposes its private field, with nothing computed, copied or
 * checked, so a new instance has all nine set to null. ПроцедураОД declares the same nine members
 * with the same names and types.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураКП
    {
        /// <summary>
        /// Receipts are held as the caller's array. The class neither copies it nor replaces null
        /// with an empty array, so readers must handle null.
        /// </summary>
        private Поступление[] receipts;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке subsidiaryLiability;
        private string propertyInventory;
        /// <summary>
        /// The valuation is a plain string, unlike the typed sections around it.
        /// </summary>
        private string propertyValuation;
        private Работники employees;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке receivables;
        /// <summary>
        /// Only a reference to the КонкурснаяМасса object is stored, so edits made through it are
        /// visible to every holder of that object.
        /// </summary>
        private КонкурснаяМасса estate;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества propertySale;
        private ОбъектыИсключенныеИзКМ excludedObjects;
        public Поступление[] Поступившие_денежные_средства
        {
            get => receipts;
            set => receipts = value;
        }
        public Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке Сведения_о_субсидиарке
        {
        get => subsidiaryLiability;
        set => subsidiaryLiability = value;
    }
        public string Инвентаризация_имущества
        {
        get => propertyInventory;
        set => propertyInventory = value;
    }
        public string Оценка_имущества
    {
        get => propertyValuation;
        set => propertyValuation = value;
    }
        public Работники Работники
    {
        get => employees;
        set => employees = value;
    }
        public Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке Сведения_о_дебиторке
    {
        get => receivables;
        set => receivables = value;
    }
        public Data.CS.ManagerProcedure.Report.Models.КонкурснаяМасса Конкурсная_Масса
    {
        get => estate;
        set => estate = value;
    }
        public Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества Сведения_о_продаже_имущества
    {
        get => propertySale;
        set => propertySale = value;
    }
        public Data.CS.ManagerProcedure.Report.Models.ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км
    {
        get => excludedObjects;
        set => excludedObjects = value;
    }
}
}
