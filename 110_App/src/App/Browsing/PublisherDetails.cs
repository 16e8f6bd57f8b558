/*
 * Publisher subtype written with the XML type name Publisher.ArbitrManager.v2; it adds an Inn
 * element.
 */
using System;
using System.Xml.Serialization;
using Efrsb.Messages;

namespace App.Browsing
{
	[XmlType("Publisher.ArbitrManager.v2")]
	public class PublisherDetails : PublisherBase
	{
		[XmlElement("Inn")]
		public String Inn { get; set; }
	}
}
