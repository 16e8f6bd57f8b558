/*
 * Parser table for Massa objects, kept as a lazily created singleton. Each parser type it lists is
 * tied to a one-letter id and writes one property of an IMassaObject, IMassa or IGroupName item.
 * TextParser, DateParser, IntParser and DoubleParser convert the cell text and pass the typed
 * value to ApplyValue. NumberFormat, NameFormat and NoteFormat come from the enclosing namespace;
 * the rest are nested here, including two yes/no parsers that turn text into booleans.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class PredefinedObject:PredefinedMassa
    {
        #region Instance
        static PredefinedObject _Instance;
        public static PredefinedObject Instance
        {
            get
            {
                // Created on first read and reused afterwards. PredefinedMassa.GetPredefined
                // returns this instance for object-type Massa and for any type it does not
                // recognize.
                _Instance = _Instance == null ? new PredefinedObject() : _Instance;
                return _Instance;
            }
        }
        #endregion

        #region ParsersAccess
        protected override Type[] TypesUsualParsers
        {
            get
            {
                // Eighteen types are listed. Their ids (z, x, i, o, c, a, s, d, f, g, h, j, k, l,
                // n, b, y, p) all differ from one another and from 'G', because lookups go by id.
                return new Type[] { 
                typeof(NumberFormat),
                typeof(NameFormat),
                typeof(InventoryNumberFormat),
                typeof(MadeYearFormat),
                typeof(QuantityFormat),
                typeof(QuantityUnitFormat),
                typeof(PriceBalanceFormat),//Первоначальная стоимость
                typeof(PricePermanentFormat),//Остаточная стоимость
                typeof(PriceEstimationFormat),//Рыночная стоимость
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

        #endregion
        #region formats


        //Первоначальная стоимость
        public  class PriceBalanceFormat : DoubleParser
        {
            /// <summary>
            /// Id 's'. Its output type is Massa rather than MassaObject, but the value is still
            /// written to PriceBalance through an IMassaObject cast.
            /// </summary>
            public PriceBalanceFormat() : base('s', "Первоначальная стоимость", "Massa") { }

            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceBalance = value;
            }
        }
        //Остаточная стоимость
        public class PricePermanentFormat : DoubleParser
        {
            /// <summary>
            /// Id 'd'. DoubleParser supplies the number, which is stored in PricePermanent.
            /// </summary>
            public PricePermanentFormat() : base('d', "Остаточная стоимость", "MassaObject") { }

            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PricePermanent = value;
            }
        }
        //Рыночная стоимость
        public class PriceEstimationFormat : DoubleParser
        {
            /// <summary>
            /// Id 'f'. DoubleParser supplies the number, which is stored in PriceEstimation.
            /// </summary>
            public PriceEstimationFormat() : base('f', "Рыночная стоимость", "MassaObject") { }

            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceEstimation = value;
            }
        }

        //Дата списания
        public  class WriteOffDateFormat : DateParser
        {
            /// <summary>
            /// Id 'g'. DateParser supplies the date, which is stored in WriteOffDate.
            /// </summary>
            public WriteOffDateFormat() : base('g', "Дата списания","MassaObject") { }

            protected override void ApplyValue(DateTime value, IEconomicItem em)
            {
                ((IMassaObject)em).WriteOffDate = value;
            }
        }
        //Основание списания
        public  class WriteOffReasonFormat : TextParser
        {
            /// <summary>
            /// Id 'h'. The text is stored unchanged in WriteOffReason.
            /// </summary>
            public WriteOffReasonFormat() : base('h', "Основание списания", "MassaObject") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).WriteOffReason = txt;
            }
        }
        //Цена продажи
        public  class PriceSoldFormat : DoubleParser
        {
            /// <summary>
            /// Id 'j'. DoubleParser supplies the number, which is stored in PriceSold.
            /// </summary>
            public PriceSoldFormat() : base('j', "Цена продажи","MassaObject") { }

            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceSold = value;
            }
        }
        //Номер договора продажи
        public  class SoldContractNumberFormat : TextParser
        {
            /// <summary>
            /// Id 'k'. The text is stored unchanged in SoldContractNumber.
            /// </summary>
            public SoldContractNumberFormat() : base('k', "Номер договора продажи", "MassaObject") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).SoldContractNumber = txt;
            }
        }
        //Дата договора продажи
        public  class SoldDateFormat : DateParser
        {
            /// <summary>
            /// Id 'l'. DateParser supplies the date, which is stored in SoldDate.
            /// </summary>
            public SoldDateFormat() : base('l', "Дата договора продажи", "MassaObject") { }

            protected override void ApplyValue(DateTime value, IEconomicItem em)
            {
                ((IMassaObject)em).SoldDate = value;
            }
        }
        #endregion

        //На балансе
        public  class InBalanceFormat : TextParser
        {
            /// <summary>
            /// Id 'b'. Turns the cell text into the IsAtBalance flag.
            /// </summary>
            public InBalanceFormat() : base('b', "На балансе", "MassaObject") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).IsAtBalance = false;
                // IsAtBalance is reset to false first, so only this cell decides it. Lower-casing
                // lets "ДА" count as true, while an empty cell or any other word leaves false.
                if (txt.ToLower() == "да")
                {
                    ((IMassaObject)em).IsAtBalance = true;
                }
            }
        }
        //В наличии
        public  class InAvailableFormat : TextParser
        {
            /// <summary>
            /// Id 'y'. Turns the cell text into the IsAvailable flag.
            /// </summary>
            public InAvailableFormat() : base('y', "В наличии", "MassaObject") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).IsAvailable = false;
                // IsAvailable is reset to false first. Only text equal to "да" after lower-casing
                // sets it to true.
                if (txt.ToLower() == "да")
                {
                    ((IMassaObject)em).IsAvailable = true;
                }
            }
        }
        //Группа
        public  class GroupNameFormat : TextParser
        {
            /// <summary>
            /// Id 'p'. The item is cast to IGroupName rather than IMassaObject, so this works for
            /// any item type with a GroupName.
            /// </summary>
            public GroupNameFormat() : base('p', "Группа", "Massa") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IGroupName)em).GroupName = txt;
            }
        }
        public  class MadeYearFormat : IntParser
        {
            /// <summary>
            /// Id 'o'. IntParser supplies the year as an int, which is stored in MadeYear.
            /// </summary>
            public MadeYearFormat() : base('o', "Год выпуска", "MassaObject") { }

            protected override void ApplyValue(int value, IEconomicItem em)
            {
                ((IMassaObject)em).MadeYear = value;
            }
        }
        public  class QuantityFormat : DoubleParser
        {
            /// <summary>
            /// Id 'c'. The quantity is a double, so fractional amounts are kept.
            /// </summary>
            public QuantityFormat() : base('c', "Количество", "MassaObject") { }

            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).Quantity = value;
            }
        }
        public  class QuantityUnitFormat : TextParser
        {
            /// <summary>
            /// Id 'a'. The unit text is stored unchanged in QuantityUnit.
            /// </summary>
            public QuantityUnitFormat() : base('a', "Единица измерения", "MassaObject") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).QuantityUnit = txt;
            }
        }
        public  class InventoryNumberFormat : TextParser
        {
            /// <summary>
            /// Id 'i'. The inventory number is stored as text, so leading zeros and letters
            /// survive.
            /// </summary>
            public InventoryNumberFormat() : base('i', "Инвертарный номер", "MassaObject") { }

            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).InventoryNumber = txt;
            }
        }    
    }
}
