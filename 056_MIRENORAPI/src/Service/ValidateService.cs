/*
 * Gathers the checks for record lists, single records, signatures, PDF reports and archives behind
 * one static entry point. A list of records gets a short required-field pass in ValidateOne that
 * collects messages numbered from 1. Single records and ZIP files are forwarded to
 * ValidateExcelService and ValidateZIPService. ValidateSignature and ValidatePDF read files from
 * disk and return combined bit flags, so several problems can be reported at once. The certificate
 * date check runs only after both signature files pass the existence and size checks.
 */
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using MIRENOR.API.Service.DigitalSignature.Utils;
using System;
using System.Collections;
using System.Collections.Generic;
using iTextSharp.text.pdf;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography.X509Certificates;

namespace MIRENOR.API.Service
{
    public static class ValidateService
    {
        [Obsolete]
        public static ValidationResult ValidateAll(IEnumerable<DeliveryDetails> deliveries)
        {
            return ValidateDeliveryDetailsList(deliveries);
        }

        /// <summary>
        /// Numbers records from 1 in enumeration order and appends each record's messages to one
        /// list; an empty sequence yields a result with no errors.
        /// </summary>
        public static ValidationResult ValidateDeliveryDetailsList(IEnumerable<DeliveryDetails> deliveries)
        {
            var result = new ValidationResult();
            int index = 0;

            foreach (var d in deliveries)
            {
                index++;
                var errors = ValidateOne(d, index);
                result.Errors.AddRange(errors);
            }

            return result;
        }

        /// <summary>
        /// Only presence and enum checks, without the length, checksum and mail-category rules of
        /// ValidateExcelService.ValidateDeliveryDetails, so the two can disagree on the same
        /// record.
        /// </summary>
        private static List<string> ValidateOne(DeliveryDetails d, int index)
        {
            var errs = new List<string>();

            if (string.IsNullOrWhiteSpace(d.FILE_NAME))
                errs.Add($"[{index}] FILE_NAME обязательно для заполнения.");

            if (string.IsNullOrWhiteSpace(d.ADDRESSLINE_TO))
                errs.Add($"[{index}] ADDRESSLINE_TO обязательно для заполнения.");

            if (string.IsNullOrWhiteSpace(d.RECIPIENT))
                errs.Add($"[{index}] RECIPIENT обязателен для заполнения.");

            if (string.IsNullOrWhiteSpace(d.ADDRESSLINE_RETURN))
                errs.Add($"[{index}] ADDRESSLINE_RETURN обязателен для заполнения.");

            if (string.IsNullOrWhiteSpace(d.LETTER_REG_NUMBER))
                errs.Add($"[{index}] LETTER_REG_NUMBER обязателен для заполнения.");

            if ((!Enum.IsDefined(typeof(RecipientType), d.RECIPIENT_TYPE)))
                errs.Add($"[{index}] RECIPIENT_TYPE обязателен и должен быть валидным.");

            if ((!Enum.IsDefined(typeof(MailCategory), d.MAILCATEGORY)))
                errs.Add($"[{index}] MAILCATEGORY обязателен и должен быть валидным.");

            // Here INN is required for every legal entity whatever the mail category, whereas
            // ValidateExcelService requires it only for registered mail.
            if (Enum.IsDefined(typeof(RecipientType), d.RECIPIENT_TYPE) && d.RECIPIENT_TYPE == RecipientType.LegalEntity && string.IsNullOrWhiteSpace(d.INN))
                errs.Add($"[{index}] INN обязательно для заполнения у ЮЛ.");

            return errs;
        }
         
        public static DeliveryDetailsNoValidFields ValidateDeliveryDetails(DeliveryDetails deliveryDetails)
        {
            return ValidateExcelService.ValidateDeliveryDetails(deliveryDetails);
        }

 
        /// <summary>
        /// Валидация цифровой подписи на ФОТОТЧЁТЕ
        /// </summary>
        /// <param name="signedDocPath"></param>
        /// <param name="sigFilePath"></param>
        /// <returns></returns>
        public static SignatureValidationErrors ValidateSignature(string signedDocPath, string sigFilePath)
        {
            var res = SignatureValidationErrors.None;
            // Either file missing sets the same NotSigned flag, and then nothing else is checked.
            if (!File.Exists(signedDocPath))
                res = res | SignatureValidationErrors.NotSigned;
            if (!File.Exists(sigFilePath))
                res = res | SignatureValidationErrors.NotSigned;

            if (res == SignatureValidationErrors.None)
            {
                bool isDocumentSigFileBig = false,
                    isArchiveTooBig;
                // 5 MB is 5,242,880 bytes and 1 MB is 1,048,576 bytes; a file exactly at its limit
                // passes because the comparison is strictly greater.
                const long MAX_FILE_SIZE = 5 * 1024 * 1024;
                const long DOCUMENTS_SIGNATURE_MAX_SIZE = 1 * 1024 * 1024;

                var photoReportFile = new FileInfo(signedDocPath);
                isArchiveTooBig = photoReportFile.Length > MAX_FILE_SIZE;
                // Both sizes are checked before anything else happens, so an oversized document
                // and an oversized signature set both flags.
                if (isArchiveTooBig)
                {
                    res = res | SignatureValidationErrors.PDFMoreThan5MB;
                }
                var documentSigFile = new FileInfo(sigFilePath);
                isDocumentSigFileBig = documentSigFile.Length > DOCUMENTS_SIGNATURE_MAX_SIZE;
                if (isDocumentSigFileBig)
                {
                    res = res | SignatureValidationErrors.SIGMoreThan1MB;
                }

                // The files are read fully into memory only when both are within their limits,
                // which caps the read at about 6 MB.
                if (!isArchiveTooBig && !isDocumentSigFileBig)
                {
                    var openPhotoReportFileBytes = File.ReadAllBytes(signedDocPath);
                    var openDocumentSigFileBytes = File.ReadAllBytes(sigFilePath);
                    X509Certificate2Collection certCollection = null;

                    try
                    {
                        // Any failure other than ArgumentNullException while reading certificates
                        // from the signature is recorded as MaliciousSigner and leaves
                        // certCollection null, which skips the date check below.
                        certCollection = EncryptionUtils.GetCertificatesFromSIGBySignedFile(openPhotoReportFileBytes, openDocumentSigFileBytes);
                    }
                    catch (ArgumentNullException)
                    {
                        throw;
                    }
                    catch (Exception)
                    {
                        res = res | SignatureValidationErrors.MaliciousSigner;
                    }

                    // A null collection skips this check, but an empty collection counts as
                    // invalid by date.
                    if (
                        certCollection != null &&
                        !IsValidCertificateCollectionByDate(certCollection)
                    )
                    {
                        res = res | SignatureValidationErrors.NotValidCertificateDate;
                    }
                }
            }

            return res;
        }

        /// <summary>
        /// Every certificate in the collection must be valid now; one expired or not-yet-valid
        /// certificate fails the whole set.
        /// </summary>
        private static bool IsValidCertificateCollectionByDate(X509Certificate2Collection certCollection)
        {
            if (certCollection == null)
                return false;

            if (certCollection.Count == 0)
                return false;

            var certEnum = certCollection.GetEnumerator();

            while (certEnum.MoveNext())
            {
                if (!IsValidCertificateByDate(certEnum.Current))
                    return false;
            }

            return true;
        }

        private static bool IsValidCertificateByDate(X509Certificate2 cert)
        {
            // Compares with the local current time: NotBefore must be strictly earlier than now,
            // while NotAfter may equal it.
            return cert.NotBefore < DateTime.Now && DateTime.Now <= cert.NotAfter;
        }

        /// <summary>
        /// Проверка файла PDF фототчёта
        /// </summary>
        /// <param name="pdfFilePath"></param>
        /// <returns></returns>
        public static PDFValidationErrors ValidatePDF(string pdfFilePath)
        {
            var result = PDFValidationErrors.None;
            var reasonsPDFCorrupted = new List<string>();

            // A missing file sets only PDFNotExist; an existing file gets both the size and page
            // checks, so both flags can be set together.
            if (File.Exists(pdfFilePath))
            {
                const long MAX_PDF_SIZE = 5 * 1024 * 1024;
                FileInfo pdfFile = new FileInfo(pdfFilePath);
                if (pdfFile.Length > MAX_PDF_SIZE)
                {
                    result = result | PDFValidationErrors.PDFSizeMoreFiveMB;
                }

                PdfReader reader = null;

                try
                {
                    // Errors while opening or parsing the PDF are not caught here and reach the
                    // caller; the finally block only releases the reader, and the null-conditional
                    // covers a constructor that threw. More than 5 pages sets a flag.
                    reader = new PdfReader(pdfFilePath);

                    //По количеству страниц
                    if (reader.NumberOfPages > 5)
                    {
                        result = result | PDFValidationErrors.PDFPagesNumMoreFive;
                    }
                }
                finally
                {
                    reader?.Close();
                }
            }
            else
            {
                result = result | PDFValidationErrors.PDFNotExist;
            }

            return result;
        }

        /// <summary>
        /// Валидация архива документов (ZIP)
        /// </summary>
        /// <param name="zipFilePath"></param>
        /// <returns></returns>
        public static ZIPArchiveValidationErrors ValidateZip(string zipFilePath)
        {
            return ValidateZIPService.ValidateZIP(zipFilePath);
        }
    }
}
