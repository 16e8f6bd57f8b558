/*
 * Produces the XML bytes of a manager report and checks them against the report schema, and can
 * also copy an embedded report XSD into a folder. The Guid overload gathers report data as of the
 * current moment and hands it to the data overload, which serializes into a memory stream,
 * validates that stream and returns its bytes. Schema and validation exceptions pass to the caller
 * unchanged, while any other failure is logged and rethrown wrapped, with the original as its
 * inner exception.
 */
using GARTARO.Data.CS;
using log4net;
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.CaseBook.Exceptions;
using OBVEVO.CaseBook.Xml;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using static GARTARO.Data.CS.ManagerProcedure.Report;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class ReportInfoXmlBuilder
    {
        static readonly ILog log = LogManager.GetLogger(typeof(ReportInfoXmlBuilder));

        /// <summary>
        /// Формирует XML для полей отчета АУ
        /// </summary>
        /// <param name="manProcId">ID ArbManagerProcedure</param>
        public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                var reportData = ManagerReportData.Prepare(manProcId, DateTime.Now);
                return CreateActualXmlForReport(reportData);
            }
            catch (Exception e) when (e is XmlSchemaException || e is XmlValidationResultException)
            {
                // A bare throw keeps the original exception and stack trace, so callers can tell
                // schema problems from other failures.
                throw;
            }
            catch (Exception e)
            {
                log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", e);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", e);
            }
        }

        /// <summary>
        /// Формирует XML для полей отчета АУ
        /// </summary>
        /// <param name="data">Информация для отчета АУ</param>
        public static byte[] CreateActualXmlForReport(Информация_для_отчета_АУ data)
        {
            try
            {
                // A null data object makes GetType inside Serialize throw, and the general catch
                // below logs and wraps that.
                using (MemoryStream xmlStream = Serialize(data))
                {
                    // Serialization leaves the stream at its end, so it is rewound for the
                    // validator to read the document from the start.
                    xmlStream.Position = 0;

                    // Validate turns an XmlSchemaException into a logged false that is not acted
                    // on, so the bytes are still returned; other exceptions from the validator
                    // reach the catch clauses.
                    Boolean e = Validate(xmlStream);

                    xmlStream.Position = 0;

                    return xmlStream.ToArray();
                }
            }
            catch (Exception e) when (e is XmlSchemaException || e is XmlValidationResultException)
            {
                throw;
            }
            catch (Exception e)
            {
                log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", e);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", e);
            }
        }

        /// <summary>
        /// Сохранить xsd схему.
        /// </summary>
        /// <param name="path">Путь к папке отчета, куда сохранять xsd.</param>
        /// <param name="fileNameXSD">Имя файла xsd отчета АУ (F4099). По умолчанию "report-scheme.xsd".</param>
        public static void SaveXSDScheme(string path, string fileNameXSD = "report-scheme.xsd")
        {
            string resource = string.Empty;
            // The first resource name ending with fileNameXSD is taken; a name ending in
            // actual-report-scheme.xsd also ends with the default report-scheme.xsd, so manifest
            // order decides between such names.
            foreach (string item in Assembly.GetExecutingAssembly().GetManifestResourceNames()) 
            {
                if (item.EndsWith(fileNameXSD))
                {
                    resource = item;
                    break;
                }
            }

            // Актуальная схема отчета АУ всегда с названием файла actual-report-scheme.xsd 
            // т.к этот xsd используется для проверки при обработке отчетов АУ
            using (Stream resourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resource))
            using (FileStream xsdFilestream = new FileStream(Path.Combine(path, "actual-report-scheme.xsd"), FileMode.Create))
            {
                // The copy always lands in actual-report-scheme.xsd whatever fileNameXSD is, and
                // FileMode.Create replaces any file already there.
                resourceStream.Seek(0, SeekOrigin.Begin);
                resourceStream.CopyTo(xsdFilestream);
                xsdFilestream.Close();
                resourceStream.Close();
            }
        }

        /// <summary>
        /// Сериализация объекта
        /// </summary>
        /// <param name="dataObject">Информация для отчета АУ</param>
        /// <returns>Объект MemoryStream</returns>
        private static MemoryStream Serialize(Информация_для_отчета_АУ dataObject)
        {
            // Indented output with "\n" line breaks, an XML declaration and UTF-8 without a byte
            // order mark.
            XmlWriterSettings settings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };

            var serializeContentInfoXml = new System.Xml.Serialization.XmlSerializer(dataObject.GetType());

            var resultStream = new MemoryStream();
            // Disposing the writer flushes it into the stream; with the default CloseOutput of
            // false the memory stream stays open and the caller must dispose it.
            using (XmlWriter writer = XmlWriter.Create(resultStream, settings))
            {
                serializeContentInfoXml.Serialize(writer, dataObject);
            }

            return resultStream;
        }

        /// <summary>
        /// Валидация XML
        /// </summary>
        /// <param name="stream">Поток сообщения</param>
        private static bool Validate(Stream stream)
        {
            OperatingInfoXmlValidator validator = new OperatingInfoXmlValidator();
            try
            {
                // Данные для отчета АУ берем для датамартов отчетов.
                validator.Validate(stream, DatamartXmlTypes.Report);
            }
            catch (XmlSchemaException e)
            {
                // The schema failure is only logged here; the caller receives false instead of the
                // exception.
                log.Error("Данные для отчета АУ не прошли валидацию по XSD схеме", e);
                return false;
            }

            return true;
        }
    }
}
