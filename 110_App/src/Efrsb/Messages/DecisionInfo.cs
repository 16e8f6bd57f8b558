/*
 * MessageInfo content with a MessageType attribute and a CourtDecision element, which
 * XmlSerializer reads and writes as CourtDecisionMessage.
 */
using System.Xml.Serialization;
using App.Browsing;

namespace Efrsb.Messages
{
	public class DecisionInfo
	{
		[XmlAttribute("MessageType")]
		public string MessageType { get; set; }

		[XmlElement("CourtDecision", typeof(CourtDecisionMessage))]
		public CourtDecisionBase CourtDecision { get; set; }
	}
}
