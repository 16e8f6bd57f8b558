/*
 * Checks an XML stream against the XSD chosen for an export type, gathering every schema error
 * instead of stopping at the first. Validate resets a per-call error list, gets reader settings
 * from the schema provider and attaches its handler. It then reads the whole document and throws
 * one exception holding all gathered errors. The list is instance state shared by Validate and the
 * handler, so concurrent calls on one instance would reset and mix each other's errors.
 */
using log4net;
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.CaseBook.Exceptions;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Schema;

namespace OBVEVO.CaseBook.Xml
{
    public class OperatingInfoXmlValidator
    {
        private List<XmlValidateException> xmlValidateExceptions;

        public void Validate(Stream xmlStream, DatamartXmlTypes xmlType)
        {
            // Recreated on each call so errors from an earlier stream don't carry into this
            // result.
            xmlValidateExceptions = new List<XmlValidateException>();

            XmlReaderSettings settings = xsdSchemaProvider.Create(xmlType);
            settings.ValidationEventHandler += Settings_ValidationEventHandler;

            string name = string.Empty;
            using (XmlReader xmlReader = XmlReader.Create(xmlStream, settings))
            {
                // Reading to the end is what drives validation. Because a handler is attached,
                // validation errors go to the handler instead of being thrown by Read, so the loop
                // body stays empty.
                while (xmlReader.Read())
                {
                }                   
            }
                    
            if (xmlValidateExceptions.Any())
            {
                throw new XmlValidationResultException("Ошибка при валидации XML по XSD схеме", xmlValidateExceptions);        
            }
        }

        /// <summary>
        /// Only Error severity is recorded. Warnings, which reach here because the provider sets
        /// ReportValidationWarnings, are dropped. The element name comes from the reader's position
        /// when the error fires; it is null when the sender isn't an XmlReader.
        /// </summary>
        private void Settings_ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            if (e.Severity == XmlSeverityType.Error)
            {
                string once = null;
                if (sender is XmlReader)
                {
                    var xmlReader = sender as XmlReader;
                    once = xmlReader.Name;
                }

                xmlValidateExceptions.Add(new XmlValidateException(e.Exception.Message, once, e.Exception));
            }
        }

        private XmlSchemaProvider xsdSchemaProvider = new XmlSchemaProvider();
        private static ILog logger = LogManager.GetLogger(typeof(OperatingInfoXmlValidator));  
    }
}
