/*
 * Holds nine string properties with Cyrillic names and no JSON attributes, so Json.NET would use
 * each property name itself as the key. No values are parsed or checked here.
 */
namespace OBVEVO.Domain.Procedures
{
    public class AppealItem
    {
        public string СведенияОЗаявителе { get; set; }
        public string СодержаниеЖалобы { get; set; }
        public string Статья { get; set; }
        public string СведенияОРассмотрении { get; set; }
        public string ДатаРассмотрения { get; set; }
        public string НомерДокументаПоИтогам { get; set; }
        public string ПриятоеРешение  { get; set; }
        public string СведенияОПересмотре { get; set; }
        public string ДатаПоступленияЖалобы { get; set; }
    }
}
