/*
 * Prepares data for upload to a datamart. TryBuildDataMartArchieve zips up to four XML sections,
 * chosen by the procedure's allow flags, and hashes the archive with MD5. It compares that hash
 * with the one stored on procedureInfo and returns the bytes only when the hash has changed,
 * storing the new hash. BuildDataMartUploadInfo then packs manager, debtor and procedure data with
 * the archive into an UploadInfo, copying the stored hash as the content hash, so it matches
 * zippedContent only when the archive step runs first. A validation failure in any section is
 * logged error by error and rethrown with the debtor name and case number.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Schema;
using static gartaro.datamart.Client;
using Exception = System.Exception;
using App.EstateExport;
using Ionic.Zip;
using OBVEVO.DataExchange.DatamartExport.Xml;
using OBVEVO.DataExchange.Exceptions;
using OBVEVO.DataExchange.Report.Xml;
using OBVEVO.DataExchange.Xml;
using OBVEVO.Domain.Debtor;

namespace OBVEVO.DataExchange.DatamartExport {
    public class ExportDataPrepare {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ExportDataPrepare));
        /// <summary>
        /// Производит инициализацию модели UploadInfo для инициализации запроса к витрине.
        /// </summary>
        /// <param name="amaVersion">Версия АУ</param>
        /// <param name="managerInfo">Сведения об управляющем</param>
        /// <param name="procedureInfo">Сведения о деле должника</param>
        /// <param name="zippedContent">Сформированный пакет данных</param>
        /// <returns></returns>
        public static UploadInfo BuildDataMartUploadInfo(string amaVersion, DataTransferManagerInfo managerInfo, DataTransferProcedureInfo procedureInfo, byte[] zippedContent) {
            // Debtor data is read from procedureInfo here, whereas TryBuildDataMartArchieve
            // receives it as a separate parameter.
            DebtorInfo debtorInfo = procedureInfo.DebtorInfo;
            var uploadInfo = new UploadInfo();
            uploadInfo.GartaroVersion = amaVersion;

            uploadInfo.manager = new Manager {
                name = managerInfo.FirstName,
                surname = managerInfo.LastName,
                patronymic = managerInfo.MiddleName,
                efrsb_number = managerInfo.ElrolorRegNum,
                GalteNorAccount = null,
                inn = managerInfo.Inn
            };

            uploadInfo.debtor = new Debtor {
                inn = debtorInfo.INN,
                name = debtorInfo.FullName,
                ogrn = debtorInfo.OGRN
            };

            // Only dashes are stripped, so "12-34" becomes "1234" while spaces stay. A null or
            // empty SNILS leaves snils unset.
            if (!string.IsNullOrEmpty(debtorInfo.SNILS)) {
                uploadInfo.debtor.snils = debtorInfo.SNILS.Replace("-", "");
            }
            
            uploadInfo.procedure = new Procedure {
                case_number = procedureInfo.CaseNo,
                type = procedureInfo.ProcType
            };
            
            uploadInfo.allow_ctb = procedureInfo.AllowCTB;
            uploadInfo.zipped_content = zippedContent;
            // This is the hash that TryBuildDataMartArchieve writes to procedureInfo when it
            // returns a new archive.
            uploadInfo.Content_hash = procedureInfo.DataMartFileHash;
            return uploadInfo;
        }

        /// <summary>
        /// Производит попытку сформировать архив с файлами выгрузки для витрины.
        /// Возвращает null, если новых данных для выгрузки не было.
        /// </summary>
        /// <param name="managerInfo">Сведения об управляющем</param>
        /// <param name="procedureInfo">Сведения о деле должника</param>
        /// <param name="debtorInfo">Сведения о должнике</param>
        /// <returns></returns>
        public static byte[] TryBuildDataMartArchieve(DataTransferManagerInfo managerInfo, DataTransferProcedureInfo procedureInfo, DebtorInfo debtorInfo) {
            try {
                // Every call uses the same temp file name. The Delete removes a file left by an
                // earlier call before the archive is written to that path, and File.Delete does
                // not throw when the file is missing.
                string zipFilePath = Path.Combine(Path.GetTempPath(), "procInfo.zip");

                File.Delete(zipFilePath);

                var zipFile = new ZipFile(zipFilePath);

                var allowRegistry = procedureInfo.AllowSendRegistryToDatamart;
                var allowReport = procedureInfo.AllowSendReportToDatamart;
                var allowSendCurrentClaims = procedureInfo.AllowSendRttToDatamart;
                var allowSendKmToDatamart = procedureInfo.AllowSendKmToDatamart;
                
                using (zipFile) {
                    // A section is added only when its allow flag is set. A validation failure is
                    // logged, then rethrown as an ApplicationException that carries the debtor and
                    // case number and holds the validation exception as its inner exception. The
                    // outer catch passes such exceptions on unchanged.
                    if (allowRegistry) {
                        var reestrBuilder = new OperatingInfoXmlBuilder();
                        try {
                            var content = reestrBuilder.BuildAndZipXml(procedureInfo.ManProcID);
                            zipFile.AddEntry("registry.xml", content);
                        } catch (XmlValidationResultException exception) {
                            LogXmValidationResultError(procedureInfo, exception, "РТК");
                            throw new ApplicationException(
                                string.Format(
                                    "Произошла ошибка при проверке данных РТК для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                    debtorInfo.FullName, procedureInfo.CaseNo),
                                exception);
                        }
                    }
                    
                    if (allowSendCurrentClaims) {
                        var currentClaimsBuilder = new CurrentClaimsInfoBuilder();
                        try {
                            var currentClaimsBuilderXml = currentClaimsBuilder.CreateXml(
                                procedureInfo.ManProcID);
                            zipFile.AddEntry("current_claims.xml", currentClaimsBuilderXml);
                        } catch (XmlValidationResultException exception) {
                            LogXmValidationResultError(procedureInfo, exception, "ТТ");
                            throw new ApplicationException(
                                string.Format(
                                    "Произошла ошибка при проверке данных ТТ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                    debtorInfo.FullName, procedureInfo.CaseNo),
                                exception);
                        }
                    }
                    
                    if (allowSendKmToDatamart) {
                        var kmBuilder = new EstateXmlExporter();
                        try {
                            var kmBuilderXml = kmBuilder.ExportXml(procedureInfo.ManProcID);
                            zipFile.AddEntry("km.xml", kmBuilderXml);
                        } catch (XmlValidationResultException exception) {
                            LogXmValidationResultError(procedureInfo, exception, "КМ");
                            throw new ApplicationException(
                                string.Format(
                                    "Произошла ошибка при проверке данных КМ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                    debtorInfo.FullName, procedureInfo.CaseNo),
                                exception);
                        }
                    }
                    
                    if (allowReport) {
                        try {
                            var reportBuilderXml = (byte[]) null;
                            // Procedure types listed in personProcedureTypes use
                            // PhysicalReportInfoXmlBuilder. A null or empty ProcType, or any other
                            // value, uses ReportInfoXmlBuilder.
                            if (!string.IsNullOrEmpty(procedureInfo.ProcType) && ExportDataPrepare.personProcedureTypes.Contains(procedureInfo.ProcType))
                                reportBuilderXml = PhysicalReportInfoXmlBuilder.CreateActualXmlForReport(procedureInfo.ManProcID);
                            else
                                reportBuilderXml = ReportInfoXmlBuilder.CreateActualXmlForReport(
                                    procedureInfo.ManProcID);
                            zipFile.AddEntry("report.xml", reportBuilderXml);
                        } catch (XmlValidationResultException exception) {
                            LogXmValidationResultError(procedureInfo, exception, "по отчету АУ");
                            throw new ApplicationException(
                                string.Format(
                                    "Произошла ошибка при проверке данных отчёта АУ для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                                    debtorInfo.FullName, procedureInfo.CaseNo),
                                exception);
                        }
                    }
                    // Every entry gets one fixed time, so unchanged sections give the same bytes and
                    // hash as the last archive did.
                    var entryTime = new DateTime(1980, 1, 1);
                    foreach (var entry in zipFile.Entries)
                        entry.SetEntryTimes(entryTime, entryTime, entryTime);
                    // Save writes the archive to zipFilePath. The bytes are read only after the
                    // using block has disposed the ZipFile.
                    zipFile.Save();
                }
                // If anything throws before this point, the temp file stays on disk until the next
                // call deletes it.
                var fileContent = File.ReadAllBytes(zipFilePath);
                File.Delete(zipFilePath);

                // An unchanged hash means there is nothing new to send, so null is returned and
                // the stored hash is kept. Otherwise the new hash is written to procedureInfo
                // before returning, and BuildDataMartUploadInfo later reads it. With all four
                // flags off the archive has no entries, but it is compared and returned in the
                // same way.
                var asHash = BuildMd5Checksum(fileContent);
                if (asHash == procedureInfo.DataMartFileHash) {
                    return null;
                }
                
                procedureInfo.DataMartFileHash = asHash;
                return fileContent;
            } catch (XmlSchemaException exception) {
                throw new Exception(
                    string.Format("Произошла ошибка при проверке данных для отправки на витрину.\r\n    Должник: {0}\r\n    Номер дела: {1}",
                        debtorInfo.FullName, procedureInfo.CaseNo),
                    exception);
            } catch (ApplicationException exception) {
                // Only ApplicationExceptions from the section handlers above, which carry an inner
                // XmlValidationResultException, are rethrown as they are, since their errors are
                // already logged. Any other ApplicationException is logged and wrapped like the
                // general case.
                if (exception.InnerException != null &&
                    exception.InnerException is XmlValidationResultException) {
                    throw;
                }
                var message = $"Подготовка данных на витрину: {exception.Message}";
                log.Error(message, exception);
                throw new Exception(
                    string.Format("Произошла ошибка при подготовке данных для отправки на витрину. \r\n    Должник: {0}\r\n    Номер дела: {1}",
                        debtorInfo.FullName, procedureInfo.CaseNo),
                    exception);
            } catch (Exception exception) {
                // Everything else, including IO errors on the temp file, is logged with its
                // message and wrapped.
                var message = $"Подготовка данных на витрину: {exception.Message}";
                log.Error(message, exception);
                throw new Exception(
                    string.Format("Произошла ошибка при подготовке данных для отправки на витрину. \r\n    Должник: {0}\r\n    Номер дела: {1}",
                        debtorInfo.FullName, procedureInfo.CaseNo),
                    exception);
            }
        }

        /// <summary>
        /// Writes one log entry per validation error, reusing one StringBuilder that is cleared at
        /// the start of each pass. The element-name line appears only when the error has an
        /// ElementName.
        /// </summary>
        private static void LogXmValidationResultError(DataTransferProcedureInfo procedureInfo, XmlValidationResultException validationEx, string documentDescription) {
            var debtorInfo = procedureInfo.DebtorInfo;
            var infoBuilder = new StringBuilder();
            foreach (var error in validationEx.Errors) {
                infoBuilder.Clear();
                infoBuilder.AppendFormat("Ошибка валидации XML {0}. Сведения:\r\n", documentDescription);
                infoBuilder.AppendFormat("Должник: {0} {1},\r\n", debtorInfo.FullName, procedureInfo.ProcType);
                infoBuilder.AppendFormat("Номер дела: {0},\r\n", procedureInfo.CaseNo);
                infoBuilder.AppendFormat("Строка: {0},\r\n", error.ValidationException.LineNumber);
                infoBuilder.AppendFormat("Позиция: {0},\r\n", error.ValidationException.LinePosition);

                if (error.ElementName != null)
                    infoBuilder.AppendFormat("Наименование элемента: <{0}>,\r\n", error.ElementName);

                infoBuilder.AppendFormat("Сообщение об ошибке: \"{0}\"\r\n", error.Message);
                
                log.Error(infoBuilder.ToString());
            }
        }

        /// <summary>
        /// Hex-encodes the MD5 digest in upper case and pads bytes below 16 with a leading zero.
        /// Byte 10 gives "0A" and byte 200 gives "C8", so the 16-byte digest always yields 32
        /// characters.
        /// </summary>
        private static string BuildMd5Checksum(byte[] fileContent) {
            MD5 md5 = new MD5CryptoServiceProvider();

            string value = md5.ComputeHash(fileContent).Aggregate(string.Empty,
                (current, b) => current + string.Format(b > 15 ? "{0}" : "0{0}", b.ToString("X")));

            return value;
        }
        
        /// <summary>
        /// ProcType values that select PhysicalReportInfoXmlBuilder. Contains compares whole
        /// strings with default equality.
        /// </summary>
        private static string[] personProcedureTypes = new[] {
            "РИ",
            "РД", 
            "УД"
        };
    }
}
