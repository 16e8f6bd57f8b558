using System;

namespace qualavik.obledor.seed
{
    /// <summary>
    /// Реквизиты должника для заявки на открытие спецсчетов.
    /// </summary>
    [Serializable]
    public class РеквизитыДолжника
    {
        public string ama_id { get; set; }
        public string Фамилия { get; set; }
        public string Имя { get; set; }
        public string Отчество { get; set; }
        public bool Пол { get; set; }
        public string ИНН { get; set; }
        public Адрес Адрес { get; set; }
        public ПаспортныеДанные Паспорт { get; set; }
        public string ПутьСканПаспорта { get; set; }
    }
}
