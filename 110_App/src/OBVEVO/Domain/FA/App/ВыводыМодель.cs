/*
 * Holds a list of conclusions. A new instance always starts with three Вывод entries with ids 0, 1
 * and 2 and fixed placeholder texts. Each Вывод pairs an integer id with the string Выбрано.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class ВыводыМодель
    {
        public List<Вывод> Выводы { get; set; }
        public ВыводыМодель()
        {
            Выводы = new List<Вывод>();
            Выводы.Add(new Вывод(0, "Сделать вывод 1"));
            Выводы.Add(new Вывод(1, "Сделать вывод 2"));
            Выводы.Add(new Вывод(2, "Сделать вывод 3"));
        }
    }
    public class Вывод
    {
        public int id { get; set; }
        public string Выбрано { get; set; }

        public Вывод(int id, string выбрано)
        {
            this.id = id;
            Выбрано = выбрано;
        }
    }
}
