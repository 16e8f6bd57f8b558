/*
 * Models a summary of assets and balance sources. СводнаяИнформацияМодель bundles two lists of
 * АктивМодель, a ФОТ value held in ПростойАктивМодель and four integers in
 * ИсточникиБалансовМодель, all supplied to its constructor. Each АктивМодель can list ОбъектКМ
 * items beneath it, each with its own name, quantity, cost and full name. Очередь records a queue
 * number, a part and a claims sum. No type here computes totals or checks that item costs match
 * their parent asset, so any such rule belongs to callers.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class СводнаяИнформацияМодель
    {
        private List<АктивМодель> _внеоборотные_активы;
        private List<АктивМодель> _оборотные_активы;
        private ПростойАктивМодель _фот;
        private ИсточникиБалансовМодель _источникиБалансов;
        
        public List<АктивМодель> Внеоборотные_активы
        {
            get { return _внеоборотные_активы; }
            set { _внеоборотные_активы = value; }
        }
        
        public List<АктивМодель> Оборотные_активы
        {
            get { return _оборотные_активы; }
            set { _оборотные_активы = value; }
        }
        
        public ПростойАктивМодель ФОТ
        {
            get { return _фот; }
            set { _фот = value; }
        }
        
        public ИсточникиБалансовМодель Источники_балансов
        {
            get { return _источникиБалансов; }
            set { _источникиБалансов = value; }
        }
        
        /// <summary>
        /// The four arguments are stored as given. A null list or object is accepted and only fails
        /// when a reader dereferences it.
        /// </summary>
        public СводнаяИнформацияМодель(List<АктивМодель> внеоборотные_активы, List<АктивМодель> оборотные_активы, ПростойАктивМодель фот, ИсточникиБалансовМодель источникиБалансов)
        {
            Внеоборотные_активы = внеоборотные_активы;
            Оборотные_активы = оборотные_активы;
            ФОТ = фот;
            Источники_балансов = источникиБалансов;
        }
    }
    
    public class Очередь
    {
        /// <summary>
        /// short limits the queue number and the part to -32768 through 32767. Casting a larger int
        /// in an unchecked context wraps it without an error.
        /// </summary>
        private short _номерОчереди;
        private short _часть;
        /// <summary>
        /// Held as a double, unlike the decimal amounts in the bankruptcy models, so sums can carry
        /// binary rounding; 0.1 + 0.2 gives 0.30000000000000004.
        /// </summary>
        private double _суммаТребований;
        
        public short Номер_очереди
        {
            get { return _номерОчереди; }
            set { _номерОчереди = value; }
        }
        
        public short Часть
        {
            get { return _часть; }
            set { _часть = value; }
        }
        
        public double Сумма_требований
        {
            get { return _суммаТребований; }
            set { _суммаТребований = value; }
        }
        
        public Очередь(short номерОчереди, short часть, double суммаТребований)
        {
            Номер_очереди = номерОчереди;
            Часть = часть;
            Сумма_требований = суммаТребований;
        }
    }


    /// <summary>
    /// An asset with a short and a full name, the balance line it corresponds to, a quantity, a
    /// cost and optional child ОбъектКМ items.
    /// </summary>
    public class АктивМодель
    {
        private double _количетсво;
        private double _стоимость;
        private string _наименование;
        private string _соответствуетСтроке;
        private string _полноеНаименование;
        private List<ОбъектКМ> _объектыКМ;

        public double Количество
        {
            get { return _количетсво; }
            set { _количетсво = value; }
        }
        
        public double Стоимость
        {
            get { return _стоимость; }
            set { _стоимость = value; }
        }
        
        public string Наименование
        {
            get { return _наименование; }
            set { _наименование = value; }
        }
        
        public string СоответствуетСтроке
        {
            get { return _соответствуетСтроке; }
            set { _соответствуетСтроке = value; }
        }
        
        public string ПолноеНаименование
        {
            get { return _полноеНаименование; }
            set { _полноеНаименование = value; }
        }
        
        public List<ОбъектКМ> ОбъектыКМ
        {
            get { return _объектыКМ; }
            set { _объектыКМ = value; }
        }
        
        /// <summary>
        /// Argument order is name, quantity, cost, line, full name. Quantity and cost are both
        /// double, so swapping them still compiles. This overload always starts with an empty
        /// ОбъектыКМ list.
        /// </summary>
        public АктивМодель(string наименование, double количетсво, double стоимость, string соответствуетСтроке, string полноеНаименование)
        {
            Количество = количетсво;
            Стоимость = стоимость;
            Наименование = наименование;
            СоответствуетСтроке = соответствуетСтроке;
            ПолноеНаименование = полноеНаименование;
            ОбъектыКМ = new List<ОбъектКМ>();
        }
        
        /// <summary>
        /// Stores the passed list itself, so a null argument leaves ОбъектыКМ null, unlike the
        /// other overload. Later changes to the caller's list also show through this property.
        /// </summary>
        public АктивМодель(string наименование, double количетсво, double стоимость, string соответствуетСтроке, string полноеНаименование, List<ОбъектКМ> объектыКМ)
        {
            Количество = количетсво;
            Стоимость = стоимость;
            Наименование = наименование;
            СоответствуетСтроке = соответствуетСтроке;
            ПолноеНаименование = полноеНаименование;
            ОбъектыКМ = объектыКМ;
        }
    }
    
    public class ОбъектКМ
    {
        private string _наименование;
        private double _стоимость;
        private double _количетсво;
        private string _полноеНаименование;
        
        public string Наименование
        {
            get { return _наименование; }
            set { _наименование = value; }
        }
        
        public double Стоимость
        {
            get { return _стоимость; }
            set { _стоимость = value; }
        }
        
        public double Количество
        {
            get { return _количетсво; }
            set { _количетсво = value; }
        }
        
        public string ПолноеНаименование
        {
            get { return _полноеНаименование; }
            set { _полноеНаименование = value; }
        }
        
        /// <summary>
        /// Quantity comes before cost, so new ОбъектКМ("x", 2, 500.0, "y") stores a quantity of 2
        /// and a cost of 500.0. As in АктивМодель, a swap of the two doubles compiles.
        /// </summary>
        public ОбъектКМ(string наименование, double количетсво, double стоимость, string полноеНаименование)
        {
            Наименование = наименование;
            Количество = количетсво;
            Стоимость = стоимость;
            ПолноеНаименование = полноеНаименование;
        }
    }
    
    /// <summary>
    /// Holds only an int total. A double must be converted by the caller, and an explicit cast
    /// drops the fraction, so 1234.9 becomes 1234.
    /// </summary>
    public class ПростойАктивМодель
    {
        private int _итого;
        
        public int Итого
        {
            get { return _итого; }
            set { _итого = value; }
        }
        
        public ПростойАктивМодель(int итого)
        {
            Итого = итого;
        }
    }
    
    /// <summary>
    /// Four integer values, one per property, set in constructor parameter order.
    /// </summary>
    public class ИсточникиБалансовМодель
    {
        private int _должник;
        private int _росстат;
        private int _с;
        private int _банк;
        public int Должник
        {
            get { return _должник; }
            set { _должник = value; }
        }
        
        public int Росстат
        {
            get { return _росстат; }
            set { _росстат = value; }
        }
        
        public int С
        {
            get { return _с; }
            set { _с = value; }
        }
        
        public int Банк
        {
            get { return _банк; }
            set { _банк = value; }
        }
        
        /// <summary>
        /// The third parameter is named c and is stored in the property С; the two names are
        /// different identifiers.
        /// </summary>
        public ИсточникиБалансовМодель(int должник, int росстат, int c, int банк)
        {
            Должник = должник;
            Росстат = росстат;
            С = c;
            Банк = банк;
        }
    }
}
