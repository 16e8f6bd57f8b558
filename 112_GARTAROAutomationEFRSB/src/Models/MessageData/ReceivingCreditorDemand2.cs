/*
 * Content of the ReceivingCreditorDemand2 element: the statement text and its demands.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.Demands;
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
    public class ReceivingCreditorDemand2
    {
        /// <summary>
        /// Заявление
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Demand children of the Demands wrapper become the array items.
        /// </summary>
        [XmlArray("Demands")]
        [XmlArrayItem("Demand", Type = typeof(ReceivingCreditorDemand2_Demand), ElementName = "Demand")]
        public ReceivingCreditorDemand2_Demand[] Demands { get; set; }
    }
}
