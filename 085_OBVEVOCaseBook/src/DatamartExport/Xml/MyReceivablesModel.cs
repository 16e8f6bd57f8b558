/*
 * Models a receivable for the XML export together with its debtor (Дебитор), its basis document
 * (Основание) and a separate recovery record (Взыскание). Задолженность holds Дебитор and
 * Основание as nested objects, which XmlSerializer writes as child elements named after the
 * properties; a null reference drops that element. Every type keeps its data in private fields
 * hidden from the debugger, behind plain get/set properties. With no XML attributes, the property
 * names are the element names. Amounts are double, while dates are strings that pass through
 * unchanged, so their format is whatever the filling code assigns.
 */
using System;
using System.Diagnostics;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    public class Задолженность
    {
        /// <summary>
        /// Guid is a value type, so this identifier is always written, in its standard hyphenated
        /// text form.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid идентификатор_ЗадолженностиField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long номерField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Дебитор дебиторField;

        /// <summary>
        /// Amounts in this class are double. XmlSerializer writes them culture-invariantly with a
        /// dot separator, so 1500.5 appears as 1500.5 whatever the machine locale.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double сумма_задолженностиField;

        /// <summary>
        /// Kept apart from the total amount above. The class ties the two together by no rule, so
        /// any relation between them is up to the code that fills them.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double сумма_задолженности_текущаяField;

        /// <summary>
        /// Stored as text rather than DateTime, so no date conversion or validation happens here.
        /// An unset value is null, and then the element is omitted.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_возникновенияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Основание основаниеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double оценочная_стоимостьField;

        /// <summary>
        /// A bool is always emitted, as true or false, so an unset flag still shows up as false in
        /// the XML.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool предъявленоField;

        /// <summary>
        /// Typed as Продажа_задолженности but exposed as Продажа, so its element is named Продажа
        /// after the property, not after the type.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Продажа_задолженности продажаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string доп_информацияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double погашено_дебиторомField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double взыскано_по_исполнительному_листуField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double списаноField;

        public Guid Идентификатор_Задолженности
        {
            get
            {
                return this.идентификатор_ЗадолженностиField;
            }
            set
            {
                this.идентификатор_ЗадолженностиField = value;
            }
        }

        public long Номер
        {
            get
            {
                return this.номерField;
            }
            set
            {
                this.номерField = value;
            }
        }

        /// <summary>
        /// Assign a Дебитор object here to get a nested debtor element; leaving it null omits the
        /// debtor entirely.
        /// </summary>
        public Дебитор Дебитор
        {
            get
            {
                return this.дебиторField;
            }
            set
            {
                this.дебиторField = value;
            }
        }

        public double Сумма_задолженности
        {
            get
            {
                return this.сумма_задолженностиField;
            }
            set
            {
                this.сумма_задолженностиField = value;
            }
        }

        public double Сумма_задолженности_текущая
        {
            get
            {
                return this.сумма_задолженности_текущаяField;
            }
            set
            {
                this.сумма_задолженности_текущаяField = value;
            }
        }

        public string Дата_возникновения
        {
            get
            {
                return this.дата_возникновенияField;
            }
            set
            {
                this.дата_возникновенияField = value;
            }
        }

        public Основание Основание
        {
            get
            {
                return this.основаниеField;
            }
            set
            {
                this.основаниеField = value;
            }
        }

        public double Оценочная_стоимость
        {
            get
            {
                return this.оценочная_стоимостьField;
            }
            set
            {
                this.оценочная_стоимостьField = value;
            }
        }

        public bool Предъявлено
        {
            get
            {
                return this.предъявленоField;
            }
            set
            {
                this.предъявленоField = value;
            }
        }

        public Продажа_задолженности Продажа
        {
            get
            {
                return this.продажаField;
            }
            set
            {
                this.продажаField = value;
            }
        }

        public string Доп_информация
        {
            get
            {
                return this.доп_информацияField;
            }
            set
            {
                this.доп_информацияField = value;
            }
        }

        /// <summary>
        /// This and the next two amounts are separate doubles with no computed link to
        /// Сумма_задолженности or to each other. An unset one is written as 0.
        /// </summary>
        public double Погашено_дебитором
        {
            get
            {
                return this.погашено_дебиторомField;
            }
            set
            {
                this.погашено_дебиторомField = value;
            }
        }

        public double Взыскано_по_исполнительному_листу
        {
            get
            {
                return this.взыскано_по_исполнительному_листуField;
            }
            set
            {
                this.взыскано_по_исполнительному_листуField = value;
            }
        }

        public double Списано
        {
            get
            {
                return this.списаноField;
            }
            set
            {
                this.списаноField = value;
            }
        }
    }

    /// <summary>
    /// Debtor details, nested under a receivable. ИНН and ОГРН are strings, so leading zeros
    /// survive, and the serializer does not check their length or digits.
    /// </summary>
    public class Дебитор
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string наименованиеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string адресField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string иннField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string огрнField;

        public string Наименование
        {
            get
            {
                return this.наименованиеField;
            }
            set
            {
                this.наименованиеField = value;
            }
        }

        public string Адрес
        {
            get
            {
                return this.адресField;
            }
            set
            {
                this.адресField = value;
            }
        }

        public string ИНН
        {
            get
            {
                return this.иннField;
            }
            set
            {
                this.иннField = value;
            }
        }

        public string ОГРН
        {
            get
            {
                return this.огрнField;
            }
            set
            {
                this.огрнField = value;
            }
        }
    }

    /// <summary>
    /// Basis document for a receivable: kind, number and date, all free text, so Дата_документа
    /// keeps exactly the text assigned.
    /// </summary>
    public class Основание
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string вид_документаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_документаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_документаField;

        public string Вид_документа
        {
            get
            {
                return this.вид_документаField;
            }
            set
            {
                this.вид_документаField = value;
            }
        }

        public string Номер_документа
        {
            get
            {
                return this.номер_документаField;
            }
            set
            {
                this.номер_документаField = value;
            }
        }

        public string Дата_документа
        {
            get
            {
                return this.дата_документаField;
            }
            set
            {
                this.дата_документаField = value;
            }
        }
    }

    /// <summary>
    /// Recovery record pairing an amount with a date string. Like the other types here, it exposes
    /// its fields only through get/set properties, which are what XmlSerializer reads.
    /// </summary>
    public class Взыскание
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double сумма_взысканияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_взысканияField;

        /// <summary>
        /// Double, so 0 is written when nothing was assigned.
        /// </summary>
        public double Сумма_взыскания
        {
            get
            {
                return this.сумма_взысканияField;
            }
            set
            {
                this.сумма_взысканияField = value;
            }
        }

        public string Дата_взыскания
        {
            get
            {
                return this.дата_взысканияField;
            }
            set
            {
                this.дата_взысканияField = value;
            }
        }
    }
}
