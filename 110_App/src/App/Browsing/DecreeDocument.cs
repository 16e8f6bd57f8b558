/*
 * MessageData root document whose MessageInfo element is read and written as DecreeInfo, on top of
 * the shared envelope base.
 */
using System;
using System.Xml.Serialization;
using Efrsb.Messages;

namespace App.Browsing
{
	[Serializable]
	[XmlRoot("MessageData")]
	public class DecreeDocument : MessageEnvelopeBase
	{
		[XmlElement("MessageInfo", typeof(DecreeInfo))]
		public DecreeInfo MessageInfo { get; set; }
	}
}
