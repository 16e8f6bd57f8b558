/*
 * Holds thirteen report sections: the twelve declared by ПроцедураРИ, with the same names and
 * types, plus the bool Снят_с_регистрации. All are plain field-backed properties with no
 * validation, derived values or links between them, so the caller fills each section separately. A
 * fresh instance has every reference null and the flag false.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураУД
    {
        /// <summary>
        /// Payments, dependents and receipts are arrays held by reference. A caller that edits an
        /// array after assigning it changes what this object returns.
        /// </summary>
        private ВыплатаДолжнику[] debtorPayments;
        private Иждивенец[] dependents;
        private Поступление[] receipts;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке subsidiaryLiability;
        private string propertyInventory;
        private string propertyValuation;
        private Работники employees;
        private Data.CS.ManagerProcedure.Report.Models.СведенияОДебиторке receivables;
        private КонкурснаяМасса estate;
        /// <summary>
        /// Sale information sits beside the estate and the excluded objects as a separate
        /// reference, and nothing here keeps their contents consistent.
        /// </summary>
        private Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества propertySale;
        private Data.CS.ManagerProcedure.Report.Models.ИмуществоГражданина citizenProperty;
        /// <summary>
        /// The flag is a bool, not Nullable&lt;bool&gt;, so an unset flag cannot be told apart from
        /// an explicit false.
        /// </summary>
        private bool deregistered;
        private ОбъектыИсключенныеИзКМ excludedObjects;
        public ВыплатаДолжнику[] Выплаты_должнику
        {
            get => debtorPayments;
            set => debtorPayments = value;
        }
        public Иждивенец[] Иждивенцы
        {
        get => dependents;
        set => dependents = value;
    }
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
        public Data.CS.ManagerProcedure.Report.Models.ИмуществоГражданина Имущество_Гражданина
    {
        get => citizenProperty;
        set => citizenProperty = value;
    }
        public bool Снят_с_регистрации
    {
        get => deregistered;
        set => deregistered = value;
    }
        public Data.CS.ManagerProcedure.Report.Models.ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км
    {
        get => excludedObjects;
        set => excludedObjects = value;
    }
}
}
