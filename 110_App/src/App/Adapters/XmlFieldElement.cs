/*
 * Converts a keyed config element into a single XML element whose name is the key in lower case
 * and whose inner text is the data's ToString value.
 */
namespace App.Adapters
{
	using System;
	using System.Xml;
	using System.Xml.Xsl;
	using App.Elements;

	public sealed class XmlFieldElement:ConfigElement
	{
		public XmlFieldElement()
		{}

		public XmlFieldElement(string s, object o):base(s, o)
		{}

		public XmlFieldElement(string s, object o, object o2):base(s, o, o2)
		{}
        
		public override XmlElement ToXml(XmlDocument document)
		{
			XmlElement element = document.CreateElement(this.GetKey().ToLower());
			element.InnerText = GetData().ToString();
			return element;
		}
	}
}
