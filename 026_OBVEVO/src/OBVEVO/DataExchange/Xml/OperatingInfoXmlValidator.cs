/*
 * Validates an XML stream against the embedded XSD for a given DatamartXmlTypes value and reports
 * every schema error at once. Validate takes settings from SchemaSettingsFactory, hooks
 * ValidateEventHandler into them and reads the stream to its end so each node is checked. It
 * throws XmlValidationResultException if the handler collected anything.
 */
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Collections.Generic;
using log4net;
using App.EstateExport;
using OBVEVO.DataExchange.Exceptions;
using OBVEVO.DataExchange.DatamartExport;


namespace OBVEVO.DataExchange.Xml
{
    public class OperatingInfoXmlValidator
    {
        private static ILog logger = LogManager.GetLogger(typeof(OperatingInfoXmlValidator));

        /// <summary>
        /// Ошибки валидации
        /// </summary>
        private List<XmlValidateException> errors;
        private SchemaSettingsFactory schemaSettingsFactory = new SchemaSettingsFactory();

        /// <summary>
        /// Валидация XML с приходующей схемой
        /// </summary>
        /// <param name="xmlStream">XML в потоке</param>
        /// <param name="xmlType">Тип XML для выбора схемы</param>
        public void Validate(Stream xmlStream, DatamartXmlTypes xmlType)
        {
            // Reset on every call, so the list holds errors from the current stream only. Because
            // it is a shared field, one instance must not validate two streams at once.
            errors = new List<XmlValidateException>();

            var settings = schemaSettingsFactory.GetSchemaSettings(xmlType);
            settings.ValidationEventHandler += ValidateEventHandler;
            using (XmlReader r = XmlReader.Create(xmlStream, settings))
            {
                while (r.Read()) { }
            }

            if (errors.Any())
            {
                throw new XmlValidationResultException("Ошибка при валидации XML по XSD схеме", errors);
            }
        }

        private void ValidateEventHandler(object sender, ValidationEventArgs e)
        {
            // Warnings are dropped; for errors, the node name is taken from the reader when the
            // reader is the sender.
            if (e.Severity == XmlSeverityType.Error)
            {
                string problemNodeName = null;

                if (sender is XmlReader)
                {
                    var reader = sender as XmlReader;
                    problemNodeName = reader.Name;
                }

                errors.Add(new XmlValidateException(e.Exception.Message, problemNodeName, e.Exception));
            }
        }
    }
}
