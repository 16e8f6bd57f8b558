/*
 * Decision type given only by its Id attribute, which is exposed as Identifier.
 */
using System.Xml.Serialization;

namespace Efrsb.Messages
{
	public class DecisionType
	{
		[XmlAttribute("Id")]
		public string Identifier { get; set; }
	}
}
