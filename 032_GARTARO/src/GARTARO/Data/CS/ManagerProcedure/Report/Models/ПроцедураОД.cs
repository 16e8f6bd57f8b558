/*
 * Bundles nine report sections in one mutable object, with the same names and types as
 * ПроцедураКП. Each getter returns its field and each setter overwrites it, without validation.
 * Sections are independent references, so filling one leaves the others null.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураОД
    {
        /// <summary>
        /// The receipts array is stored by reference and may be null or empty. Code that iterates
        /// Поступившие_денежные_средства should handle both cases.
        /// </summary>
        private Поступление[] receipts;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке subsidiaryLiability;
        private string propertyInventory;
        private string propertyValuation;
        /// <summary>
        /// Работники carries a notification date plus arrays of working and dismissed people, so
        /// this one reference reaches both lists.
        /// </summary>
        private Работники employees;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке receivables;
        private КонкурснаяМасса estate;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества propertySale;
        /// <summary>
        /// Excluded objects are kept apart from the estate object, and no check here stops the same
        /// item from appearing in both.
        /// </summary>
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
