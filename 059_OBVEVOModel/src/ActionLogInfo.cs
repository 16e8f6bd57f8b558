using System;
using OBVEVO.Data;

namespace OBVEVO.Model
{
    /// <summary>
    /// Представляет дату, время, оператора, способ изменения и описание операции
    /// </summary>
    public class ActionLogInfo
    {
        /// <summary>
        /// Получить или задать способ изменения
        /// </summary>
        public string Событие { get; set; }
        /// <summary>
        /// Получить или задать оператора
        /// </summary>
        public string Оператор { get; set; }
        /// <summary>
        /// Получить или задать дату действия
        /// </summary>
        public DateTime? ДатаИзменения { get; set; }
        /// <summary>
        /// Получить или задать описание
        /// </summary>
        public string Описание { get; set; }

        /// <summary>
        /// Names of the procedure and section the logged change belongs to, kept as text alongside
        /// their ids.
        /// </summary>
        public string НазваниеПроцедуры { get; set; }
        public string НазваниеРаздела { get; set; }
        /// <summary>
        /// Record id, table name and procedure id are stored as strings, not typed keys.
        /// </summary>
        public string idЗаписи { get; set; }
        public string НазваниеТаблицы { get; set; }
        public string idПроцедуры { get; set; }
    }
}
