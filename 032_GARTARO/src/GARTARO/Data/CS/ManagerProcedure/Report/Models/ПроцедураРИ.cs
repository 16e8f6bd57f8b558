/*
 * Collects twelve report sections in one object. Nine are the sections that ПроцедураКП and
 * ПроцедураОД also declare; the other three are arrays of ВыплатаДолжнику and Иждивенец and an
 * ИмуществоГражданина record. Every property is a direct get and set over a private field, so a
 * new object starts with all twelve null and then holds whatever references were last assigned. No
 * member links the sections; for example, payments listed here do not change the receipts array.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураРИ
    {
        /// <summary>
        /// Arrays are stored by reference and may be null or empty. Code that iterates
        /// Выплаты_должнику or Иждивенцы should handle both cases.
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
        private Data.CS.ManagerProcedure.Report.Models.СведенияОПродажеИмущества propertySale;
        /// <summary>
        /// ИмуществоГражданина is set independently of Конкурсная_Масса, and nothing here keeps the
        /// two in step.
        /// </summary>
        private Data.CS.ManagerProcedure.Report.Models.ИмуществоГражданина citizenProperty;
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
        public Data.CS.ManagerProcedure.Report.Models.ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км
    {
        get => excludedObjects;
        set => excludedObjects = value;
    }
}
}
