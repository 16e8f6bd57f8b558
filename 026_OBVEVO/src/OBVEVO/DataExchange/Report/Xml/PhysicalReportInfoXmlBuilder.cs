/*
 * Produces the XML bytes of the personal АУ report data. The procedure overload prepares the data
 * through ManagerReportData.PreparePersonal for the current local time. The data overload
 * serializes it with XmlSerializer into memory, checks it against the
 * DatamartXmlTypes.ReportPhysical schema and returns the bytes. Both public methods let
 * XmlSchemaException and XmlValidationResultException pass unchanged, and log and wrap every other
 * exception in a plain Exception with the same message.
 */
namespace OBVEVO.DataExchange.Report.Xml
{
    using System;
    using System.IO;
    using System.Text;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.Serialization;
    using log4net;
    using global::GARTARO.ReportPreviewPersonal.Report;
    using OBVEVO.DataExchange.DatamartExport;
    using OBVEVO.DataExchange.Exceptions;
    using OBVEVO.DataExchange.Xml;

    public class PhysicalReportInfoXmlBuilder
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(PhysicalReportInfoXmlBuilder));

        public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                var actualReportInfo =
                    ManagerReportData.PreparePersonal(manProcId, DateTime.Now);

                return CreateActualXmlForReport(actualReportInfo);
            }
            catch(Exception e)
            {
                // Rethrowing with 'throw;' keeps the original stack trace, so callers can tell
                // schema and validation failures apart from other errors.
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

        /// <summary>
        /// Serializes the given data and validates it against the ReportPhysical schema.
        /// </summary>
        public static byte[] CreateActualXmlForReport(Информация_для_отчета_АУ data)
        {
            try
            {
                using (var stream = WriteContentToStream(data))
                {
                    // Serialization leaves the position at the end, and the validator must read
                    // from the start.
                    stream.Position = 0;

                    // A schema failure only logs; validation errors reach the caller.
                    IsValidContent(stream);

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

        private static MemoryStream WriteContentToStream(Информация_для_отчета_АУ content)
        {
            // Output is UTF-8 without a byte order mark, with an XML declaration, indentation and
            // '\n' line breaks.
            var settings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };

            // The serializer is built for the runtime type, so a subclass of the data type is
            // serialized with its own members.
            var serializer = new XmlSerializer(content.GetType());

            var stream = new MemoryStream();

            // Disposing the writer flushes its output. CloseOutput keeps its default of false, so
            // the MemoryStream stays open and the caller owns it.
            using (var innerWriter = XmlWriter.Create(stream, settings))
            {
                serializer.Serialize(innerWriter, content);
            }

            return stream;
        }

        private static bool IsValidContent(Stream xmlContent)
        {

            // Only XmlSchemaException turns into false here; any other exception from the
            // validator reaches the caller.
            var validator = new OperatingInfoXmlValidator();

            try
            {
                validator.Validate(xmlContent, DatamartXmlTypes.ReportPhysical);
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
