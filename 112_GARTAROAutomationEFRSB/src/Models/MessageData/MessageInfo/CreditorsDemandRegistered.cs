/*
 * Contents of the CreditorsDemandRegistered element: the message text and its list of demands.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.Demands;
using GARTARO.AutomationEFRSB.Models.MessageData.Participants;
using System;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.MessageInfo
{
    public class CreditorsDemandRegistered
    {
        /// <summary>
        /// Текст сообщения
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Each Demand child of the Demands wrapper becomes one array item. If the Demands element
        /// is absent, the array stays null.
        /// </summary>
        [XmlArray("Demands")]
        [XmlArrayItem("Demand", Type = typeof(CreditorsDemandRegistered_Demand), ElementName = "Demand")]
        public CreditorsDemandRegistered_Demand[] Demands { get; set; }
    }
}
