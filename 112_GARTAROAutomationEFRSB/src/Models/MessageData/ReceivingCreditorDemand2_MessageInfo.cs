/*
 * Wraps the MessageInfo element, whose ReceivingCreditorDemand2 child holds the text and the
 * demands.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.MessageInfo;
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
    [Serializable]
    [XmlRootAttribute("MessageInfo")]
    public class ReceivingCreditorDemand2_MessageInfo
    {
       public ReceivingCreditorDemand2 ReceivingCreditorDemand2 { get; set; }
    }

}
