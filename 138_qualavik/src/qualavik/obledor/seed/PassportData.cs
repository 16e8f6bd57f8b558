/*
 * Serializable passport details where every field, including the issue and birth dates, is a plain
 * string with no enforced format.
 */
using System;

namespace qualavik.obledor.seed
{
    [Serializable]
    public class ПаспортныеДанные
    {
        public string Серия { get; set; }
        public string Номер { get; set; }
        public string Выдан { get; set; }
        public string КодПодразделения { get; set; }
        public string ДатаВыдачи { get; set; }
        public string ДатаРождения { get; set; }
        public string МестоРождения { get; set; }

    }
}
