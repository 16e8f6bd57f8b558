/*
 * Builds XmlReaderSettings that validate a document against one XSD embedded as a manifest
 * resource in this assembly, picked by the requested DatamartXmlTypes value. GetSchemaSettings
 * maps the type to a file name, and GetSchemaName resolves that to the full resource name. The
 * schema is parsed with XmlValidationEventHandler, so errors in the XSD itself stop loading while
 * warnings are ignored. Each call returns a fresh XmlSchemaSet with no validation handler, so
 * callers attach their own.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Schema;
using log4net;
using OBVEVO.DataExchange.DatamartExport;

namespace App.EstateExport
{
	internal class SchemaSettingsFactory
	{
		public XmlReaderSettings GetSchemaSettings(DatamartXmlTypes xmlType)
		{
			Assembly assembly = Assembly.GetExecutingAssembly();

			XmlSchema schema;
			string schemaFileName = "";

            // Each supported type maps to exactly one embedded XSD; any other value throws
            // NotSupportedException before any resource is opened.
            if (xmlType == DatamartXmlTypes.Registry)
            {
                schemaFileName = GetSchemaName("rtk-scheme-2.xsd");
            }
            else if (xmlType == DatamartXmlTypes.Report)
            {
                schemaFileName = GetSchemaName("report-scheme.xsd");
            }
            else if (xmlType == DatamartXmlTypes.CurrentClaims)
            {
                schemaFileName = GetSchemaName("rtt-scheme.xsd");
            }
            else if (xmlType == DatamartXmlTypes.KM)
            {
                schemaFileName = GetSchemaName("km-scheme-5.xsd");
            }
            else if (xmlType == DatamartXmlTypes.ReportPhysical)
                schemaFileName = GetSchemaName("report-personal-scheme.xsd");
            else if (xmlType == DatamartXmlTypes.ReportFNS)
                schemaFileName = GetSchemaName("report-fns-scheme.xsd");
            else
            {
                throw new NotSupportedException("Для заданного типа XML нет XSD");
            }

            using (StreamReader reader = new StreamReader(assembly.GetManifestResourceStream(schemaFileName)))
			{

                schema = XmlSchema.Read(reader, XmlValidationEventHandler);
            }

            XmlReaderSettings settings = new XmlReaderSettings();
			settings.ValidationType = ValidationType.Schema;
			settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessInlineSchema;
			settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessSchemaLocation;
			settings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
			settings.Schemas = new XmlSchemaSet();
			settings.Schemas.Add(schema);
			settings.IgnoreComments = true;
			return settings;
		}

		private void XmlValidationEventHandler(object sender, ValidationEventArgs e)
		{
			if (e.Severity == XmlSeverityType.Warning) return;
			throw new XmlSchemaException(e.Message, e.Exception);
		}

		/// <summary>
		/// Matches by suffix because manifest resource names carry a namespace and folder prefix.
		/// The first name ending with the given file name wins, and an empty string is returned
		/// when none matches.
		/// </summary>
		private string GetSchemaName(string schemaName)
		{
			var resources = GetType().Assembly.GetManifestResourceNames();
			var result = string.Empty;
			foreach (string resource in resources)
			{
				if (resource.EndsWith(schemaName))
				{
					result = resource;
					break;
				}
			}

			return result;
		}
	}
}
