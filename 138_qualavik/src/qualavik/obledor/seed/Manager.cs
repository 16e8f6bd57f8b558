/*
 * Serializable administrator records. РеквизитыАУ holds the person's details, an embedded Адрес
 * and an УчетныеДанныеЕЛК credentials object. Documents are kept as file paths, apart from the
 * signature, which is stored as raw bytes. The binding interface returns these objects when they
 * are edited or refreshed.
 */
using System;

namespace qualavik.obledor.seed
{
    [Serializable]
    public class РеквизитыАУ
    {
        public string ama_id { get; set; }
        public string Фамилия { get; set; }
        public string Имя { get; set; }
        public string Отчество { get; set; }
        /// <summary>
        /// True: Мужской,False: женский
        /// </summary>
        public bool Пол { get; set; }
        public string ИНН { get; set; }
        public Адрес Адрес { get; set; }
        /// <summary>
        /// Личный Email АУ
        /// </summary>
        public string Email { get; set; }
        public string Телефон { get; set; }
        public string ПутьСканПаспорта { get; set; }
        public string ПутьЗаявление { get; set; }
        /// <summary>
        /// Raw signature bytes, unlike the passport scan and the statement, which are stored only
        /// as path strings.
        /// </summary>
        public byte[] ПодписьАУ { get; set; }
        public УчетныеДанныеЕЛК УчетныеДанныеЕЛК { get; set; }


    }
    [Serializable]
    public class УчетныеДанныеЕЛК
    {
        /// <summary>
        /// Flag on the account's existence; the Email here is separate from the administrator's own
        /// Email in РеквизитыАУ.
        /// </summary>
        public bool ЕстьЛК { get; set; }
        /// <summary>
        /// Email от Личного Кабинета
        /// </summary>
        public string Email { get; set; }
        public string Телефон { get; set; }
    }


}
