/*
 * MessageData root document whose MessageInfo element maps to DemandMessageInfo; the envelope and
 * decree types use the same root name.
 */
using System;
using System.Xml.Serialization;
using Efrsb.Messages;

namespace App.Browsing
{
	[Serializable]
	[XmlRoot("MessageData")]
	public class DemandMessage : MessageEnvelopeBase
	{
		[XmlElement("MessageInfo", typeof(DemandMessageInfo))]
		public DemandMessageInfo MessageInfo { get; set; }
	}
}
