/*
 * Turns a procedure report into UTF-8 XML bytes that have been run through the XSD check. The Guid
 * overload builds a BankCards.ProcedureReport for the current time and hands it to the data
 * overload. That overload serializes the report with BuildXml, runs Validate over the same
 * MemoryStream and returns its bytes. Both public methods pass XmlSchemaException and
 * App.CreditorDemands.ValidationException on unchanged. Every other exception is logged and
 * rethrown as a plain Exception whose InnerException is the original.
 */
namespace OBVEVO.DataExchange.Report.Xml
{
    using log4net;
    using System;
    using System.IO;
    using System.Text;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.Serialization;
    using OBVEVO.DataExchange.Xml;

   /// <summary>
   /// Построитель XML  для отчета физ.АУ
   /// </summary>
   public class PhysicalReportInfoXmlBuilder
   {
       private static readonly ILog _log = LogManager.GetLogger(typeof (PhysicalReportInfoXmlBuilder));

       public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                // DateTime.Now is read once per call, so the report reflects the moment of the
                // request.
                var reportData = BankCards.ReportBuilder.CreateReportById(manProcId, DateTime.Now);
                return CreateActualXmlForReport(reportData);
            }
            catch (Exception exception)
            {
                // The bare throw keeps the original stack trace, so callers can catch the schema
                // and validation types directly.
                if (exception is XmlSchemaException)
                    throw;
                if (exception is App.CreditorDemands.ValidationException)
                    throw;

                // Other errors are logged with the full exception text before being wrapped.
                _log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", exception);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", exception);
            }
        }

        /// <summary>
        /// Создание XML для отчета
        /// </summary>
        /// <param name="data">Данные для формирования</param>
        /// <returns>XML документ</returns>
        public static byte[] CreateActualXmlForReport(BankCards.ProcedureReport data)
        {
            try
            {
                using (var stream = BuildXml(data))
                {
                    // BuildXml leaves the stream positioned at its end after writing; rewinding
                    // lets the validator read from the first byte.
                    stream.Position = 0;
                    // A schema failure only logs; validation errors reach the caller.
                    Validate(stream);
                    stream.Position = 0;
                    return stream.ToArray();
                }
            }
            catch (Exception exception)
            {
                if (exception is XmlSchemaException)
                    throw;
                if (exception is App.CreditorDemands.ValidationException)
                    throw;

                _log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", exception);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", exception);
            }
        }

        /// <summary>
        /// Формирование документа
        /// </summary>
        /// <param name="data">Данные</param>
        /// <returns>Потоковые данные документа</returns>
        private static MemoryStream BuildXml(BankCards.ProcedureReport data)
        {
            // Output is indented, uses LF line ends, keeps the XML declaration and is UTF-8
            // without a byte-order mark.
            var s = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };

            // The serializer is built for the runtime type, so a derived report type is written
            // with its own members. A null data throws NullReferenceException here.
            var serializer = new XmlSerializer(data.GetType());
            var xmlStream = new MemoryStream();
            // Disposing the writer flushes everything into xmlStream, which stays open; the
            // caller's using disposes it.
            using (var writer = System.Xml.XmlWriter.Create(xmlStream, s))
            {
                serializer.Serialize(writer, data);
            }
            return xmlStream;
        }

        /// <summary>
        /// Валидация документа
        /// </summary>
        /// <param name="xmlStream"></param>
        /// <returns></returns>
        private static bool Validate(Stream xmlStream)
        {
            var выполнено_по_xsd = new OperatingInfoXmlValidator();
            try
            {
                // This builder passes Phase.Stopped, while ReportInfoXmlBuilder passes
                // Phase.Started.
                выполнено_по_xsd.Validate(xmlStream, App.CreditorDemands.Phase.Stopped);
            }
            catch (XmlSchemaException ex)
            {
                _log.Error("Данные для отчета АУ не прошли валидацию по XSD схеме", ex);
                return false;
            }
            return true;
        }
    }
}
