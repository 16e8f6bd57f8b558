/*
 * Empty abstract publisher; XmlInclude registers PublisherDetails so XmlSerializer can read and
 * write that subtype.
 */
using System.Xml.Serialization;
using App.Browsing;

namespace Efrsb.Messages
{
	[XmlInclude(typeof(PublisherDetails))]
	public abstract class PublisherBase
	{
	}
}
