/*
 * Wraps the MessageInfo element, whose single mapped child, CreditorsDemandRegistered, holds the
 * text and the demands.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.MessageInfo;
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData
{
    [Serializable]
    [XmlRootAttribute("MessageInfo")]
    public class CreditorsDemandRegistered_MessageInfo
    {
        public CreditorsDemandRegistered CreditorsDemandRegistered { get; set; }
    }
}
