using log4net;
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.CaseBook.Exceptions;
using OBVEVO.CaseBook.Xml;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using static GARTARO.ReportPreviewPersonal.Report;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Builds the XML for a manager report on an individual and validates it, as
    /// ReportInfoXmlBuilder does.
    /// </summary>
    public class PhysicalReportInfoXmlBuilder
    {
        static readonly ILog log = LogManager.GetLogger(typeof(PhysicalReportInfoXmlBuilder));

        /// <summary>
        /// Формирует XML для полей отчета АУ в физ. лице
        /// </summary>
        /// <param name="manProcId">ID ArbManagerProcedure</param>
        public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                // Report data is taken as of the current local time, so repeated calls can differ.
                var reportData = ManagerReportData.PreparePersonal(manProcId, DateTime.Now);
                return CreateActualXmlForReport(reportData);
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
        /// Формирует XML для полей отчета АУ в физ. лице
        /// </summary>
        /// <param name="data">Информация для отчета АУ в физ. лице</param>
        public static byte[] CreateActualXmlForReport(Информация_для_отчета_АУ data)
        {
            try
            {
                // The stream is disposed after ToArray. ToArray copies the whole buffer regardless
                // of Position.
                using (MemoryStream xmlStream = Serialize(data))
                {
                    xmlStream.Position = 0;

                    // A schema failure only logs; validation errors reach the caller.
                    Validate(xmlStream);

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
        /// Сериализация объекта
        /// </summary>
        /// <param name="dataObject">Информация для отчета АУ физ. лица</param>
        /// <returns>Объект MemoryStream</returns>
        private static MemoryStream Serialize(Информация_для_отчета_АУ dataObject)
        {
            // UTF-8 without a BOM, with a declaration and "\n" line breaks, so the output bytes
            // are the same on any machine.
            XmlWriterSettings settings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };

            var serializeContentInfoXml = new System.Xml.Serialization.XmlSerializer(dataObject.GetType());

            var resultStream = new MemoryStream();
            // Disposing the writer flushes it. The stream is read only after this block has
            // closed, otherwise the output could be truncated.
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
            // Validation uses the schema for personal-report datamarts.
            OperatingInfoXmlValidator validator = new OperatingInfoXmlValidator();
            try
            {
                // Данные для отчета АУ берем для датамартов отчетов.
                validator.Validate(stream, DatamartXmlTypes.ReportPhysical);
            }
            catch (XmlSchemaException e)
            {
                log.Error("Данные для отчета АУ не прошли валидацию по XSD схеме", e);
                return false;
            }

            return true;
        }
    }
}
