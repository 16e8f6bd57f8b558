/*
 * Forms the root object of the arbitration-manager report data, read and written by XmlSerializer
 * under the root element name and namespace set in its attribute. Each public read/write property
 * maps to a child element named after the property, because none carries an element attribute. The
 * private fields are not serialized on their own. Nested model types, arrays, strings and flags
 * are combined here without validation or cross-checks, so any reference may be null after loading
 * an incomplete document.
 */
using System;
using GARTARO.ReportPreviewPersonal.Report.Models;

namespace GARTARO.ReportPreviewPersonal.Report
{
    /// <summary>
    /// [Serializable] serves runtime serializers; XmlSerializer ignores it and instead needs the
    /// public parameterless constructor the class gets by default. The XmlRoot attribute below
    /// fixes the root element name and namespace, and a document whose root differs in either does
    /// not deserialize into this type.
    /// </summary>
    [Serializable]
    [System.Xml.Serialization.XmlRootAttribute("Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре",  Namespace="http://tempuri.org/report-scheme.xsd")]
    public class Информация_для_отчета_АУ
    {
        /// <summary>
        /// Схема, like every other string here, is stored as given; an element missing from the XML
        /// leaves it null.
        /// </summary>
        private string схема;
        
        private string дата_отчета;

        private string тип_процедуры;

        private Управляющий арбитражный_управляющий;

        private Должник должник;

        private СудебноеДело судебное_дело;

        private Информация_о_привлеченных_специалистах привлеченные_специалисты;

        /// <summary>
        /// Arrays serialize as a wrapper element named after the property, with one child per item
        /// named after the item type, e.g. Жалоба. An absent wrapper leaves the array null.
        /// </summary>
        private Жалоба[] жалобы_на_действия_АУ;

        private Мера[] информация_о_мерах;

        private Реестродержатель реестродержатель;

        private Собрания собрания;

        private string иная_информация;

        private ФормированиеРеестра формирование_реестра;

        private СведенияОРеестреТребованийКредиторов сведения_о_требованиях_кредиторов;

        private СведенияОТекущихТребованияхКредиторов сведения_о_текущих_требованиях;

        private ОтчетПоМероприятию[] отчет_по_мероприятиям;

        private РасходыНаПроцедуру расходы_на_процедуру;

        private Сведения_о_процедуре сведения_о_процедуре;

        /// <summary>
        /// A bool element absent from the XML leaves this false; a present value has to be written
        /// as true/false or 1/0 for XmlSerializer to read it.
        /// </summary>
        private bool расширенная_форма;

        /// <summary>
        /// Free text; nothing here applies it to the amounts held elsewhere in the report.
        /// </summary>
        private string суммы_указаны_в;

        private Корреспонденция корреспонденция;

        private ПриложенныйДокумент[] приложения_к_отчету;

        /// <summary>
        /// Backs Исполняющий_обязанности; the XML element takes the property's name, not this
        /// field's.
        /// </summary>
        private bool isExecutional;
        
        public string Схема
        {
            get { return this.схема; }
            set { this.схема = value; }
        }

        public string Дата_отчета
        {
            get { return this.дата_отчета; }
            set { this.дата_отчета = value; }
        }

        public string Тип_процедуры
        {
            get { return this.тип_процедуры; }
            set { this.тип_процедуры = value; }
        }

        public Управляющий Арбитражный_управляющий
        {
            get { return this.арбитражный_управляющий; }
            set { this.арбитражный_управляющий = value; }
        }

        public Должник Должник
        {
            get { return this.должник; }
            set { this.должник = value; }
        }

        public СудебноеДело Судебное_дело
        {
            get{ return this.судебное_дело; }
            set { this.судебное_дело = value; }
        }

        public Информация_о_привлеченных_специалистах Привлеченные_специалисты
        {
            get { return this.привлеченные_специалисты; }
            set { this.привлеченные_специалисты = value; }
        }

        public Жалоба[] Жалобы_На_Действия_АУ
        {
            get { return this.жалобы_на_действия_АУ; }
            set { this.жалобы_на_действия_АУ = value; }
        }

        public Мера[] Информация_о_мерах
        {
            get { return this.информация_о_мерах; }
            set { this.информация_о_мерах = value; }
        }

        public Реестродержатель Реестродержатель
        {
            get { return this.реестродержатель; }
            set { this.реестродержатель = value; }
        }

        public Собрания Собрания
        {
            get { return this.собрания; }
            set { this.собрания = value; }
        }

        public string Иная_информация
        {
            get { return this.иная_информация; }
            set { this.иная_информация = value; }
        }

        public ФормированиеРеестра Формирование_реестра
        {
            get { return this.формирование_реестра; }
            set { this.формирование_реестра = value; }
        }

        public СведенияОРеестреТребованийКредиторов Сведения_о_требованиях_кредиторов
        {
            get { return this.сведения_о_требованиях_кредиторов; }
            set { this.сведения_о_требованиях_кредиторов = value; }
        }

        public СведенияОТекущихТребованияхКредиторов Сведения_о_текущих_требованиях
        {
            get { return this.сведения_о_текущих_требованиях; }
            set { this.сведения_о_текущих_требованиях = value; }
        }

        public ОтчетПоМероприятию[] Отчет_по_мероприятиям
        {
            get { return this.отчет_по_мероприятиям; }
            set { this.отчет_по_мероприятиям = value; }
        }

        public РасходыНаПроцедуру Расходы_на_процедуру
        {
            get { return this.расходы_на_процедуру; }
            set { this.расходы_на_процедуру = value; }
        }

        public Сведения_о_процедуре Сведения_о_процедуре
        {
            get { return this.сведения_о_процедуре; }
            set { this.сведения_о_процедуре = value; }
        }

        public bool Расширенная_форма
        {
            get { return this.расширенная_форма; }
            set { this.расширенная_форма = value; }
        }

        public string Суммы_указаны_в
        {
            get { return this.суммы_указаны_в; }
            set { this.суммы_указаны_в = value; }
        }

        public Корреспонденция Корреспонденция
        {
            get { return this.корреспонденция; }
            set { this.корреспонденция = value; }
        }

        /// <summary>
        /// Follows the same array rule: the wrapper element is Приложения_к_отчету and each item
        /// element is named after ПриложенныйДокумент.
        /// </summary>
        public ПриложенныйДокумент[] Приложения_к_отчету
        {
            get { return this.приложения_к_отчету; }
            set { this.приложения_к_отчету = value; }
        }

        public bool Исполняющий_обязанности
        {
            get { return this.isExecutional; }
            set { this.isExecutional = value; }
        }
    }
}
