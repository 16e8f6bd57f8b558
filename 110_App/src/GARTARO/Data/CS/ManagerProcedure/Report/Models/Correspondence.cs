using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Корреспонденция.
    /// </summary>
    public class Корреспонденция
    {
        /// <summary>
        /// Исходящие запросы.
        /// </summary>
        public List<Исходящее> Исходящие {get;set;}
        /// <summary>
        /// Входящие запросы.
        /// </summary>
        public List<Входящее> Входящие {get;set;}
    }

    /// <summary>
    /// Исходящее.
    /// </summary>
    public class Исходящее
    {
        /// <summary>
        /// Идентификатор исходящего.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Дата получения.
        /// </summary>
        public string ДатаПолучения { get; set; }

        /// <summary>
        /// Дата отправки.
        /// </summary>
        public string ДатаОтправки { get; set; }

        /// <summary>
        /// Получатель.
        /// </summary>
        public string Получатель { get; set; }

        /// <summary>
        /// Содержание.
        /// </summary>
        public string Содержание { get; set; }
        
        /// <summary>
        /// Тип запроса.
        /// </summary>
        public string ТипЗапроса { get; set; }

        /// <summary>
        /// Ответ на исходящие.
        /// </summary>
        public List<Письмо> ОтветыНаИсходящее { get; set; }
    }

    /// <summary>
    /// Входящие.
    /// </summary>
    public class Входящее
    {
        /// <summary>
        /// Идентификатор входящего.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Дата получения.
        /// </summary>
        public string ДатаПолучения { get; set; }

        /// <summary>
        /// Дата отправки.
        /// </summary>
        public string ДатаОтправки { get; set; }
      
        /// <summary>
        /// Отправитель.
        /// </summary>
        public string Отправитель { get; set; }
      
        /// <summary>
        /// Содержание.
        /// </summary>
        public string Содержание { get; set; }
        
        /// <summary>
        /// Тип запроса.
        /// </summary>
        public string ТипЗапроса { get; set; }

        /// <summary>
        /// Ответы на входящее.
        /// </summary>
        public List<Письмо> ОтветыНаВходящее { get; set; }
    }

    /// <summary>
    /// Письмо.
    /// </summary>
    public class Письмо
    {
        /// <summary>
        /// ID.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Адресат, получатель.
        /// </summary>
        public string Адресат { get; set; }
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Содержание.
        /// </summary>
        public string Содержание { get; set; }
    }
}
