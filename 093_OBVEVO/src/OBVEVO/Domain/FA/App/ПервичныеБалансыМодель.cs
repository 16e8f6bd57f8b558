/*
 * Describes one primary balance: its date and source as strings, a flag for including it in
 * calculated balances, and string-keyed line values. BrataRenель pairs a start string and an end
 * string, both set in its constructor.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class ПервичныеБалансыМодель
    {
        private string _дата;
        private string _источник;
        private bool _включать_в_расчетные;
        
        public string Дата
        {
            get { return _дата; }
            set { _дата = value; }
        }
        
        public string Источник
        {
            get { return _источник; }
            set { _источник = value; }
        }
        
        public bool Включать_в_расчетные
        {
            get { return _включать_в_расчетные; }
            set { _включать_в_расчетные = value; }
        }
        
        /// <summary>
        /// Created empty with each instance, so it is not null unless it is replaced. Add with an
        /// existing key throws, while the indexer overwrites the value.
        /// </summary>
        public Dictionary<string, double> Строки = new Dictionary<string, double>();    
    }

    public class BrataRenель
    {
        private string _начало;
        private string _конец;
        
        public string Начало
        {
            get { return _начало; }
            set { _начало = value; }
        }
        
        public string Конец
        {
            get { return _конец; }
            set { _конец = value; }
        }
        
        public BrataRenель(string начало, string конец)
        {
            Начало = начало;
            Конец = конец;
        }
    }
}
