/*
 * Resolves XML URIs whose scheme is StringTable.BLa() to a read-only stream on the file in
 * TempFolder() named by the URI host. Other URIs go to the base XmlUrlResolver, and any
 * credentials assigned are ignored.
 */
using System;
using System.IO;
using AmaCore;
using App.Resources;

namespace Reports
{
	// Перенаправляет запросы по собственной схеме в файлы временной папки
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public class LocalFileResolver : System.Xml.XmlUrlResolver
	{
		public LocalFileResolver()
		{
		}

		public override System.Net.ICredentials Credentials
		{
			set
			{
			}
		}

		public override object GetEntity(Uri absoluteUri, string role, System.Type ofObjectToReturn)
		{
			if (string.Equals(absoluteUri.Scheme, StringTable.BLa(), StringComparison.Ordinal))
				return new FileStream(Path.Combine(AppConfig.k().TempFolder(), absoluteUri.Host), FileMode.Open, FileAccess.Read, FileShare.Read);

			return base.GetEntity(absoluteUri, role, ofObjectToReturn);
		}
	}
}
