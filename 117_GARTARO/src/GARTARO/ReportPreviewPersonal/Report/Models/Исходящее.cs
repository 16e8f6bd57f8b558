/*
 * Three plain data classes with no behaviour. Исходящее and Входящее differ only in Получатель
 * versus Отправитель, and each nests a list of Письмо. Dates are kept as plain strings, so no
 * parsing or format check happens here.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Исходящее
    {
        public Guid Id { get; set; }

        public string ДатаПолучения  { get; set; }

        public string ДатаОтправки { get; set; }

        public string Получатель { get; set; }

        public string Содержание { get; set; }

        public string ТипЗапроса { get; set; }

        /// <summary>
        /// The list is not initialised, so it stays null until a caller assigns it.
        /// </summary>
        public List<Письмо> ОтветыНаИсходящее { get; set; }
    }

    public class Входящее
    {
        public Guid Id { get; set; }

        public string ДатаПолучения { get; set; }

        public string ДатаОтправки { get; set; }

        public string Отправитель { get; set; }

        public string Содержание { get; set; }

        public string ТипЗапроса { get; set; }

        public List<Письмо> ОтветыНаВходящее { get; set; }
    }

    public class Письмо
    {
        public Guid Id { get; set; }

        public string Адресат  { get; set; }

        public string Дата { get; set; }

        public string Содержание { get; set; }
    }
}
