/*
 * Hands report work to either the legal or the personal helper class. Each overload pair is chosen
 * at compile time by which Информация_для_отчета_АУ type the caller holds, and it forwards
 * formatFileName and buildFnsFileDocument unchanged to FnsReportUtilLegal or
 * FnsReportUtilPersonal. validateByXsdScheme works apart from the rest and checks an already
 * serialized stream against the ReportFNS schema type.
 */
using System;
using System.Linq.Expressions;
using System.Xml;
using OBVEVO.DataExchange.DatamartExport;
using System.IO;
using GARTARO.FnsReportPreviewPersonal.Report.Legal;
using GARTARO.FnsReportPreviewPersonal.Report.Pesonal;
using GARTARO.FnsReportPreviewPersonal.Report;

namespace GARTARO.FnsReportPreviewPersonal
{
    namespace Report
    {
        public class FnsReportConverter
        {


            public static String formatFileName(GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ baseModel, bool N)
            {
                return FnsReportUtilLegal.formatFileName(baseModel, N);
            }

            public static String formatFileName(GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ baseModel, bool N)
            {
                return FnsReportUtilPersonal.formatFileName(baseModel, N);
            }

            /// <summary>
            /// Reports failure by returning the caught exception, of any kind, instead of throwing
            /// it; a null result means Validate finished without error.
            /// </summary>
            public static Exception validateByXsdScheme(Stream xmlStream)
            {
                try
                {
                    var validator = new OBVEVO.DataExchange.Xml.OperatingInfoXmlValidator();
                    validator.Validate(xmlStream, OBVEVO.DataExchange.DatamartExport.DatamartXmlTypes.ReportFNS);
                }
                catch(Exception e)
                {
                    return e;
                }
                return null;
            }

            public static Файл buildFnsFileDocument(GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ baseModel)
            {
                return FnsReportUtilPersonal.buildFnsFileDocument(baseModel);
            }
            public static Файл buildFnsFileDocument(GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ baseModel)
            {
                return FnsReportUtilLegal.buildFnsFileDocument(baseModel);
            }


        }
    }
}
