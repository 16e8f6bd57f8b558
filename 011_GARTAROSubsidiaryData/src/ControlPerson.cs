/*
 * Links a contact to a control relationship with its type, a start date, an optional end date, and
 * text fields for items, source and change log.
 */
using Newtonsoft.Json;
using System;

namespace GARTARO.Subsidiary.Data
{
    public class ControlPerson
    {
        public int ControlPersonId { get; set; }
        public ContactInfo Contact { get; set; }
        public string ControlType { get; set; }
        public DateTime StartControlDate { get; set; }
        public DateTime? FinishControlDate { get; set; }
        public string ItemsData { get; set; }
        [JsonProperty("InformationSource")]
        public string InformationSource { get; set; }
        [JsonProperty("ControlChangeLog")]
        public string ControlChangeLog { get; set; }


        /// <summary>
        /// Starts with an empty contact, so reading Contact gives an object rather than null.
        /// </summary>
        public ControlPerson()
        {
            Contact = new ContactInfo();
        }

    }
}
