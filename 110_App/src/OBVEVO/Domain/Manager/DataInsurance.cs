/*
 * Describes an insurance record with name, number and validity period; it is built in bulk from a
 * JSON array and rendered as one readable Russian line.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager
{
    public class DataInsurance
    {
        public string Name { get; set; }

        public string Number { get; set; }

        public DateTime StartDate { get; set; }

        public DateTime EndDate { get; set; }
        
        /// <summary>
        /// Deserializes a JSON array straight into the list; a JSON null yields null rather than an
        /// empty list, and malformed JSON throws from Newtonsoft.
        /// </summary>
        public static List<DataInsurance> GetList(string json)
        {
            var insurances = JsonConvert.DeserializeObject<List<DataInsurance>>(json);
            return insurances;
        }

        /// <summary>
        /// Both dates use two-digit day, two-digit month and four-digit year separated by dots,
        /// placed after the name and number.
        /// </summary>
        public override string ToString()
        {
            return $"{Name}, {Number}, действителен c {StartDate.ToString("dd.MM.yyyy")} по {EndDate.ToString("dd.MM.yyyy")}";
        }
    }
}
