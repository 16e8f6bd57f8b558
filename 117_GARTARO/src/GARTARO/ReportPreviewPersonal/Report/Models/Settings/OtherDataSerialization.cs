/*
 * Newtonsoft binder that writes a bare type name with no assembly and resolves names only against
 * KnownTypes.
 */
using Newtonsoft.Json.Serialization;
using System.Collections.Generic;
using System.Linq;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
	public class OtherDataSerialization : ISerializationBinder
	{
		public IList<Type> KnownTypes { get; set; }

		public Type BindToType(string assemblyName, string typeName)
		{
			// An unlisted name gives null, and KnownTypes must be set before this is called.
			return KnownTypes.SingleOrDefault(type => type.Name == typeName);
		}

		public void BindToName(Type serializedType, out string assemblyName, out string typeName)
		{
			assemblyName = null;
			typeName = serializedType.Name;
		}
	}
}
