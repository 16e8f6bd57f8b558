using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Manager
{
    /// <summary>
    /// Страхование управляющего
    /// </summary>
    public class DataInsurance
    {
        /// <summary>
        /// Страховая компания
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Номер договора
        /// </summary>
        public string Number { get; set; }

        /// <summary>
        /// Дата начала
        /// </summary>
        public DateTime StartDate { get; set; }

        /// <summary>
        /// Дата окончания
        /// </summary>
        public DateTime EndDate { get; set; }


        /// <summary>
        /// Список страхований из передаваемой строки
        /// </summary>
        public static List<DataInsurance> GetList(string json) => JsonConvert.DeserializeObject<List<DataInsurance>>(json);


        /// <summary>
        /// Строковое представление объекта
        /// </summary>
        public override string ToString()
        {
            // Both dates are always printed as dd.MM.yyyy, even when unset (01.01.0001). Null Name
            // or Number leave empty slots between the commas.
            return $"{ Name }, { Number }, действителен c { StartDate.ToString("dd.MM.yyyy") } по { EndDate.ToString("dd.MM.yyyy") }";
        }
    }
}
