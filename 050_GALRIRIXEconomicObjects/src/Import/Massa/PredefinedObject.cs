/*
 * Parser set for Massa items of the object kind. A singleton created on first use lists eighteen
 * parser types. Most of them are nested here and write one IMassaObject property from one column.
 * The shared number, name and note parsers come from this namespace, not from the account
 * transaction ones. Ids are single characters unique within this list.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Smart;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class PredefinedObject : PredefinedMassa
    {
        /// <summary>
        /// Built on the first read of Instance; GetPredefined returns this same object.
        /// </summary>
        static PredefinedObject instance = null;
        public static new PredefinedObject Instance
        {
            get
            {
                if (instance == null) instance = new PredefinedObject();
                return instance;
            }
        }

        /// <summary>
        /// A new array is built on each read. NumberFormat, NameFormat and NoteFormat resolve to
        /// the Massa classes of the same namespace.
        /// </summary>
        protected override Type[] TypesUsualParsers
        {
            get
            {
                return new Type[] {
                    typeof(NumberFormat),
                    typeof(NameFormat),
                    typeof(InventoryNumberFormat),
                    typeof(MadeYearFormat),
                    typeof(QuantityFormat),
                    typeof(QuantityUnitFormat),
                    typeof(PriceBalanceFormat),
                    typeof(PricePermanentFormat),
                    typeof(PriceEstimationFormat),
                    typeof(WriteOffDateFormat),
                    typeof(WriteOffReasonFormat),
                    typeof(PriceSoldFormat),
                    typeof(SoldContractNumberFormat),
                    typeof(SoldDateFormat),
                    typeof(NoteFormat),
                    typeof(InBalanceFormat),
                    typeof(InAvailableFormat),
                    typeof(GroupNameFormat)
                };
            }
        }


        public class InventoryNumberFormat : TextParser
        {
            /// <summary>
            /// Plain text, stored unchanged in InventoryNumber.
            /// </summary>
            public InventoryNumberFormat() : base('i', "Инвертарный номер", OutType.MassaObject) { }
            protected override void ApplyValue(string txt, IEconomicItem em) { ((IMassaObject)em).InventoryNumber = txt; }
        }

        public class MadeYearFormat : IntParser
        {
            /// <summary>
            /// Parsed as an integer, so a year cell must hold a whole number.
            /// </summary>
            public MadeYearFormat() : base('o', "Год выпуска", OutType.MassaObject) { }
            protected override void ApplyValue(int value, IEconomicItem em) { ((IMassaObject)em).MadeYear = value; }
        }

        public class QuantityFormat : DoubleParser
        {
            /// <summary>
            /// Parsed as a double, which allows fractional quantities; the unit comes from a
            /// separate column with id 'a'.
            /// </summary>
            public QuantityFormat() : base('c', "Количество", OutType.MassaObject) { }
            protected override void ApplyValue(double value, IEconomicItem em) { ((IMassaObject)em).Quantity = value; }
        }

        public class QuantityUnitFormat : TextParser
        {
            public QuantityUnitFormat() : base('a', "Единица измерения", OutType.MassaObject) { }
            protected override void ApplyValue(string txt, IEconomicItem em) { ((IMassaObject)em).QuantityUnit = txt; }
        }

        public class PriceBalanceFormat : DoubleParser
        {
            /// <summary>
            /// Tagged OutType.Massa rather than MassaObject, yet it still casts the item to
            /// IMassaObject.
            /// </summary>
            public PriceBalanceFormat() : base('s', "Первоначальная стоимость", OutType.Massa) { }
            protected override void ApplyValue(double value, IEconomicItem em) { ((IMassaObject)em).PriceBalance = value; }
        }

        public class PricePermanentFormat : DoubleParser
        {
            public PricePermanentFormat() : base('d', "Остаточная стоимость", OutType.MassaObject) { }
            protected override void ApplyValue(double value, IEconomicItem em) { ((IMassaObject)em).PricePermanent = value; }
        }

        public class PriceEstimationFormat : DoubleParser
        {
            public PriceEstimationFormat() : base('f', "Рыночная стоимость", OutType.MassaObject) { }
            protected override void ApplyValue(double value, IEconomicItem em) { ((IMassaObject)em).PriceEstimation = value; }
        }

        public class WriteOffDateFormat : DateParser
        {
            /// <summary>
            /// Date parser for WriteOffDate; the reason text has its own column with id 'h'.
            /// </summary>
            public WriteOffDateFormat() : base('g', "Дата списания", OutType.MassaObject) { }
            protected override void ApplyValue(DateTime value, IEconomicItem em) { ((IMassaObject)em).WriteOffDate = value; }
        }

        public class WriteOffReasonFormat : TextParser
        {
            public WriteOffReasonFormat() : base('h', "Основание списания", OutType.MassaObject) { }
            protected override void ApplyValue(string txt, IEconomicItem em) { ((IMassaObject)em).WriteOffReason = txt; }
        }

        public class PriceSoldFormat : DoubleParser
        {
            /// <summary>
            /// Sale price, contract number and sale date each come from their own column, with ids
            /// 'j', 'k' and 'l'.
            /// </summary>
            public PriceSoldFormat() : base('j', "Цена продажи", OutType.MassaObject) { }
            protected override void ApplyValue(double value, IEconomicItem em) { ((IMassaObject)em).PriceSold = value; }
        }

        public class SoldContractNumberFormat : TextParser
        {
            public SoldContractNumberFormat() : base('k', "Номер договора продажи", OutType.MassaObject) { }
            protected override void ApplyValue(string txt, IEconomicItem em) { ((IMassaObject)em).SoldContractNumber = txt; }
        }

        public class SoldDateFormat : DateParser
        {
            public SoldDateFormat() : base('l', "Дата договора продажи", OutType.MassaObject) { }
            protected override void ApplyValue(DateTime value, IEconomicItem em) { ((IMassaObject)em).SoldDate = value; }
        }

        public class InBalanceFormat : TextParser
        {
            public InBalanceFormat() : base('b', "На балансе", OutType.MassaObject) { }
            /// <summary>
            /// The flag is reset to false first and set to true only when the lowercased text is
            /// exactly "да". For example, "Да" gives true, while " да", "нет" or an empty cell give
            /// false.
            /// </summary>
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).IsAtBalance = false;
                if (txt.ToLower() == "да") ((IMassaObject)em).IsAtBalance = true;
            }
        }
        public class InAvailableFormat : TextParser
        {
            public InAvailableFormat() : base('y', "В наличии", OutType.MassaObject) { }
            /// <summary>
            /// Same rule as InBalanceFormat, applied to IsAvailable.
            /// </summary>
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).IsAvailable = false;
                if (txt.ToLower() == "да") ((IMassaObject)em).IsAvailable = true;
            }
        }


        public class GroupNameFormat : TextParser
        {
            /// <summary>
            /// Its title "Группа" is what PreviewRow looks for to also match the text against the
            /// group list. Tagged OutType.Massa, and it writes through IObject to IGroupName.
            /// </summary>
            public GroupNameFormat() : base('p', "Группа", OutType.Massa) { }
            protected override void ApplyValue(string txt, IEconomicItem em) { ((IGroupName)(IObject)em).GroupName = txt; }
        }
    }
}
