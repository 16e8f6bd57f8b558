/*
 * Builds XmlReaderSettings that validate against one XSD stored as a manifest resource in this
 * assembly. Create maps the export type to a schema file name and finds the full resource name by
 * suffix. It then parses the schema, where errors abort the call and warnings are ignored, and
 * sets up schema validation. The returned settings carry no validation handler, so the caller
 * attaches its own.
 */
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.CaseBook.Exceptions;
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Schema;

namespace OBVEVO.CaseBook.Xml
{
    class XmlSchemaProvider
    {
        public XmlReaderSettings Create(DatamartXmlTypes xmlType)
        {   
            Assembly assembly = Assembly.GetExecutingAssembly();

            XmlSchema schema;            
            string schemaName = "";

            // An unlisted type throws NotSupportedException before any resource is opened.
            if (xmlType == DatamartXmlTypes.Registry)
                schemaName = GetSchemaName("rtk-scheme-2.xsd");
            else if (xmlType == DatamartXmlTypes.Report)
                schemaName = GetSchemaName("report-scheme.xsd");
            else if (xmlType == DatamartXmlTypes.CurrentClaims)
                schemaName = GetSchemaName("rtt-scheme.xsd");
            else if (xmlType == DatamartXmlTypes.KM)
                schemaName = GetSchemaName("km-scheme-5.xsd");
            else if(xmlType == DatamartXmlTypes.ReportPhysical)
                schemaName = GetSchemaName("report-personal-scheme.xsd");
            else if (xmlType == DatamartXmlTypes.ReportFNS)
                schemaName = GetSchemaName("report-fns-scheme.xsd");
            else
                throw new NotSupportedException("Для заданного типа XML нет XSD");            
                          
            using (var fileStream = new StreamReader(assembly.GetManifestResourceStream(schemaName)))
            {
                // Parse problems go to Schema_ValidationEventHandler, so a schema error surfaces
                // as an XmlSchemaException from Create.
                schema = XmlSchema.Read(fileStream, Schema_ValidationEventHandler);                                       
            }
            
            var settings = new XmlReaderSettings();

            settings.ValidationType = ValidationType.Schema;
            // ProcessSchemaLocation lets schemaLocation hints in the document pull in schemas
            // besides the embedded one. ReportValidationWarnings sends warnings to the caller's
            // handler instead of suppressing them.
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessInlineSchema;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessSchemaLocation;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
            settings.Schemas = new XmlSchemaSet();
            settings.Schemas.Add(schema);
            settings.IgnoreComments = true;

            return settings;
        }        

        /// <summary>
        /// Warnings while reading the schema are ignored; any error is rethrown, ending Create.
        /// </summary>
        private void Schema_ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            if (e.Severity == XmlSeverityType.Warning)
                return;
                        
            throw new XmlSchemaException(e.Message, e.Exception);            
        }

        /// <summary>
        /// Returns the first manifest resource name ending with the given file name, so a namespace
        /// prefix on the resource name doesn't matter. For example, "report-scheme.xsd" doesn't
        /// match "report-personal-scheme.xsd", because the text before "-scheme.xsd" differs. If no
        /// resource matches, string.Empty is returned.
        /// </summary>
        private string GetSchemaName(string name)
        {
            string schemaName = string.Empty;

            foreach (var item in this.GetType().Assembly.GetManifestResourceNames())
            {
                if (item.EndsWith(name))
                {
                    schemaName = item;
                    break;
                }
            }

            return schemaName;            
        }
    }
}
