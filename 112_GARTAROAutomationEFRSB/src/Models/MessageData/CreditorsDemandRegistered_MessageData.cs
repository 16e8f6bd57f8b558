/*
 * XML root "MessageData" for a registered creditor demand: the base fields plus MessageInfo, read
 * as CreditorsDemandRegistered_MessageInfo.
 */
using Interop.Elrolor.Model;
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
	[Serializable]
	[XmlRootAttribute("MessageData")]
	public class CreditorsDemandRegistered_MessageData : BaseMessageData
	{
        [XmlElement("MessageInfo", typeof(CreditorsDemandRegistered_MessageInfo))]
        public CreditorsDemandRegistered_MessageInfo MessageInfo { get; set; }
    }
}
