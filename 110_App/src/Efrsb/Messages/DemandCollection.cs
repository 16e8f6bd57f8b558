/*
 * Demand list whose Demands property serializes as a Demands element holding Demand items typed
 * Receipt; Number sits in a private field outside the XML mapping.
 */
using System.Xml.Serialization;

namespace Efrsb.Messages
{
	public class DemandCollection
	{
		private string _number;

		public string Number()
		{
			return this._number;
		}

		public void SetNumber(string number)
		{
			this._number = number;
		}

		[XmlArray("Demands")]
		[XmlArrayItem(typeof(Receipt), ElementName = "Demand")]
		public Receipt[] Demands { get; set; }
	}
}
