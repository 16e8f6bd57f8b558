/*
 * Named-item contract that exposes a sheet object and its children, checks for emptiness, exports
 * to XML and loads from a string.
 */
using System.Collections;
using System.Xml;
using App.Appointments;

namespace App.Elements
{
	public interface IComNode : INamedItems
	{
		object Sheet { get; }
		void Attach(IHierarchyNode node);
		ICollection GetChildren();
		bool IsEmpty();
		XmlDocument ToXml();
		void Load(string value);
	}
}
