using System;

using System.Globalization;
using System.Text.RegularExpressions;

using OBVEVO.Common.CS;

using System.Xml.Serialization;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Предопределённые фильтры разных типов. Элемент таблицы, либо строка настроек
    /// Создаётся переопределениями предопределяющего класса
    /// </summary>
    public interface ICellParser
    {
        /// <summary>
        /// Заполняет поле или коллекцию указанной структуры значением из первой ячейки
        /// </summary>        
        /// <param name="txt">Одна ячейка таблицы строки источника (часть строки, данные в ячейке)</param>
        /// <param name="em">Заполняемая структура</param>
        void ParseToItem(string txt, IEconomicItem em);

        /// <summary>
        /// Уникальное имя гарантировано уникально в пределах класса Импортёра.
        /// Нельзя добавлять в типизированную таблицу без проверки наличия такого же имени.
        /// </summary>
        string Name { get; set; }
        
        /// <summary>
        /// Уникальный символьный идентификатор парсера
        /// </summary>
        char Id { get; }

        /// <summary>
        /// Тип ячейки
        /// </summary>
        string Type { get; }
    }

    public abstract class CellParser : ICellParser
    {
        private char _id;
        private string _name;
        private string _type;

        public abstract void ParseToItem(string txt, IEconomicItem em);

        public char Id
        {
            get { return _id; }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            // The setter is a no-op, so a parser's name always stays the one passed to the
            // constructor, even after XML reload.
            set { /* пустышка - что бы формат в сериализации с этим параметром можно было сохранять и перезагружать */ }
        }

        public string Type
        {
            get { return _type; }
        }   

        public CellParser(char id, string name, string type)
	    {
            _id = id;
            _name = name;
            _type = type;
	    }
    }

    /// <summary>
    /// Заполнятель строковых полей 
    /// </summary>     
    public abstract class TextParser : CellParser
    {
        /// <summary>
        /// Заполняет соответствующее поле структуры
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="em"></param>        
        protected abstract void ApplyValue(string txt, IEconomicItem em);

        public TextParser(char id, string name, string type)
            : base(id, name, type)
        {
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            // Only null is skipped; an empty string is still applied as a value.
            if (txt == null) return;
            ApplyValue(txt, em);            
        }
    }

    /// <summary>
    /// Заполнитель целочисленных полей 
    /// </summary>
    public abstract class IntParser : CellParser
    {
        /// <summary>
        /// Заполняет соответствующее поле структуры
        /// </summary>
        /// <param name="value"></param>
        /// <param name="em"></param>
        protected abstract void ApplyValue(int value, IEconomicItem em);

        public IntParser(char id, string name, string type)
            : base(id, name, type)
        {
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            // Empty and unparsable cells leave the target field untouched instead of writing zero.
            if (string.IsNullOrEmpty(txt))
                return;

            int res;
            // int.TryParse uses the current culture and default styles, so a value such as "1 000"
            // is silently ignored.
            if (int.TryParse(txt, out res))
                ApplyValue(res, em);
        }
    }

    /// <summary>
    /// Заполнитель вещественных полей 
    /// </summary>
    public abstract class DoubleParser : CellParser
    {
        /// <summary>
        /// Заполняет соответствующее поле структуры
        /// </summary>
        /// <param name="value"></param>
        /// <param name="em"></param>
        protected abstract void ApplyValue(double value, IEconomicItem em);

        public DoubleParser(char id, string name, string type)
            : base(id, name, type)
        {
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            double val;
            if (TryParse(txt, out val))
                ApplyValue(val, em);
        }

        public bool TryParse(string s, out double result)
        {
            result = 0.0;
            if (string.IsNullOrEmpty(s))
                return false;
            // NumberStyels.Float - не подходит 1000 * 3.14 не воспринимаются, только так
            const NumberStyles style = NumberStyles.Any;
            // Each whitespace character, including tabs and non-breaking spaces, becomes a plain
            // space so it matches the group separator set by GetCulture.
            s = Regex.Replace(s, @"\s", " ");

            // Comma is tried first, then dot, so "3,14" and "3.14" both give 3.14; the "=" culture
            // is a last try when neither separator reads the text.
            return
                double.TryParse(s, style, GetCulture(","), out result) || // запятая - всё равно разделитель дробной части в обработке данных из файлов
                double.TryParse(s, style, GetCulture("."), out result) || // пробел -   всё равно разделитель группы            
                double.TryParse(s, style, GetCulture("="), out result)
                ;
        }

        /// <summary>
        /// Возвращает клон системной culture с заданным разделителем дробной части и пробелом в качестве разделителя группы
        /// </summary>
        /// <param name="number_separator"></param>
        /// <returns></returns>
        protected CultureInfo GetCulture(string number_separator)
        {
            // The culture is cloned because CurrentCulture may be read-only, and changing it would
            // affect the whole thread.
            CultureInfo copy = (CultureInfo)CultureInfo.CurrentCulture.Clone();
            copy.NumberFormat.CurrencyDecimalSeparator = number_separator;
            copy.NumberFormat.NumberDecimalSeparator = number_separator;
            copy.NumberFormat.PercentDecimalSeparator = number_separator;

            // The group separator is always a space, so "1 000 000" parses under every decimal
            // separator tried.
            copy.NumberFormat.CurrencyGroupSeparator = " ";
            copy.NumberFormat.NumberGroupSeparator = " ";
            copy.NumberFormat.PercentGroupSeparator = " ";
            return copy;
        }
    }

    /// <summary>
    /// Заполнитель дат
    /// </summary>
    public abstract class DateParser : CellParser
    {
        /// <summary>
        /// Заполняет соответствующее поле структуры
        /// </summary>
        /// <param name="value"></param>
        /// <param name="em"></param>
        protected abstract void ApplyValue(DateTime value, IEconomicItem em);

        public DateParser(char id, string name, string type)
            : base(id, name, type)
        {
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            // Unlike TextParser, a null string passes this test and goes to DateTime.TryParse,
            // which then fails.
            if (txt == "") return;

            DateTime val;
            // The date is parsed with the current culture, so day and month order depend on the
            // machine.
            if (DateTime.TryParse(txt, out val))
                ApplyValue(val, em);
        }
    }
}
