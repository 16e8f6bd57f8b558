/*
 * Carries the settings of an analysis: a name, a compiled-on date, a unit, a refinancing rate, a
 * documents flag, a step, one reporting period and a grid of calculation periods. Every date and
 * the step are plain strings with no parsing or checks, so their format is left to the code that
 * fills and reads them. The two period classes take start and end in their constructors and allow
 * later replacement.
 */
namespace OBVEVO.Domain.FA.App
{
    public class ПараметрыМодель
    {
        private string _наименование;
        private string _составлен_на_дату;
        private string _единица_измерения;
        /// <summary>
        /// The rate is an int, so a value such as 7.5 must be rounded or scaled by the caller
        /// before it can be stored.
        /// </summary>
        private int _ставка_рефинансирования;
        private bool _учитывать_в_документах;
        private string _шаг;
        private ОтчетныйПериодМодель _отчетныйПериод;
        /// <summary>
        /// No constructor creates this list, so it stays null until assigned.
        /// </summary>
        private System.Collections.Generic.List<РасчетныйПериодМодель> _расчетнаяСетка;
        
        public string Наименование
        {
            get { return _наименование; }
            set { _наименование = value; }
        }
        
        public string Составлен_на_дату
        {
            get { return _составлен_на_дату; }
            set { _составлен_на_дату = value; }
        }
        
        public string Единица_измерения
        {
            get { return _единица_измерения; }
            set { _единица_измерения = value; }
        }
        
        public int Ставка_рефинансирования
        {
            get { return _ставка_рефинансирования; }
            set { _ставка_рефинансирования = value; }
        }
        
        public bool Учитывать_в_документах
        {
            get { return _учитывать_в_документах; }
            set { _учитывать_в_документах = value; }
        }
        
        public string Шаг
        {
            get { return _шаг; }
            set { _шаг = value; }
        }
        
        public ОтчетныйПериодМодель Отчетный_период
        {
            get { return _отчетныйПериод; }
            set { _отчетныйПериод = value; }
        }
        
        public System.Collections.Generic.List<РасчетныйПериодМодель> Расчетная_сетка
        {
            get { return _расчетнаяСетка; }
            set { _расчетнаяСетка = value; }
        }
    }

    public class ОтчетныйПериодМодель
    {
        private string _дата_начала;
        private string _дата_конца;

        public string Дата_начала
        {
            get { return _дата_начала; }
            set { _дата_начала = value; }
        }
        
        public string Дата_конца
        {
            get { return _дата_конца; }
            set { _дата_конца = value; }
        }
        
        /// <summary>
        /// Both arguments are stored as given, with no check that the start comes before the end.
        /// </summary>
        public ОтчетныйПериодМодель(string дата_начала, string дата_конца)
        {
            Дата_начала = дата_начала;
            Дата_конца = дата_конца;
        }
    }
    
    public class РасчетныйПериодМодель
    {
        private string _start;
        private string _end;
        
        public string start
        {
            get { return _start; }
            set { _start = value; }
        }
        
        public string end
        {
            get { return _end; }
            set { _end = value; }
        }
        
        /// <summary>
        /// As in the other period class, this. selects the properties. Without it, each parameter
        /// would be written back to itself and the properties would stay null.
        /// </summary>
        public РасчетныйПериодМодель(string start, string end)
        {
            this.start = start;
            this.end = end;
        }
    }
}
