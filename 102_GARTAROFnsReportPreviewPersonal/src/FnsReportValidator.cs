/*
 * Turns XML files or text into object models with XmlSerializer. The path methods log the path and
 * read the file through loadAmaXMLFromPath, which loads it into an XmlDocument and returns its
 * InnerXml. The string methods then deserialize that text into either Файл or the personal
 * Информация_для_отчета_АУ. Both path methods share that one loader.
 */
using System;
using System.Linq;
using System.Xml;

namespace GARTARO.FnsReportPreviewPersonal {
    namespace Report {
        public class FnsReportValidator
        {
            public static void valideFns()
            {


            }

            public static void valideAma()
            {

            }

            /// <summary>
            /// Malformed XML, or XML that does not match Файл, makes Deserialize throw, and the
            /// exception reaches the caller. A null xml argument fails when the StringReader is
            /// created.
            /// </summary>
            public static Файл fnsReportFromXml(String xml)
            {
                System.Xml.Serialization.XmlSerializer x = new System.Xml.Serialization.XmlSerializer(typeof(GARTARO.FnsReportPreviewPersonal.Файл));

                Файл ФайлСвед = null;
                using (System.IO.StringReader reader = new System.IO.StringReader(xml))
                {
                    ФайлСвед = (Файл)x.Deserialize(reader);
                }

                return ФайлСвед;
            }

            /// <summary>
            /// Follows the same pattern as loadAmaReportFromPath, but the deserialization target
            /// here is Файл.
            /// </summary>
            public static Файл fnsReportFromPath(string path)
            {
                System.Console.WriteLine("[FNS] model loaded from path:\n\r{0}\n", path);
                String value = loadAmaXMLFromPath(path);
                return fnsReportFromXml(value);
            }

            public static GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ loadAmaReport(String xml)
            {
                Console.WriteLine("[AMA] validation xml process started");
                System.Xml.Serialization.XmlSerializer x = new System.Xml.Serialization.XmlSerializer(typeof(GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ));
                GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ ФайлСвед = null;
                using (System.IO.StringReader reader = new System.IO.StringReader(xml))
                {
                    ФайлСвед = (GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ)x.Deserialize(reader);
                    Console.WriteLine("[AMA] xml and parsed");
                }

                return ФайлСвед;
            }


            public static GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ loadAmaReportFromPath(string path)
            {
                System.Console.WriteLine("[AMA] xml loaded from path:\n\r{0}\n", path);
                String value = loadAmaXMLFromPath(path);
                return loadAmaReport(value);
            }

            /// <summary>
            /// Setting XmlResolver to null before Load stops the document from fetching external
            /// DTDs or entities. A missing file or malformed XML makes Load throw.
            /// </summary>
            private static String loadAmaXMLFromPath(string path)
            {
                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                doc.XmlResolver = null;
                doc.Load(path);
                return doc.InnerXml;
            }

        }
    }
}
