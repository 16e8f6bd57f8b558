/*
 * Builds a zip archive of up to four XML sections for a procedure, then an upload descriptor that
 * carries the archive. BuildZipArchive writes each enabled section into a temporary zip file and
 * reads the bytes back. It hashes those bytes and compares the hash with the one stored on the
 * procedure. When they match it returns null; otherwise it stores the new hash on the procedure
 * and returns the bytes. BuildUploadInfo copies manager, debtor and procedure data, the bytes and
 * procedure.DataMartFileHash into the descriptor, so it picks up the new hash only when called
 * after BuildZipArchive.
 */
using System;
using System.Linq;
using System.Text;
using App.Resources;

namespace App.CreditorDemands
{
    public class DatamartUploader
    {
        /* Формирует почти готовый общепроцедурный info файл. */
        public static gartaro.datamart.Client.UploadInfo BuildUploadInfo(string amaVersion,
            OBVEVO.DataExchange.DataTransferManagerInfo manager,
            OBVEVO.DataExchange.DataTransferProcedureInfo procedure, byte[] zippedContent)
        {
            // The debtor here comes from procedure.DebtorInfo, not from a parameter as in
            // BuildZipArchive.
            var debtor = procedure.DebtorInfo;
            gartaro.datamart.Client.UploadInfo info = new gartaro.datamart.Client.UploadInfo();
            info.AmaVersion = amaVersion;
            info.manager = new gartaro.datamart.Client.Manager
            {
                name = manager.FirstName,
                surname = manager.LastName,
                patronymic = manager.MiddleName,
                efrsb_number = manager.ElrolorRegNum,
                GalteNorAccount = null,
                inn = manager.Inn
            };

            info.debtor = new gartaro.datamart.Client.Debtor
            {
                inn = debtor.INN,
                name = debtor.FullName,
                ogrn = debtor.OGRN,
            };

            // SNILS stays unset when it is null or empty; otherwise one table string is replaced
            // by another before it is stored.
            if (!string.IsNullOrEmpty(debtor.SNILS))
            {
                info.debtor.snils = debtor.SNILS.Replace(StringTable.CW(), StringTable.ao());
            }

            info.procedure = new gartaro.datamart.Client.Procedure
            {
                case_number = procedure.CaseNo,
                type = procedure.ProcType
            };

            // zippedContent is assigned as given, including null when BuildZipArchive found no
            // change.
            info.allow_ctb = procedure.AllowCTB;
            info.zipped_content = zippedContent;
            // Reads the hash that BuildZipArchive overwrites whenever the content changes, so the
            // order of the two calls decides which hash is sent.
            info.Content_hash = procedure.DataMartFileHash;
            return info;
        }

        /// <summary>
        /// Returns null when the new archive hashes the same as procedure.DataMartFileHash, so
        /// callers must treat null as nothing to upload. Otherwise it writes the new hash onto the
        /// procedure as a side effect. With every flag false the archive has no entries but is
        /// still saved and hashed.
        /// </summary>
        public static byte[] BuildZipArchive(OBVEVO.DataExchange.DataTransferManagerInfo manager, 
            OBVEVO.DataExchange.DataTransferProcedureInfo procedure, 
            OBVEVO.Domain.Debtor.DebtorInfo debtor)
        {
            try
            {
                // The file is deleted first because DotNetZip's file-name constructor reads an
                // existing archive, which would carry old entries into the new one. File.Delete
                // does not throw when the file is absent.
                string zipFileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), StringTable.CachedString809());
                System.IO.File.Delete(zipFileName);
                Ionic.Zip.ZipFile zipFile = new Ionic.Zip.ZipFile(zipFileName);
                using (zipFile)
                {
                    // Each flag independently adds one entry. The order of the if blocks fixes the
                    // entry order, which also shapes the bytes and the hash.
                    bool fUploadOperatingXml = procedure.AllowSendRegistryToDatamart;
                    bool fUploadReportXml = procedure.AllowSendReportToDatamart;
                    bool fUploadCurrentClaimsXml = procedure.AllowSendRttToDatamart;
                    bool fUploadKmXml = procedure.AllowSendKmToDatamart;

                    //Если выгрузка операционки разрешена
                    if (fUploadOperatingXml )
                    {
                        OBVEVO.DataExchange.Xml.OperatingInfoXmlBuilder operatingInfoXmlBuilder = new OBVEVO.DataExchange.Xml.OperatingInfoXmlBuilder();
                        try
                        {
                            byte[] operatingXml = operatingInfoXmlBuilder.BuildAndZipXml(procedure.ManProcID);
                            zipFile.AddEntry(StringTable.CachedString810(), operatingXml);
                        }
                        catch (ValidationException validationError)
                        {
                            // Every schema error is logged before the wrap. The
                            // ApplicationException keeps the ValidationException as inner, so the
                            // outer catch rethrows it without logging again.
                            LogValidationErrors(procedure, validationError, StringTable.CachedString811());
                            throw new ApplicationException(string.Format(StringTable.CachedString812(), debtor.FullName, procedure.CaseNo), validationError);
                        }
                    }

                    //Если выгрузка Реестра требований к должнику разрешена
                    if (fUploadCurrentClaimsXml)
                    {
                        OBVEVO.DataExchange.Xml.CurrentClaimsInfoBuilder currentClaimsInfoBuilder = new OBVEVO.DataExchange.Xml.CurrentClaimsInfoBuilder();
                        try
                        {
                            byte[] currentClaimsInfoXml = currentClaimsInfoBuilder.CreateXml(procedure.ManProcID);
                            zipFile.AddEntry(StringTable.CachedString813(), currentClaimsInfoXml);
                        }
                        catch (ValidationException validationError)
                        {
                            LogValidationErrors(procedure, validationError, StringTable.CachedString814());
                            throw new ApplicationException(string.Format(StringTable.CachedString815(), debtor.FullName, procedure.CaseNo), validationError);
                        }
                    }

                    //Если выгрузка Конкурсной массы разрешена
                    if (fUploadKmXml)
                    {
                        OBVEVO.DataExchange.Xml.KMInfoBuilder kmInfoBuilder = new OBVEVO.DataExchange.Xml.KMInfoBuilder();
                        try
                        {
                            byte[] kmInfoXml = kmInfoBuilder.CreateXml(procedure.ManProcID);
                            zipFile.AddEntry(StringTable.CachedString816(), kmInfoXml);
                        }
                        catch (ValidationException validationError)
                        {
                            LogValidationErrors(procedure, validationError, StringTable.CachedString817());
                            throw new ApplicationException(string.Format(StringTable.CachedString818(), debtor.FullName, procedure.CaseNo), validationError);
                        }
                    }

                    //Если выгрузка отчета разрешена
                    if (fUploadReportXml )
                    {
                        try
                        {
                            // Проверка типа
                            byte[] reportXml = null;
                            // Procedure types listed in physicalPersonProcTypes use the
                            // physical-person report builder. A null, empty or unlisted type falls
                            // to the general builder.
                            if (!string.IsNullOrEmpty(procedure.ProcType) && physicalPersonProcTypes.Contains(procedure.ProcType))
                            {
                                reportXml = OBVEVO.DataExchange.Report.Xml.PhysicalReportInfoXmlBuilder.CreateActualXmlForReport(procedure.ManProcID);
                            }
                            else
                                reportXml = OBVEVO.DataExchange.Report.Xml.ReportInfoXmlBuilder.CreateActualXmlForReport(procedure.ManProcID);

                            zipFile.AddEntry(StringTable.CachedString819(), reportXml);
                        }
                        catch (ValidationException validationError)
                        {
                            LogValidationErrors(procedure, validationError, StringTable.CachedString820());
                            throw new ApplicationException(string.Format(StringTable.CachedString821(), debtor.FullName, procedure.CaseNo), validationError);
                        }
                    }

                    // Every entry gets one fixed time, so unchanged sections give the same bytes and
                    // hash as the last archive did.
                    var entryTime = new DateTime(1980, 1, 1);
                    foreach (var entry in zipFile.Entries)
                        entry.SetEntryTimes(entryTime, entryTime, entryTime);

                    // Save writes the temporary file, and leaving the using block releases it
                    // before it is read back.
                    zipFile.Save();
                }

                byte[] contentsZipped = System.IO.File.ReadAllBytes(zipFileName);
                System.IO.File.Delete(zipFileName);
                string dataMartFileHash = ComputeHash(contentsZipped);

                // On a first run a null or empty stored hash cannot equal the computed string, so
                // the bytes are returned.
                if (dataMartFileHash == procedure.DataMartFileHash)
                {
                    return null;
                }
                else
                {
                    procedure.DataMartFileHash = dataMartFileHash;
                    return contentsZipped;
                }
            }
            catch (System.Xml.Schema.XmlSchemaException exc)
            {
                // Schema failures from the builders are wrapped with the debtor name and case
                // number but are not logged here.
                throw new Exception(string.Format(StringTable.CachedString822(), debtor.FullName, procedure.CaseNo), exc);
            }
            catch (System.ApplicationException exc)
            {
                // Validation failures were already logged and wrapped, so they pass through
                // unchanged. Any other ApplicationException is logged and wrapped like a general
                // exception. This catch must stay ahead of catch (Exception) to take effect.
                if (exc.InnerException != null && exc.InnerException is ValidationException)
                    throw;
                string str = string.Format(StringTable.CachedString823(), exc.Message);
                log.Error(str, exc);
                throw new Exception(string.Format(StringTable.CachedString824(), debtor.FullName, procedure.CaseNo), exc);
            }
            catch (System.Exception exc)
            {
                string str = string.Format(StringTable.CachedString823(), exc.Message);
                log.Error(str, exc);
                throw new Exception(string.Format(StringTable.CachedString824(), debtor.FullName, procedure.CaseNo), exc);
            }
        }

        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(DatamartUploader));
        /// <summary>
        /// Matched against procedure.ProcType by exact string equality through Contains.
        /// </summary>
        static string[] physicalPersonProcTypes = new string[] { StringTable.LocalText596(), StringTable.LocalText594(), StringTable.CachedString832()};

        /// <summary>
        /// Writes one log entry per schema error. Each entry has the section, debtor name,
        /// procedure type, case number and line and position, plus the location when it is present.
        /// </summary>
        private static void LogValidationErrors(OBVEVO.DataExchange.DataTransferProcedureInfo procedure, ValidationException validationException, 
            string section)
        {
            var debtorInfo = procedure.DebtorInfo;
            System.Text.StringBuilder message = new System.Text.StringBuilder();
            foreach (SchemaValidationError error in validationException.Errors)
            {
                // Clear resets the builder on each pass so an entry never repeats the text of the
                // previous error.
                message.Clear().AppendFormat(StringTable.CachedString825(), section).AppendFormat(StringTable.CachedString826(), debtorInfo.FullName, procedure.ProcType).AppendFormat(StringTable.CachedString827(), procedure.CaseNo);
                message.AppendFormat(StringTable.CachedString828(), error.SchemaException.LineNumber).AppendFormat(StringTable.CachedString829(), error.SchemaException.LinePosition);
                if (error.Location != null)
                { message.AppendFormat(StringTable.CachedString830(), error.Location); }
                message.AppendFormat(StringTable.CachedString831(), error.Message);
                log.Error(message.ToString());
            }
        }
        /// <summary>
        /// Computes the MD5 of the archive bytes and joins the formatted bytes into one string.
        /// Each byte uses one of two table format strings, depending on whether it is at most 15.
        /// The result is compared with the stored hash, so this formatting must stay stable or
        /// every archive will look changed.
        /// </summary>
        private static string ComputeHash(byte[] data)
        {
            System.Security.Cryptography.MD5CryptoServiceProvider md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
            return md5.ComputeHash(data).Aggregate(
                string.Empty, (hash, value) => hash += string.Format(value <= (char)15 ? StringTable.ayd() : StringTable.CachedString784(), value.ToString(StringTable.CachedString967())
            ));
        }

    }
}
