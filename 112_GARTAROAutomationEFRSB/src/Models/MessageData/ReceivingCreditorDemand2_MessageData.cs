/*
 * XML root "MessageData" for ReceivingCreditorDemand2 messages: the base fields plus MessageInfo,
 * read as ReceivingCreditorDemand2_MessageInfo.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.MessageInfo;
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
	[Serializable]
	[XmlRootAttribute("MessageData")]
	public class ReceivingCreditorDemand2_MessageData : BaseMessageData
	{
        [XmlElement("MessageInfo", typeof(ReceivingCreditorDemand2_MessageInfo))]
        public ReceivingCreditorDemand2_MessageInfo MessageInfo { get; set; }
    }
}
