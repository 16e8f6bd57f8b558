/*
 * Groups one analysis: two string identifiers, a list of primary balances, a summary, a list of
 * conclusions and a parameters object. There is no constructor, so every member starts null and
 * stays null until a caller assigns it, and readers must check before use.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class АнализМодель
    {
        private string _id;
        private string _currentId;
        private List<ПервичныеБалансыМодель> _первичные_балансы;
        private СводнаяИнформацияМодель _сводная_информация;
        private List<Вывод> _выводы;
        private ПараметрыМодель _параметры;
        
        public string id
        {
            get { return _id; }
            set { _id = value; }
        }
        
        public string currentId
        {
            get { return _currentId; }
            set { _currentId = value; }
        }
        
        /// <summary>
        /// The list is held by reference, so adding to the list returned here changes the one
        /// stored in this object.
        /// </summary>
        public List<ПервичныеБалансыМодель> Первичные_балансы
        {
            get { return _первичные_балансы; }
            set { _первичные_балансы = value; }
        }
        
        public СводнаяИнформацияМодель Сводная_информация
        {
            get { return _сводная_информация; }
            set { _сводная_информация = value; }
        }
        
        public List<Вывод> Выводы
        {
            get { return _выводы; }
            set { _выводы = value; }
        }
        
        public ПараметрыМодель Параметры
        {
            get { return _параметры; }
            set { _параметры = value; }
        }
        
    }
}
