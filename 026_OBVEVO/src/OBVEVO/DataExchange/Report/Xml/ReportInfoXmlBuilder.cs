/*
 * Produces the XML bytes of the АУ report data and can export the report XSD from the assembly's
 * embedded resources. The procedure overload prepares the data with ManagerReportData.Prepare for
 * the current local time and hands it to the data overload. That overload serializes the data into
 * memory, checks it against the DatamartXmlTypes.Report schema and returns the bytes.
 * XmlSchemaException and XmlValidationResultException pass through unchanged; any other exception
 * is logged and wrapped in a plain Exception.
 */
namespace OBVEVO.DataExchange.Report.Xml
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Text;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.Serialization;
    using log4net;
    using global::GARTARO.Data.CS.ManagerProcedure.Report;
    using OBVEVO.DataExchange.DatamartExport;
    using OBVEVO.DataExchange.Exceptions;
    using OBVEVO.DataExchange.Xml;

    public class ReportInfoXmlBuilder
    {
        private static readonly log4net.ILog Log = LogManager.GetLogger(typeof(ReportInfoXmlBuilder));
        public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                var actualReportInfo =
                    ManagerReportData.Prepare(manProcId, DateTime.Now);

                return CreateActualXmlForReport(actualReportInfo);
            }
            catch (Exception e)
            {
                // Rethrowing with 'throw;' keeps the original stack trace for the two
                // schema-related exception types.
                switch (e)
                {
                    case XmlSchemaException _:
                    case XmlValidationResultException _:
                        throw;
                }

                Log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", e);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", e);
            }
        }

        public static byte[] CreateActualXmlForReport(Информация_для_отчета_АУ data)
        {
            try
            {
                using (var stream = WriteContentToStream(data))
                {
                    // The validator reads from the current position, which serialization left at
                    // the end.
                    stream.Position = 0;
                    var is_valid = IsValidContent(stream);
                    stream.Position = 0;

                    return stream.ToArray();
                }
            }
            catch (Exception e)
            {
                switch (e)
                {
                    case XmlSchemaException _:
                    case XmlValidationResultException _:
                        throw;
                }

                Log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", e);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", e);
            }
        }

        public static void SaveXSDScheme(string path, string fileNameXSD = "report-scheme.xsd")
        {
            string resourceName = "";
            // Embedded resource names carry a namespace prefix, so only the suffix is compared,
            // and the first match wins.
            foreach (var i in Assembly.GetExecutingAssembly().GetManifestResourceNames())
            {
                if (i.EndsWith(fileNameXSD))
                {
                    resourceName = i;
                    break;
                }

            }
            using (var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName))
            {
                // The output name is fixed whatever fileNameXSD is, and FileMode.Create overwrites
                // an existing file in path.
                using (var fileStream = new System.IO.FileStream(Path.Combine(path, "actual-report-scheme.xsd"), System.IO.FileMode.Create))
                {
                    // Rewinds the resource stream so that the whole schema is copied.
                    stream.Seek(0, System.IO.SeekOrigin.Begin);

                    stream.CopyTo(fileStream);

                    fileStream.Close();
                    stream.Close();
                }

            }
        }

        private static MemoryStream WriteContentToStream(Информация_для_отчета_АУ content)
        {
            // Same output format as the personal builder: UTF-8 without a byte order mark, an XML
            // declaration, indentation and '\n' line breaks.
            var settings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };

            // The serializer is built for the runtime type of the data.
            var serializer = new XmlSerializer(content.GetType());
            var stream = new MemoryStream();
            // Disposing the writer flushes it into the stream, which stays open for the caller
            // because CloseOutput is left false.
            using (var innerWriter = XmlWriter.Create(stream, settings))
            {
                serializer.Serialize(innerWriter, content);
            }
            return stream;
        }

        private static bool IsValidContent(Stream xmlContent)
        {

            var validator = new OperatingInfoXmlValidator();
            // Only XmlSchemaException becomes false; other validator exceptions propagate to the
            // caller.
            try
            {
                validator.Validate(xmlContent, DatamartXmlTypes.Report);
            }
            catch (XmlSchemaException ex)
            {
                Log.Error("Данные для отчета АУ не прошли валидацию по XSD схеме", ex);
                return false;
            }
            return true;
        }
    }
}
