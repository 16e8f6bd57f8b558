/*
 * Packs a procedure's outgoing sections into a zip archive and wraps it with manager, debtor and
 * procedure details for upload through the datamart client. TryBuildDataMartArchieve adds one XML
 * entry for each section the procedure allows. It hashes the archive and returns null when the
 * hash equals the one stored on the procedure; otherwise it stores the new hash and returns the
 * bytes. BuildDataMartUploadInfo copies that stored hash into the upload next to the content, so
 * calling it after a successful build keeps hash and content in step. Validation failures are
 * logged error by error and surfaced as exceptions naming the debtor and case number.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Schema;
using Ionic.Zip;
using OBVEVO.CaseBook.Exceptions;
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Domain.Debtor;
using static gartaro.datamart.Client;
using Exception = System.Exception;
using Manager = gartaro.datamart.Client.Manager;
using OBVEVO.DataExchange;

namespace OBVEVO.CaseBook.DatamartExport
{
    public class ExportDataPrepare {
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(ExportDataPrepare));
        /// <summary>
        /// Procedure type codes whose report section goes through PhysicalReportInfoXmlBuilder; any
        /// other or empty type uses ReportInfoXmlBuilder.
        /// </summary>
        private static string[] physic_proc_types = { "РИ", "РД", "УД" };
        /// <summary>
        /// Maps the transfer info onto a datamart UploadInfo without checking it. zippedContent is
        /// attached as given, and Content_hash is read from procedureInfo rather than computed from
        /// those bytes.
        /// </summary>
        public static UploadInfo BuildDataMartUploadInfo(string amaVersion, DataTransferManagerInfo managerInfo,
              DataTransferProcedureInfo procedureInfo, byte[] zippedContent) {
            var ManBrotDomain = managerInfo.GaltenorDomain;
            var ManBrotPass = managerInfo.GaltenorPassword;
            var ManBrotEmail = managerInfo.GaltenorEmail;

            var debtorInfo = procedureInfo.DebtorInfo;

            UploadInfo uploadInfo = new UploadInfo();
            uploadInfo.GartaroVersion = amaVersion;

            uploadInfo.manager = new Manager() {
                name = managerInfo.FirstName,
                surname = managerInfo.LastName,
                patronymic = managerInfo.MiddleName,

                efrsb_number = managerInfo.ElrolorRegNum,
                GalteNorAccount = null,
                inn = managerInfo.Inn
            };

            uploadInfo.debtor = new Debtor() {
                inn = debtorInfo.INN,
                name = debtorInfo.FullName,
                ogrn = debtorInfo.OGRN
            };
            // SNILS is sent with hyphens stripped, e.g. "12-34" becomes "1234"; a null or empty
            // SNILS leaves the field unset.
            if (!string.IsNullOrEmpty(debtorInfo.SNILS))
                uploadInfo.debtor.snils = debtorInfo.SNILS.Replace("-", "");

            uploadInfo.procedure = new Procedure() {
                case_number = procedureInfo.CaseNo,
                type = procedureInfo.ProcType
            };

            uploadInfo.allow_ctb = procedureInfo.AllowCTB;

            uploadInfo.zipped_content = zippedContent;

            uploadInfo.Content_hash = procedureInfo.DataMartFileHash;

            //подготавливаем доступ к АМЫ бротечу
            if (!string.IsNullOrEmpty(ManBrotDomain) &&
                !string.IsNullOrEmpty(ManBrotEmail) &&
                !string.IsNullOrEmpty(ManBrotPass) &&
                managerInfo.AllowGaltenorOffert &&
                procedureInfo.AllowCTB) {
                // The account stays null, as set in the initializer above, unless domain, email
                // and password are all non-empty and both the manager's offer flag and the
                // procedure's AllowCTB are true.
                uploadInfo.manager.GalteNorAccount = new GalteNorAccount() {
                    domain_name = managerInfo.GaltenorDomain,
                    login = managerInfo.GaltenorEmail,
                    password = managerInfo.GaltenorPassword
                };
            }


            return uploadInfo;
        }

        /// <summary>
        /// Returns the archive bytes, or null when they hash the same as
        /// procedureInfo.DataMartFileHash, which callers can take to mean nothing new to send. The
        /// hash on procedureInfo is updated only on the non-null path, so an unchanged or failed
        /// build leaves it as it was.
        /// </summary>
        public static byte[] TryBuildDataMartArchieve(DataTransferManagerInfo managerInfo,
                                                    DataTransferProcedureInfo procedureInfo, DebtorInfo debtorInfo) {

            // The archive is built in a fixed file under the temp folder, then read back and
            // removed; deleting first means no file left from an earlier run is reused.
            string archivePath = Path.Combine(Path.GetTempPath(), "procInfo.zip");
            try {
                File.Delete(archivePath);

                ZipFile zip = new ZipFile(archivePath);

                bool do_registry = procedureInfo.AllowSendRegistryToDatamart;
                bool do_report = procedureInfo.AllowSendReportToDatamart;
                bool do_rtt = procedureInfo.AllowSendRttToDatamart;
                bool do_km = procedureInfo.AllowSendKmToDatamart;
                // Each section below is added only when its flag is set; with all four flags off
                // the code still goes on to save, hash and compare the archive.
                using (zip) {
                    //для РТК
                    if (do_registry) {
                        OperatingInfoXmlBuilder operInfoXmlBuilder = new OperatingInfoXmlBuilder();
                        try {
                            byte[] operInfoXmlData = operInfoXmlBuilder.BuildAndZipXml(procedureInfo.ManProcID);
                            zip.AddEntry("registry.xml", operInfoXmlData);
                        } catch (XmlValidationResultException vrTTException) {
                            // The failure is logged error by error and rethrown as an
                            // ApplicationException wrapping it, so the outer handler passes it on
                            // unchanged with this section-specific message.
                            LogValidationException(procedureInfo, vrTTException, "РТК");
                            throw new ApplicationException(
                                string.Format("Произошла ошибка при проверке данных РТК для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                debtorInfo.FullName, procedureInfo.CaseNo), vrTTException);
                        }
                    }

                    if (do_rtt) {
                        CurrentClaimsInfoBuilder oXmlBuilder = new CurrentClaimsInfoBuilder();
                        try {
                            byte[] operInfoXmlData = oXmlBuilder.CreateXml(procedureInfo.ManProcID);
                            zip.AddEntry("current_claims.xml", operInfoXmlData);
                        } catch (XmlValidationResultException vrTTException) {
                            LogValidationException(procedureInfo, vrTTException, "ТТ");
                            throw new ApplicationException(
                                string.Format("Произошла ошибка при проверке данных ТТ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                debtorInfo.FullName, procedureInfo.CaseNo), vrTTException);
                        }
                    }

                    if (do_km) {
                        var oXmlBuilder = new Km_XmlBuilder();
                        try {
                            byte[] operInfoXmlData = oXmlBuilder.GetXml(procedureInfo.ManProcID);
                            zip.AddEntry("km.xml", operInfoXmlData);
                        } catch (XmlValidationResultException vrKmXmlException) {
                            LogValidationException(procedureInfo, vrKmXmlException, "КМ");
                            throw new ApplicationException(
                                string.Format("Произошла ошибка при проверке данных КМ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                debtorInfo.FullName, procedureInfo.CaseNo), vrKmXmlException);
                        }
                    }

                    if (do_report) {
                        try {
                            byte[] operInfoXmlData = null;
                            // An empty ProcType, or one not in physic_proc_types, falls to the
                            // general report builder.
                            if (!string.IsNullOrEmpty(procedureInfo.ProcType) && physic_proc_types.Contains(procedureInfo.ProcType))
                                    operInfoXmlData = PhysicalReportInfoXmlBuilder.CreateActualXmlForReport(procedureInfo.ManProcID);
                            else
                                operInfoXmlData = ReportInfoXmlBuilder.CreateActualXmlForReport(procedureInfo.ManProcID);
                            zip.AddEntry("report.xml", operInfoXmlData);
                        }
                        catch (XmlValidationResultException vrAuReportXmlException) {
                            LogValidationException(procedureInfo, vrAuReportXmlException, "по отчету АУ");
                            throw new ApplicationException(
                                string.Format("Произошла ошибка при проверке данных отчёта АУ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                debtorInfo.FullName, procedureInfo.CaseNo), vrAuReportXmlException);
                        }
                    }

                    // Every entry gets one fixed time, so unchanged sections give the same bytes and
                    // hash as the last archive did.
                    var entryTime = new DateTime(1980, 1, 1);
                    foreach (var entry in zip.Entries)
                        entry.SetEntryTimes(entryTime, entryTime, entryTime);
                    // Saving inside the using block writes the file before the zip is disposed and
                    // the file is read back below.
                    zip.Save();
                }

                byte[] zippedContent = File.ReadAllBytes(archivePath);

                File.Delete(archivePath);

                string newHash = GetArchiveHash(zippedContent);

                // Equal hashes mean the sections produced identical bytes, which depends on the
                // fixed entry times set above.
                if (newHash == procedureInfo.DataMartFileHash){
                    return null;
                }

                procedureInfo.DataMartFileHash = newHash;
                return zippedContent;
            }
            catch (XmlSchemaException xmlEx) {
                // Schema errors raised outside the per-section handlers get a general validation
                // message with the debtor and case number.
                throw new Exception(
                                 string.Format(
                                     "Произошла ошибка при проверке данных для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                     debtorInfo.FullName, procedureInfo.CaseNo), xmlEx);
            }
            catch (ApplicationException xmlEx) {
                // Wrapped validation failures from the section handlers are rethrown as they are,
                // keeping their message. Any other ApplicationException is logged and wrapped.
                // Exceptions thrown from this catch are not caught by the Exception handler below,
                // since sibling catch clauses never catch each other's throws.
                if (xmlEx.InnerException != null && xmlEx.InnerException is XmlValidationResultException) {
                    throw;
                } else {
                    string message = string.Format("Подготовка данных на витрину: {0}", xmlEx.Message);
                    _logger.Error(message, xmlEx);
                    throw new Exception(
                                 string.Format(
                                     "Произошла ошибка при подготовке данных для отправки на витрину. \r\n    Должник: {0}\r\n    Номер дела: {1}",
                                     debtorInfo.FullName, procedureInfo.CaseNo), xmlEx);
                }
            }
            catch (Exception ex) {
                // Any other failure, including file and zip errors, is logged and wrapped with the
                // debtor and case number.
                string message = string.Format("Подготовка данных на витрину: {0}", ex.Message);
                _logger.Error(message, ex);
                throw new Exception(
                                 string.Format(
                                     "Произошла ошибка при подготовке данных для отправки на витрину. \r\n    Должник: {0}\r\n    Номер дела: {1}",
                                     debtorInfo.FullName, procedureInfo.CaseNo), ex);

            }

        }

        /// <summary>
        /// Writes one log entry per error in the validation exception, each repeating the section
        /// label, debtor, procedure type and case number. The builder is cleared on each pass so
        /// entries do not accumulate, and the element line is left out when ElementName is null.
        /// </summary>
        private static void LogValidationException(DataTransferProcedureInfo procInfo, XmlValidationResultException vrReestrException, string label) {
            var debtor = procInfo.DebtorInfo;
            StringBuilder sb = new StringBuilder();
            foreach (var exception in vrReestrException.Errors) {
                sb.Clear();
                sb.AppendFormat("Ошибка валидации XML {0}. Сведения:\r\n", label);
                sb.AppendFormat("Должник: {0} {1},\r\n", debtor.FullName, procInfo.ProcType);
                sb.AppendFormat("Номер дела: {0},\r\n", procInfo.CaseNo);
                sb.AppendFormat("Строка: {0},\r\n", exception.ValidationException.LineNumber);
                sb.AppendFormat("Позиция: {0},\r\n", exception.ValidationException.LinePosition);
                if (exception.ElementName != null)
                    sb.AppendFormat("Наименование элемента: <{0}>,\r\n", exception.ElementName);
                sb.AppendFormat("Сообщение об ошибке: \"{0}\"\r\n", exception.Message);

                _logger.Error(sb.ToString());
            }
        }

        /// <summary>
        /// Расчет MD5-хэш для архива 
        /// </summary>
        private static string GetArchiveHash(byte[] zippedContent) {
            MD5 md5 = new MD5CryptoServiceProvider();

            byte[] hash = md5.ComputeHash(zippedContent);

            // Formats the digest as uppercase hex with two characters per byte, 32 in all. Bytes
            // up to 15 get a leading zero, so 10 gives "0A" and 171 gives "AB".
            string hex = hash.Aggregate(string.Empty,
                (acc, b) => acc + string.Format(b > 15 ? "{0}" : "0{0}", b.ToString("X")));
            return hex;
        }
    }
}
