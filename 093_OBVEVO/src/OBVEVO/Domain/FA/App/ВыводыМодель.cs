/*
 * Models a list of conclusions, each an integer id paired with a text. A new ВыводыМодель starts
 * with three seeded entries rather than an empty list.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class ВыводыМодель
    {
        private List<Вывод> _выводы
            ;
        public List<Вывод> Выводы
        {
            get { return _выводы; }
            set { _выводы = value; }
        }
        
        public ВыводыМодель()
        {
            Выводы = new List<Вывод>();
            // The ids run 0, 1, 2 in list order, so each id equals its index until the list is
            // reordered or edited.
            Выводы.Add(new Вывод(0, "Сделать вывод 1"));
            Выводы.Add(new Вывод(1, "Сделать вывод 2"));
            Выводы.Add(new Вывод(2, "Сделать вывод 3"));
        }
    }

    public class Вывод
    {
        private int _id;
        private string _выбрано;

        public int id
        {
            get { return _id; }
            set { _id = value; }
        }
        
        public string Выбрано
        {
            get { return _выбрано; }
            set { _выбрано = value; }
        }
        
        public Вывод(int id, string выбрано)
        {
            // The parameters share the property names, so this. is needed to reach the property;
            // without it id would be assigned to itself.
            this.id = id;
            Выбрано = выбрано;
        }
    }
}
