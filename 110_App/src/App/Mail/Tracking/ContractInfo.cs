/*
 * Plain contract data whose four properties read and write JSON keys of the same names, with no
 * logic of its own.
 */
using System;
using Newtonsoft.Json;

namespace App.Mail.Tracking {
    public class ContractInfo {
        private string name;
        private string number;
        private DateTime startDate;
        private DateTime endDate;

        [JsonProperty("Name")]
        public string Name {
            get => this.name;
            set => this.name = value;
        }

        [JsonProperty("Number")]
        public string Number {
            get => this.number;
            set => this.number = value;
        }

        /// <summary>
        /// A JSON object without StartDate or EndDate leaves that field at DateTime.MinValue.
        /// </summary>
        [JsonProperty("StartDate")]
        public DateTime StartDate {
            get => this.startDate;
            set => this.startDate = value;
        }

        [JsonProperty("EndDate")]
        public DateTime EndDate {
            get => this.endDate;
            set => this.endDate = value;
        }
    }
}
