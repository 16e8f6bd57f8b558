using System;
using System.Xml;

namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// Предварительно отформатированный текст, в котором надо сохранить переводы строк, 
	/// например чтобы это был отдельный абзац
	/// </summary>
	public sealed class AttributePreformattedText : BaseAbstractAttribute
	{
		public AttributePreformattedText()
		{ }

		public AttributePreformattedText(string name, object ivalue)
			: base(name, ivalue)
		{ }

		public AttributePreformattedText(string name, object ivalue, object tag)
			: base(name, ivalue, tag)
		{ }
		
		/// <summary>
		/// Splits on CRLF into one p child per line, so "a\r\nb" gives two p elements, a and b. A
		/// lone LF is not split, and a trailing CRLF leaves an empty last p.
		/// </summary>
		public override XmlElement ConvertToXmlElement(XmlDocument dom)
		{
			XmlElement parentElement= dom.CreateElement(this.Name.ToLower());

			string text = Value.ToString();

			//
			// create child <P> element for each text part
			//
			XmlElement element = dom.CreateElement("p");

			int apos, pos= 0;
			while ((apos = text.IndexOf("\r\n", pos)) != -1)
			{
				element.InnerText= text.Substring(pos, apos-pos);
				parentElement.AppendChild(element);

				element = dom.CreateElement("p");
				pos= apos + 2;
			}

			element.InnerText= text.Substring(pos);

			parentElement.AppendChild(element);

			return(parentElement);
		}

	}
}
