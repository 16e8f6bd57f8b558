// The classes of the FNS report file (Файл, its document and the shared person types) that the
// converter fills; the Russian names are the XML names.
namespace GARTARO.FnsReportPreviewPersonal {
    using System.Xml.Serialization;

    [XmlRoot(Namespace = "", IsNullable = false)]
    [XmlType(AnonymousType = true)]
    public partial class Файл {
        [XmlElement] public ФайлДокумент Документ { get; set; }
        [XmlAttribute] public string ИдФайл { get; set; }
        [XmlAttribute] public string ВерсПрог { get; set; }
        [XmlAttribute] public ФайлВерсФорм ВерсФорм { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокумент {
        [XmlElement] public ФайлДокументОтчетАУ ОтчетАУ { get; set; }
        [XmlAttribute] public string ДатаДок { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУ {
        [XmlElement] public ФайлДокументОтчетАУСведАУ СведАУ { get; set; }
        [XmlElement] public ФайлДокументОтчетАУСвДолж СвДолж { get; set; }
        [XmlElement] public ФайлДокументОтчетАУСвДелБанкр СвДелБанкр { get; set; }
        [XmlElement("ИнфЖалоб")] public ФайлДокументОтчетАУИнфЖалоб[] ИнфЖалоб { get; set; }
        [XmlElement("ПривСпец")] public ФайлДокументОтчетАУПривСпец[] ПривСпец { get; set; }
        [XmlElement("СвИнвИмущ")] public ФайлДокументОтчетАУСвИнвИмущ[] СвИнвИмущ { get; set; }
        [XmlElement("СвХодРеал")] public ФайлДокументОтчетАУСвХодРеал[] СвХодРеал { get; set; }
        [XmlElement("СвРазмДенСр")] public ФайлДокументОтчетАУСвРазмДенСр[] СвРазмДенСр { get; set; }
        [XmlElement] public ФайлДокументОтчетАУСвРаботник СвРаботник { get; set; }
        [XmlElement("СвТретЛиц")] public ФайлДокументОтчетАУСвТретЛиц[] СвТретЛиц { get; set; }
        [XmlElement("СвВзысЗадол")] public ФайлДокументОтчетАУСвВзысЗадол[] СвВзысЗадол { get; set; }
        [XmlElement("МерОбСохр")] public ФайлДокументОтчетАУМерОбСохр[] МерОбСохр { get; set; }
        [XmlElement] public ФайлДокументОтчетАУФормРеестр ФормРеестр { get; set; }
        [XmlElement("СвРазмТреб")] public ФайлДокументОтчетАУСвРазмТреб[] СвРазмТреб { get; set; }
        [XmlElement("СвРасход")] public ФайлДокументОтчетАУСвРасход[] СвРасход { get; set; }
        [XmlElement("СвСуммОбяз")] public ФайлДокументОтчетАУСвСуммОбяз[] СвСуммОбяз { get; set; }
        [XmlAttribute] public ФайлДокументОтчетАУТипОтчет ТипОтчет { get; set; }
        [XmlAttribute] public ФайлДокументОтчетАУТипПроц ТипПроц { get; set; }
        [XmlAttribute] public string ДатаОткрПр { get; set; }
        [XmlAttribute] public string ДатаРазм { get; set; }
        [XmlAttribute] public string ДатаПродПр { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУСведАУ {
        [XmlElement] public ФИОТип ФИО { get; set; }
        [XmlElement] public ФайлДокументОтчетАУСведАУСвСРО СвСРО { get; set; }
        [XmlElement("ДогСтрОтвАУ")] public ФайлДокументОтчетАУСведАУДогСтрОтвАУ[] ДогСтрОтвАУ { get; set; }
        [XmlAttribute] public string ИННФЛ { get; set; }
        [XmlAttribute] public string АдресАУ { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУСведАУСвСРО {
        [XmlAttribute] public string НаимОрг { get; set; }
        [XmlAttribute] public string ИННЮЛ { get; set; }
        [XmlAttribute] public string РегНом { get; set; }
        [XmlAttribute] public string АдресЮрд { get; set; }
        [XmlAttribute] public string АдресФакт { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУСведАУДогСтрОтвАУ {
        [XmlAttribute] public ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог ТипДог { get; set; }
        [XmlAttribute] public string НаимОрг { get; set; }
        [XmlAttribute] public string ИННЮЛ { get; set; }
        [XmlAttribute] public string НомДог { get; set; }
        [XmlAttribute] public string ДатаДог { get; set; }
        [XmlAttribute] public string ДатаНач { get; set; }
        [XmlAttribute] public string ДатаОкон { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУСвДолжСвДолжЮЛ {
        [XmlElement("СвСчетКарт")] public СчетКартТип[] СвСчетКарт { get; set; }
        [XmlAttribute] public string НаимОрг { get; set; }
        [XmlAttribute] public string ИННЮЛ { get; set; }
        [XmlAttribute] public string АдресЮрд { get; set; }
        [XmlAttribute] public string ОКВЭД { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public partial class ФайлДокументОтчетАУФормРеестр {
        [XmlElement("СвРеесДержФЛ", typeof(СвФЛТип))]
        [XmlElement("СвРеесДержЮЛ", typeof(СвЮЛТип))]
        public object Item { get; set; }
        [XmlAttribute] public string НомГазет { get; set; }
        [XmlAttribute] public string НомОбъяв { get; set; }
        [XmlAttribute] public string ДатаОбъяв { get; set; }
        [XmlAttribute] public string НомПублЕФРСБ { get; set; }
        [XmlAttribute] public string ДатаОбЕФРСБ { get; set; }
        [XmlAttribute] public string ДатаЗакр { get; set; }
        [XmlAttribute] public string ВсегоЗаяв { get; set; }
        [XmlAttribute] public decimal ВсегоЗаявСум { get; set; }
        [XmlAttribute] public string ЗаявВозр { get; set; }
        [XmlAttribute] public string РешОтказ { get; set; }
        [XmlAttribute] public string ПринРешВкл { get; set; }
        [XmlAttribute] public decimal КолКред { get; set; }
        [XmlAttribute] public decimal ОбщСумм { get; set; }
        [XmlAttribute] public string АдрРеесДерж { get; set; }
        [XmlAttribute] public string НомДог { get; set; }
        [XmlAttribute] public string ДатаДог { get; set; }
    }

    public partial class ФИОТип {
        public ФИОТип() {
        }

        public ФИОТип(string фамилия, string имя, string отчество) {
            Фамилия = фамилия;
            Имя = имя;
            Отчество = отчество;
        }

        [XmlAttribute] public string Фамилия { get; set; }
        [XmlAttribute] public string Имя { get; set; }
        [XmlAttribute] public string Отчество { get; set; }
    }

    public partial class СвФЛТип {
        [XmlElement] public ФИОТип ФИО { get; set; }
        [XmlAttribute] public string ИННФЛ { get; set; }
    }

    public partial class СвФЛНТип {
        [XmlElement] public ФИОТип ФИО { get; set; }
        [XmlAttribute] public string ИННФЛ { get; set; }
    }

    public partial class СвЮЛТип {
        [XmlAttribute] public string НаимОрг { get; set; }
        [XmlAttribute] public string ИННЮЛ { get; set; }
    }

    public partial class СвЮЛНТип {
        [XmlAttribute] public string НаимОрг { get; set; }
        [XmlAttribute] public string ИННЮЛ { get; set; }
    }

    public partial class СчетКартТип {
        [XmlAttribute] public string НомСчет { get; set; }
        [XmlAttribute] public string НаимБанк { get; set; }
        [XmlAttribute] public string ДатаОткрСч { get; set; }
        [XmlAttribute] public string ДатаЗакрСч { get; set; }
    }

    [XmlType(AnonymousType = true)]
    public enum ФайлВерсФорм {
        [XmlEnum("5.01")]
        Item501,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУТипОтчет {
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУТипПроц {
        [XmlEnum("1")]
        Item1,
        [XmlEnum("2")]
        Item2,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУМерОбСохрТипМер {
        [XmlEnum("7")]
        Item7,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвИнвИмущВидИмущ {
        [XmlEnum("1")]
        Item1,
        [XmlEnum("3")]
        Item3,
        [XmlEnum("4")]
        Item4,
        [XmlEnum("5")]
        Item5,
        [XmlEnum("6")]
        Item6,
        [XmlEnum("7")]
        Item7,
        [XmlEnum("8")]
        Item8,
        [XmlEnum("9")]
        Item9,
        [XmlEnum("10")]
        Item10,
        [XmlEnum("11")]
        Item11,
        [XmlEnum("12")]
        Item12,
        [XmlEnum("13")]
        Item13,
        [XmlEnum("15")]
        Item15,
        [XmlEnum("16")]
        Item16,
        [XmlEnum("17")]
        Item17,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвИнвИмущПрЗалог {
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвИнвИмущТипИмущ {
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвРаботникСвРаботГруппа {
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвРазмТребОчерУпл {
        [XmlEnum("1")]
        Item1,
        [XmlEnum("2")]
        Item2,
        [XmlEnum("3")]
        Item3,
        [XmlEnum("5")]
        Item5,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвРазмТребПрЗалог {
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвРазмТребТипПлат {
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
        [XmlEnum("2")]
        Item2,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвСуммОбязПроцОбст {
        [XmlEnum("1")]
        Item1,
        [XmlEnum("2")]
        Item2,
        [XmlEnum("3")]
        Item3,
        [XmlEnum("4")]
        Item4,
        [XmlEnum("5")]
        Item5,
        [XmlEnum("6")]
        Item6,
        [XmlEnum("7")]
        Item7,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСведАУДогСтрОтвАУТипДог {
        [XmlEnum("1")]
        Item1,
        [XmlEnum("3")]
        Item3,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвОписИмущВидИмущ {
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвОписИмущПрЗалог {
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвСуммОбязОчерУпл {
        [XmlEnum("1")]
        Item1,
    }
    [XmlType(AnonymousType = true)]
    public enum ФайлДокументОтчетАУСвВзысЗадолРезРасИскЗв {
        [XmlEnum("1")]
        Item1,
    }
}
