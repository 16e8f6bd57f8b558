// Stand-in for 1C:Enterprise 7.7 (see Application.cs): the infobase's data, read from 1Cv7.xml:
//   <infobase calculatedTo="2024-03-31">              date up to which the totals are calculated
//     <enum name="ГруппыОС"><value id="Здания" present="Здания"/>…</enum>
//     <catalog name="ОсновныеСредства">
//       <attr name="Группа" type="Перечисление.ГруппыОС"/>   types: s (default), n, d,
//       …                                                   Справочник.X, Перечисление.X
//       <item code="001" description="Склад" group="0" parent="">
//         <v name="Группа">Здания</v>                       references by code, enums by id;
//         <v name="Курс" date="2024-01-01">90</v>           a dated value makes the attribute periodic
//       </item>
//     </catalog>
//     <account code="10" description="Материалы" currency="0" amount="1"/>
//     <entry date="2024-01-10" debit="01" debitSubconto="ОсновныеСредства:001" credit="60"
//            creditSubconto="Контрагенты:005" sum="500000" amount="0" currency="" currencySum="0"/>
//   </infobase>
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace V1CEnterprise
{
    internal class InfoBase
    {
        public const string FileName = "1Cv7.xml";
        /// <summary>The empty date of 1C as the OLE server hands it over (OLE date 0).</summary>
        public static readonly DateTime EmptyDate = new DateTime(1899, 12, 30);

        public DateTime CalculatedTo;
        public readonly Dictionary<string, CatalogData> Catalogs = new Dictionary<string, CatalogData>();
        public readonly Dictionary<string, EnumData> Enums = new Dictionary<string, EnumData>();
        public readonly Dictionary<string, AccountData> Accounts = new Dictionary<string, AccountData>();
        public readonly List<EntryData> Entries = new List<EntryData>();

        public CatalogData Catalog(string name)
        {
            CatalogData c;
            if (!Catalogs.TryGetValue(name, out c)) throw new COMException("Справочник не найден: " + name);
            return c;
        }

        public EnumData Enum(string name)
        {
            EnumData e;
            if (!Enums.TryGetValue(name, out e)) throw new COMException("Перечисление не найдено: " + name);
            return e;
        }

        internal static DateTime Date(string s)
        {
            return string.IsNullOrEmpty(s) ? EmptyDate : DateTime.Parse(s, CultureInfo.InvariantCulture);
        }

        internal static double Number(string s)
        {
            return string.IsNullOrEmpty(s) ? 0d : double.Parse(s, CultureInfo.InvariantCulture);
        }

        private static string Attr(XElement e, string name)
        {
            XAttribute a = e.Attribute(name);
            return a == null ? "" : a.Value;
        }

        public static InfoBase Load(string path)
        {
            XElement root = XDocument.Load(path).Root;
            InfoBase b = new InfoBase();
            b.CalculatedTo = Date(Attr(root, "calculatedTo"));
            foreach (XElement e in root.Elements("enum"))
            {
                EnumData data = new EnumData { Name = Attr(e, "name") };
                foreach (XElement v in e.Elements("value"))
                    data.Values.Add(new EnumValueData { Owner = data, Number = data.Values.Count + 1, Id = Attr(v, "id"), Present = Attr(v, "present"), Description = Attr(v, "description") });
                b.Enums[data.Name] = data;
            }
            foreach (XElement c in root.Elements("catalog"))
            {
                CatalogData data = new CatalogData { Base = b, Name = Attr(c, "name") };
                foreach (XElement a in c.Elements("attr"))
                    data.AttributeTypes[Attr(a, "name")] = Attr(a, "type") == "" ? "s" : Attr(a, "type");
                foreach (XElement i in c.Elements("item"))
                {
                    ItemData item = new ItemData { Code = Attr(i, "code"), Description = Attr(i, "description"), IsGroup = Attr(i, "group") == "1", ParentCode = Attr(i, "parent") };
                    foreach (XElement v in i.Elements("v"))
                        item.Values.Add(new AttributeValue { Name = Attr(v, "name"), Date = Attr(v, "date") == "" ? (DateTime?)null : Date(Attr(v, "date")), Text = v.Value });
                    data.Items.Add(item);
                }
                b.Catalogs[data.Name] = data;
            }
            foreach (XElement a in root.Elements("account"))
                b.Accounts[Attr(a, "code")] = new AccountData { Code = Attr(a, "code"), Description = Attr(a, "description"), IsCurrency = Attr(a, "currency") == "1", IsAmount = Attr(a, "amount") == "1" };
            foreach (XElement e in root.Elements("entry"))
                b.Entries.Add(new EntryData
                {
                    Date = Date(Attr(e, "date")), Debit = Attr(e, "debit"), Credit = Attr(e, "credit"),
                    DebitSubconto = Attr(e, "debitSubconto"), CreditSubconto = Attr(e, "creditSubconto"),
                    Sum = Number(Attr(e, "sum")), Amount = Number(Attr(e, "amount")),
                    Currency = Attr(e, "currency"), CurrencySum = Number(Attr(e, "currencySum")),
                    Description = Attr(e, "description")
                });
            return b;
        }

        /// <summary>Turns an attribute's text into the value 1C hands over for its type.</summary>
        public object Value(string type, string text)
        {
            switch (type)
            {
                case "s": return text ?? "";
                case "n": return Number(text);
                case "d": return Date(text);
            }
            if (type.StartsWith("Справочник.", StringComparison.Ordinal))
            {
                CatalogData c = Catalog(type.Substring("Справочник.".Length));
                return new Reference(c, string.IsNullOrEmpty(text) ? null : c.Items.FirstOrDefault(i => i.Code == text));
            }
            if (type.StartsWith("Перечисление.", StringComparison.Ordinal))
            {
                EnumData e = Enum(type.Substring("Перечисление.".Length));
                return new EnumValue(e, string.IsNullOrEmpty(text) ? null : e.Values.FirstOrDefault(v => v.Id == text));
            }
            throw new COMException("Неизвестный тип реквизита: " + type);
        }
    }

    internal class EnumData
    {
        public string Name;
        public readonly List<EnumValueData> Values = new List<EnumValueData>();
    }

    internal class EnumValueData
    {
        public EnumData Owner;
        public int Number;
        public string Id, Present, Description;
    }

    internal class CatalogData
    {
        public InfoBase Base;
        public string Name;
        public readonly Dictionary<string, string> AttributeTypes = new Dictionary<string, string>();
        public readonly List<ItemData> Items = new List<ItemData>();
    }

    internal class ItemData
    {
        public string Code, Description, ParentCode;
        public bool IsGroup;
        public readonly List<AttributeValue> Values = new List<AttributeValue>();
    }

    internal class AttributeValue
    {
        public string Name, Text;
        public DateTime? Date;
    }

    internal class AccountData
    {
        public string Code, Description;
        public bool IsCurrency, IsAmount;
    }

    internal class EntryData
    {
        public DateTime Date;
        public string Debit, Credit, DebitSubconto, CreditSubconto, Currency, Description;
        public double Sum, Amount, CurrencySum;
    }
}
