/*
 * Plain data holder for one complaint record; all eight fields, the date included, are strings, so
 * no format is checked here.
 */
namespace OBVEVO.Model.Procedures
{
    public class AppealItem
    {
        public string СведенияОЗаявителе { get; set; }

        public string СодержаниеЖалобы { get; set; }

        public string Статья { get; set; }

        public string СведенияОРассмотрении { get; set; }

        public string ДатаРассмотрения { get; set; }

        public string НомерДокументаПоИтогам { get; set; }

        public string ПриятоеРешение { get; set; }

        public string СведенияОПересмотре { get; set; }
    }
}
