/*
 * MessageData document pairing a DecisionInfo MessageInfo with a Publisher; the XmlInclude on
 * PublisherBase lets the publisher be read as PublisherDetails.
 */
using System;
using System.Xml.Serialization;

namespace Efrsb.Messages
{
	[Serializable]
	[XmlRoot("MessageData")]
	public class MessageEnvelope
	{
		[XmlElement("MessageInfo")]
		public DecisionInfo MessageInfo { get; set; }

		[XmlElement("Publisher")]
		public PublisherBase Publisher { get; set; }
	}
}
