using System;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.Managers.Insurance.Models
{
    /// <summary>
    /// Полис страхования в менеджере
    /// </summary>
    public class ManagerInsurance
    {
        /// <summary>
        /// These JSON names equal the keys GetJson writes for DataInsurance, so the same stored
        /// list can be read into this type. This type has no validation or change notification.
        /// </summary>
        private string name;
        private string number;
        private DateTime startDate;
        private DateTime endDate;

        /// <summary>
        /// Наименование страховой
        /// </summary>
        [JsonProperty("Name")]
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Номер полиса
        /// </summary>
        [JsonProperty("Number")]
        public string Number
        {
            get { return number; }
            set { number = value; }
        }

        /// <summary>
        /// Дата начала действия страхового полиса
        /// </summary>
        [JsonProperty("StartDate")]
        public DateTime StartDate
        {
            get { return startDate; }
            set { startDate = value; }
        }

        /// <summary>
        /// Дата окончания действия страхового полиса
        /// </summary>
        [JsonProperty("EndDate")]
        public DateTime EndDate
        {
            get { return endDate; }
            set { endDate = value; }
        }
    }
}
