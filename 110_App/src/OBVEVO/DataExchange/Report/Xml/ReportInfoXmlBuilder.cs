/*
 * Produces XML bytes for the manager report, run through the XSD check, and can copy an embedded
 * XSD schema to disk. The Guid overload prepares Информация_для_отчета_АУ data through
 * ManagerReportData.Prepare as of now and passes it to the data overload. That overload serializes
 * with BuildXml, runs Validate on the same MemoryStream and returns the bytes. XmlSchemaException
 * and ValidationException are rethrown as they are. Any other exception is logged and wrapped in a
 * plain Exception. Every working member is static, so the public constructor builds an object with
 * no state.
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
   /// Построитель XML документа
   /// </summary>
   public class ReportInfoXmlBuilder
   {
       private static readonly ILog _log = LogManager.GetLogger(typeof (ReportInfoXmlBuilder));
       
       public ReportInfoXmlBuilder()
       {
       }

        /// <summary>
        /// Создание XML для отчета
        /// </summary>
        /// <param name="manProcId"></param>
        /// <returns></returns>
        public static byte[] CreateActualXmlForReport(Guid manProcId)
        {
            try
            {
                // The report data is prepared as of DateTime.Now at the time of the call.
                var reportData = global::GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(manProcId, DateTime.Now);
                return CreateActualXmlForReport(reportData);
            }
            catch (Exception exception)
            {
                // The bare throw keeps the original exception and its stack trace for these two
                // types.
                if (exception is XmlSchemaException)
                    throw;
                if (exception is App.CreditorDemands.ValidationException)
                    throw;

                // All remaining errors are logged, then wrapped with the original as
                // InnerException.
                _log.ErrorFormat("Ошибка при формировании актуальной XML для отчета АУ: {0}", exception);
                throw new Exception("Ошибка при формировании актуальной XML для отчета АУ", exception);
            }
        }

        /// <summary>
        /// Создание XML для отчета
        /// </summary>
        /// <param name="data">Данные для формирования</param>
        /// <returns>XML документ</returns>
        public static byte[] CreateActualXmlForReport(global::GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ data)
        {
            try
            {
                using (var stream = BuildXml(data))
                {
                    // The serializer left the stream at its end, so it is rewound for the
                    // validator.
                    stream.Position = 0;
                    // The bool result is discarded. An XSD failure is only logged inside Validate,
                    // so the bytes are still returned afterwards.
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
        /// Сохранение XSD схемы для отчета
        /// </summary>
        /// <param name="path">Путь к файлу</param>
        /// <param name="fileNameXSD">Имя файла схемы</param>
        public static void SaveXSDScheme(string path,string fileNameXSD = "report-scheme.xsd")
        {
            string resourceName=string.Empty;
            string[] arrAllFiles = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames();
            // The first resource whose name ends with fileNameXSD wins. With the default
            // "report-scheme.xsd", a resource named "x.actual-report-scheme.xsd" would also match
            // because only the suffix is compared.
            foreach (string file in arrAllFiles)
            {
                if (file.EndsWith(fileNameXSD))
                { 
                    resourceName = file; break;
                }
            }

            // With no match, resourceName stays empty when passed here. The target file is always
            // actual-report-scheme.xsd in path, whatever fileNameXSD is, and FileMode.Create
            // overwrites an existing file.
            using (Stream stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName))
            using (FileStream fileStream = new FileStream(System.IO.Path.Combine(path,"actual-report-scheme.xsd"), FileMode.Create))
            {
                // The resource stream is rewound, then its whole content is copied into the file.
                stream.Seek(0, SeekOrigin.Begin);
                stream.CopyTo(fileStream);
                fileStream.Close();
                stream.Close();
            }
        }
        /// <summary>
        /// Формирование документа
        /// </summary>
        /// <param name="data">Данные</param>
        /// <returns>Потоковые данные документа</returns>
        private static MemoryStream BuildXml(global::GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ data)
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

            // Using the runtime type means a subclass of the report data is serialized with its
            // extra members. A null data fails here with NullReferenceException.
            var serializer = new XmlSerializer(data.GetType());
            var xmlStream = new MemoryStream();
            // The writer is disposed before returning so its output is flushed into xmlStream. The
            // stream stays open for the caller, who owns it.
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
                // Phase.Started is passed here, unlike PhysicalReportInfoXmlBuilder, which passes
                // Phase.Stopped.
                выполнено_по_xsd.Validate(xmlStream, App.CreditorDemands.Phase.Started);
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
