/*
 * Concrete court decision that adds a DecisionType read from the DecisionType XML element.
 */
using System.Xml.Serialization;
using Efrsb.Messages;

namespace App.Browsing
{
	public class CourtDecisionMessage : CourtDecisionBase
	{
		[XmlElement("DecisionType")]
		public DecisionType DecisionType { get; set; }
	}
}
