/*
 * Checks an XML stream against an XSD embedded in the assembly, chosen by Phase. The helper finds
 * the resource whose name ends with the schema file name, reads it, and returns schema-validating
 * reader settings. The validator reads the stream to its end through those settings and collects
 * error-level events. It then throws one ValidationException carrying all of them. A faulty schema
 * file throws XmlSchemaException while the settings are built.
 */
using App.CreditorDemands;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Schema;

namespace OBVEVO.DataExchange.Xml
{
    public class OperatingInfoXmlValidator
    {
        static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(OperatingInfoXmlValidator));

        /// <summary>
        /// Список ошибок схемы
        /// </summary>
        private List<SchemaValidationError> _xmlSchemaExceptions;

        private OperatingInfoXmlValidatorHelper ValidatorHelper = new OperatingInfoXmlValidatorHelper();

        /// <summary>
        /// Валидирует xml на соответствие xsd схемы
        /// </summary>
        /// <param name="xmlStream">Входящий xml</param>
        /// <param name="xmlType">Тип схемы</param>
        public void Validate(Stream xmlStream, Phase xmlType)
        {
            // Reset on every call so that errors from an earlier document are not carried over.
            _xmlSchemaExceptions = new List<SchemaValidationError>();

            var settings = ValidatorHelper.GetReaderSettings(xmlType);

            // GetReaderSettings builds new settings on each call, so the handler is attached
            // exactly once per validation.
            settings.ValidationEventHandler += ValidateXmlErrorCallBack;

            // Reading every node is what triggers the validation events; the content itself is not
            // used. CloseInput defaults to false, so disposing the reader leaves the caller's
            // stream open.
            using (XmlReader reader = XmlReader.Create(xmlStream, settings))
            {
                while (reader.Read()) ;
            }
                        
            if(_xmlSchemaExceptions.Any())
            {
                throw new ValidationException("Ошибка при валидации XML по XSD схеме", _xmlSchemaExceptions);
            }
        }

        private void ValidateXmlErrorCallBack(object sender, ValidationEventArgs args)
        {
            // Only errors are collected. Warnings are reported because of
            // ReportValidationWarnings, but they fall into the default branch and are dropped.
            switch(args.Severity)
            {
                case XmlSeverityType.Error:
                    string elName = null;
                    // The name is read from the reader at the moment of the error, so it is the
                    // node being validated.
                    if (sender is XmlReader)
                    {
                        elName = (sender as XmlReader).Name;
                    }
                    _xmlSchemaExceptions.Add(new SchemaValidationError(args.Exception.Message, elName, args.Exception));                    
                    break;

                default:
                    
                    break;
            }
        }
    }

    internal class OperatingInfoXmlValidatorHelper
    {
        public XmlReaderSettings GetReaderSettings(Phase xmlType)
        {
            Assembly data_EFRS_Assembly = Assembly.GetExecutingAssembly();

            string resourceName = "";

            // Each Phase maps to one embedded XSD. An unmapped phase throws NotSupportedException
            // before any resource is opened.
            if (xmlType == Phase.Created)
                resourceName = GetResource("rtk-scheme-2.xsd");
            else if (xmlType == Phase.Started)
                resourceName = GetResource("report-scheme.xsd");
            else if (xmlType == Phase.Paused)
                resourceName = GetResource("rtt-scheme.xsd");
            else if (xmlType == Phase.Running)
                resourceName = GetResource("km-scheme-5.xsd");
            else if (xmlType == Phase.Stopped)
                resourceName = GetResource("report-personal-scheme.xsd");
            else if (xmlType == Phase.Finished)
                resourceName = GetResource("report-fns-scheme.xsd");
            else
                throw new System.NotSupportedException("Для заданного типа XML нет XSD");

            XmlSchema schema = null;
            using (StreamReader sr = new StreamReader(data_EFRS_Assembly.GetManifestResourceStream(resourceName)))
            {
                schema = XmlSchema.Read(sr, NotificateXmlSchemeError);
            }

            var settings = new XmlReaderSettings { ValidationType = ValidationType.Schema };
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessInlineSchema;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessSchemaLocation;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
            settings.Schemas = new XmlSchemaSet();
            settings.Schemas.Add(schema);
            settings.IgnoreComments = true;

            return settings;
        }

        /// <summary>
        /// Warnings while reading the XSD are ignored; any error aborts with XmlSchemaException,
        /// which the builder catches and wraps.
        /// </summary>
        private void NotificateXmlSchemeError(object sender, ValidationEventArgs e)
        {
            if (e.Severity == XmlSeverityType.Warning)
            {
                return;
            }

            throw new XmlSchemaException(e.Message, e.Exception);
        }

        /// <summary>
        /// Получение полного имени для подключения схемы из ресурсов
        /// </summary>
        /// <param name="resourceName"></param>
        /// <returns></returns>
        private string GetResource(string resourceName)
        {
            // Returns the first manifest resource name ending with the file name, in the order the
            // assembly lists them, or an empty string when none matches.
            string retVal = string.Empty;

            foreach (string name in GetType().Assembly.GetManifestResourceNames())
            {
                if (name.EndsWith(resourceName))
                {
                    retVal = name;
                    break;
                }
            }

            return retVal;
        }
    }
}
