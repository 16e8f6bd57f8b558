using System;

namespace qualavik.obledor.seed
{
    [Serializable]
    public class РеквизитыПроцедуры
    {
        /// <summary>
        /// The three ama ids link this procedure to its administrator and debtor records in
        /// the host software.
        /// </summary>
        public string ama_Id { get; set; }
        public string ama_managerId { get; set; }
        public string ama_debtorId { get; set; }
        /// <summary>
        /// Конкурсное Производство (КП) или Реализация Имущества (РИ)
        /// </summary>
        public string Тип_процедуры { get; set; }
        /// <summary>
        /// When true, the procedure Email below is used instead of the administrator's own address.
        /// </summary>
        public bool ИспользоватьEmailПроцедуры { get; set; }
        public string Email { get; set; }
        public string ПутьСудебныйАкт { get; set; }
        public string ПутьЗаявлениеНаОткрытиеСчета { get; set; }
        public string НомерДела { get; set; }
        /// <summary>
        /// Stored as text, not DateTime, so the format is whatever the source supplied.
        /// </summary>
        public string ДатаПризнанияБанкротом { get; set; }
        public РеквизитыАУ РеквизитыАУ { get; set; }
        public РеквизитыДолжника РеквизитыДолжника { get; set; }


    }
}
