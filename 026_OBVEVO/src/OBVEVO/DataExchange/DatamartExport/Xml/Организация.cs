/*
 * Declares more plain data holders for the export. Организация, Паспортные_данные and
 * Банковские_реквизиты hold only strings, Физическое_лицо nests a Паспортные_данные object, and
 * Требование holds an array of Погашение. Every scalar is a string, even values that look numeric
 * or dated, so nothing is parsed, rounded or formatted when these are written; the caller's text
 * goes out as is. Each backing field carries DebuggerBrowsable(Never), which hides it from
 * debugger variable windows so that only the matching property shows, instead of every value
 * appearing twice.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    using System.Diagnostics;


    /// <summary>
    /// There is no XmlRoot here. If this type were serialized on its own, XmlSerializer would name
    /// the root after the class; when nested, the element takes the name of the referencing
    /// property.
    /// </summary>
    public class Организация
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string наименованиеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string руководительField;

        /// <summary>
        /// ОГРН and ИНН are strings, so a value such as "0012" keeps its leading zeros, which a
        /// numeric type would lose. No length or digit check is made.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string огрнField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string иннField;

        public string Наименование
        {
            get
            {
                return наименованиеField;
            }
            set
            {
                наименованиеField = value;
            }
        }

        public string Руководитель
        {
            get
            {
                return руководительField;
            }
            set
            {
                руководительField = value;
            }
        }

        public string ОГРН
        {
            get
            {
                return огрнField;
            }
            set
            {
                огрнField = value;
            }
        }

        public string ИНН
        {
            get
            {
                return иннField;
            }
            set
            {
                иннField = value;
            }
        }
    }

    /// <summary>
    /// The nested Паспортные_данные is a reference that stays null until assigned. Under default
    /// XmlSerializer rules a null here drops the whole nested element, while the string members are
    /// written independently of it.
    /// </summary>
    public class Физическое_лицо
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Паспортные_данные паспортные_данныеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string имяField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string фамилияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string отчествоField;

        /// <summary>
        /// СНИЛС and ИНН are plain strings with no format check, so separators or spaces supplied
        /// by the caller are written unchanged.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string снилсField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string иннField;

        public Паспортные_данные Паспортные_данные
        {
            get
            {
                return паспортные_данныеField;
            }
            set
            {
                паспортные_данныеField = value;
            }
        }

        public string Имя
        {
            get
            {
                return имяField;
            }
            set
            {
                имяField = value;
            }
        }

        public string Фамилия
        {
            get
            {
                return фамилияField;
            }
            set
            {
                фамилияField = value;
            }
        }

        public string Отчество
        {
            get
            {
                return отчествоField;
            }
            set
            {
                отчествоField = value;
            }
        }

        public string СНИЛС
        {
            get
            {
                return снилсField;
            }
            set
            {
                снилсField = value;
            }
        }

        public string ИНН
        {
            get
            {
                return иннField;
            }
            set
            {
                иннField = value;
            }
        }
    }

    /// <summary>
    /// Серия and Номер are separate strings, and nothing joins, trims or checks them. Выдан is free
    /// text of any length.
    /// </summary>
    public class Паспортные_данные
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string серияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номерField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string выданField;

        public string Серия
        {
            get
            {
                return серияField;
            }
            set
            {
                серияField = value;
            }
        }

        public string Номер
        {
            get
            {
                return номерField;
            }
            set
            {
                номерField = value;
            }
        }

        public string Выдан
        {
            get
            {
                return выданField;
            }
            set
            {
                выданField = value;
            }
        }
    }

    /// <summary>
    /// The four split fields and Неструктурировано sit side by side with no rule tying them. A
    /// caller may fill either form or both, and the output carries whatever was set.
    /// </summary>
    public class Банковские_реквизиты
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string банкField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string кор_счетField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string бикField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_счетаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string неструктурированоField;

        public string Банк
        {
            get
            {
                return банкField;
            }
            set
            {
                банкField = value;
            }
        }

        public string Кор_счет
        {
            get
            {
                return кор_счетField;
            }
            set
            {
                кор_счетField = value;
            }
        }

        public string БИК
        {
            get
            {
                return бикField;
            }
            set
            {
                бикField = value;
            }
        }

        public string Номер_счета
        {
            get
            {
                return номер_счетаField;
            }
            set
            {
                номер_счетаField = value;
            }
        }

        public string Неструктурировано
        {
            get
            {
                return неструктурированоField;
            }
            set
            {
                неструктурированоField = value;
            }
        }
    }

    /// <summary>
    /// Unlike the double-typed values in Стоимость and Продажа, Размер here is a string. A value
    /// like "1500.50" is exported character for character, and its decimal separator is the
    /// caller's choice. Очередь and Дата_возникновения are likewise unchecked text.
    /// </summary>
    public class Требование
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string очередьField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_возникновенияField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string размерField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string назначениеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string основаниеField;

        /// <summary>
        /// Starts null. If no array is assigned, the Погашения element is omitted rather than
        /// written empty; an assigned empty array yields an empty wrapper element.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Погашение[] погашенияField;

        public string Очередь
        {
            get
            {
                return очередьField;
            }
            set
            {
                очередьField = value;
            }
        }

        public string Дата_возникновения
        {
            get
            {
                return дата_возникновенияField;
            }
            set
            {
                дата_возникновенияField = value;
            }
        }

        public string Размер
        {
            get
            {
                return размерField;
            }
            set
            {
                размерField = value;
            }
        }

        public string Назначение
        {
            get
            {
                return назначениеField;
            }
            set
            {
                назначениеField = value;
            }
        }

        public string Основание
        {
            get
            {
                return основаниеField;
            }
            set
            {
                основаниеField = value;
            }
        }

        public Погашение[] Погашения
        {
            get
            {
                return погашенияField;
            }
            set
            {
                погашенияField = value;
            }
        }
    }

    /// <summary>
    /// Остаток is not derived from Сумма or from the parent Требование's Размер. Each value is
    /// stored exactly as given, so any consistency between them is the caller's job.
    /// </summary>
    public class Погашение
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string датаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string остатокField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string суммаField;

        /// <summary>
        /// Реквизиты is a single string, not a Банковские_реквизиты object, so a structured bank
        /// block cannot be attached to a Погашение without changing this type.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string реквизитыField;

        public string Дата
        {
            get
            {
                return датаField;
            }
            set
            {
                датаField = value;
            }
        }

        public string Остаток
        {
            get
            {
                return остатокField;
            }
            set
            {
                остатокField = value;
            }
        }

        public string Сумма
        {
            get
            {
                return суммаField;
            }
            set
            {
                суммаField = value;
            }
        }

        public string Реквизиты
        {
            get
            {
                return реквизитыField;
            }
            set
            {
                реквизитыField = value;
            }
        }
    }
}
