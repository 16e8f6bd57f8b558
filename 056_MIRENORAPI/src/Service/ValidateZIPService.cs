/*
 * Validates an uploaded ZIP of postal documents. ValidateZIP first checks that the archive exists
 * and is within its size limit, and only then extracts it into a fresh temporary folder. It runs
 * the count, spreadsheet-matching and per-file size checks over the extracted top-level files,
 * then deletes the folder even if extraction or a check throws. All results are
 * ZIPArchiveValidationErrors bit flags OR-ed together. ValidateDuplicateFiles reads entry names
 * straight from the archive, outside that path.
 */
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading;

namespace MIRENOR.API.Service
{
    public static class ValidateZIPService
    {
        public static ZIPArchiveValidationErrors ValidateZIP(string zipFilePath)
        {
            ZIPArchiveValidationErrors result = ValidateZipFileSize(zipFilePath);

            if (result == ZIPArchiveValidationErrors.None)
            {
                // Each run extracts into its own folder, so files of other runs are not counted.
                var tempExtractDir = Path.Combine(Path.GetTempPath(), "mirenor_validate", Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(tempExtractDir);
                // Entry names are decoded with the OEM code page of the current thread's culture,
                // so the decoded names depend on the culture of the running process.
                var zipEncoding = Thread.CurrentThread.CurrentCulture.TextInfo.OEMCodePage;
                try
                {
                    // Extraction errors, such as a damaged archive, reach the caller after the
                    // finally block has removed the folder.
                    ZipFile.ExtractToDirectory(zipFilePath, tempExtractDir, Encoding.GetEncoding(zipEncoding));
                    result |= ValidateZipPackedFiles(tempExtractDir);
                }
                finally
                {
                    //Чистим все файлы
                    SafeDeleteDirectory(tempExtractDir);
                }
            }

            return result;
        }

        public static ZIPArchiveValidationErrors ValidateZipFileSize(string zipFilePath)
        {
            ZIPArchiveValidationErrors res = ZIPArchiveValidationErrors.None;

            if (File.Exists(zipFilePath))
            {
                // 100 MB is 104,857,600 bytes; an archive of exactly that size passes.
                const long MAX_ZIP_SIZE = 100 * 1024 * 1024;
                FileInfo zipFile = new FileInfo(zipFilePath);
                if (zipFile.Length > MAX_ZIP_SIZE)
                {
                    res = res | ZIPArchiveValidationErrors.ZIPSizeMore100MB;
                }
            }
            else
            {
                res = res | ZIPArchiveValidationErrors.ZIPNotExist;
            }

            return res;
        }

        public static ZIPArchiveValidationErrors ValidateZipPackedFiles(string tempExtractDir)
        {
            int errors = 0x00;

            // Only files directly in the folder are listed; files inside subfolders of the archive
            // are not counted or matched.
            var tempExtractFiles = Directory.GetFiles(tempExtractDir);

            // The three check results are combined as bits through short, so flags from every
            // check are kept.
            return (ZIPArchiveValidationErrors)(
                (short)errors |
                (short)ValidatePDFAndSIGCount(tempExtractFiles) |
                (short)ValidateDocumentsByExcel(tempExtractFiles) |
                (short)ValidateDocumentsFileSize(tempExtractDir)
            );
        }

        public static ZIPArchiveValidationErrors ValidateDocumentsByExcel(string[] filePathArray)
        {
            ZIPArchiveValidationErrors result = ZIPArchiveValidationErrors.None;
            // The spreadsheet is found by a case-insensitive .xlsx suffix. Exactly one is
            // required; otherwise MultipleExcelExist or ExcelNotExist is set and name matching is
            // skipped.
            var excel = filePathArray.Where(f => f.ToLower().EndsWith(".xlsx"));
            List<string> documentsNamesFromExcel = null;
            if (excel.Count() == 1)
            {
                documentsNamesFromExcel = GetFileNamesFromExcel(excel.First());
                // The count is of non-blank FILE_NAME rows, duplicates included; exactly 5000
                // passes.
                if (documentsNamesFromExcel.Count > 5000)
                {
                    result = result | ZIPArchiveValidationErrors.MailsCountMoreThan5000;
                }
            }
            else
            {
                if (excel.Any()) result = result | ZIPArchiveValidationErrors.MultipleExcelExist;
                else result = result | ZIPArchiveValidationErrors.ExcelNotExist;
            }

            if (documentsNamesFromExcel != null)
            {
                // Every other file, not only PDFs, must be listed in the spreadsheet, while .xlsx,
                // .sig and .p7s files are left out of both directions of the comparison. The query
                // is lazy and is re-evaluated by each helper below.
                var archiveFiles = filePathArray.Where(f => Path.GetExtension(f).ToLower() != ".xlsx" && Path.GetExtension(f).ToLower() != ".sig" && Path.GetExtension(f).ToLower() != ".p7s");
                if (HasFilesNotInExcel(archiveFiles, documentsNamesFromExcel))
                {
                    //Если в архиве есть файлы с именами, которых нет в Excel 
                    result = result | ZIPArchiveValidationErrors.HasFilesThatNotInExcel;
                }

                if (HasFilesInExcelButNotInArchive(archiveFiles, documentsNamesFromExcel))
                {
                    //Если в Excel есть имена файлов, которых нет в архиве
                    result = result | ZIPArchiveValidationErrors.HasFilesInExcelButNotInArchive;
                }
            }
            return result;
        }

        /// <summary>
        /// Counts .pdf files and .sig/.p7s files separately by case-insensitive extension; other
        /// files are ignored, and only counts above 5000 are flagged.
        /// </summary>
        public static ZIPArchiveValidationErrors ValidatePDFAndSIGCount(string[] archiveFiles)
        {
            int pdfCount = 0,
                documentsCount = 0;
            var res = ZIPArchiveValidationErrors.None;

            foreach (string documentFilePath in archiveFiles)
            {
                if (Path.GetExtension(documentFilePath).ToLower() == ".pdf")
                {
                    pdfCount++;
                }
                else
                {
                    var documentExt = Path.GetExtension(documentFilePath).ToLower();
                    if (documentExt == ".sig") documentsCount++;
                    else if (documentExt == ".p7s") documentsCount++;
                }
            }

            if (pdfCount > 5000)
                res = res | ZIPArchiveValidationErrors.PDFCountMoreThan5000;
            if (documentsCount > 5000)
                res = res | ZIPArchiveValidationErrors.SIGCountMoreThan5000;

            return res;
        }

        /// <summary>
        /// Builds the expected file names, and a row without an extension is expected as a PDF:
        /// "letter1" becomes "letter1.pdf" while "letter1.docx" stays as it is.
        /// </summary>
        private static List<string> GetFileNamesFromExcel(string excelFilePath)
        {
            List<string> fileNamesInExcel = new List<string>();

            var deliveryDetails = ExcelService.ReadDeliveryDetailsFromExcel(excelFilePath);
            foreach (var detail in deliveryDetails)
            {
                if (!string.IsNullOrWhiteSpace(detail.FILE_NAME))
                {
                    if (!string.IsNullOrEmpty(Path.GetExtension(detail.FILE_NAME)))
                    {
                        fileNamesInExcel.Add(detail.FILE_NAME);
                    }
                    else
                    {
                        fileNamesInExcel.Add(detail.FILE_NAME + ".pdf");
                    }
                }
            }

            return fileNamesInExcel;
        }

        /// <summary>
        /// Returns true at the first archive file whose bare name is missing from the list. The
        /// comparison is exact and case-sensitive, so "Letter1.pdf" does not match "letter1.pdf".
        /// </summary>
        private static bool HasFilesNotInExcel(IEnumerable<string> documentFilePathArray, IEnumerable<string> filenamesInExcel)
        {
            foreach (var documentFilePath in documentFilePathArray)
            {
                var documentFileName = Path.GetFileName(documentFilePath);
                if (!filenamesInExcel.Contains(documentFileName)) return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true at the first listed name with no archive file of exactly that name,
        /// rescanning the archive files for each name.
        /// </summary>
        private static bool HasFilesInExcelButNotInArchive(IEnumerable<string> archiveFilePathArray, IEnumerable<string> filenamesInExcel)
        {
            foreach (var fileName in filenamesInExcel)
            {
                var documentFilePath = archiveFilePathArray.FirstOrDefault(f => Path.GetFileName(f) == fileName);

                if (documentFilePath == null) return true;
            }
            return false;
        }

        /// <summary>
        /// Uses the same limits as ValidateService: PDFs over 5,242,880 bytes and .sig/.p7s files
        /// over 1,048,576 bytes. Each flag is set once, and the scan stops as soon as both are set.
        /// </summary>
        public static ZIPArchiveValidationErrors ValidateDocumentsFileSize(string dir)
        {
            var haveBigDocumentIssue = false;
            var haveBigDocumentSigIssue = false;
            const long MaxPdfSize = 5L * 1024 * 1024;
            const long MaxSigSize = 1L * 1024 * 1024;

            var d = new DirectoryInfo(dir);
            var errors = ZIPArchiveValidationErrors.None;

            //Эта штука проходит по всем файлам в директории...
            foreach (FileInfo f in d.GetFiles())
            {
                if (!haveBigDocumentIssue && Path.GetExtension(f.Name).ToLower() == ".pdf" && f.Length > MaxPdfSize)
                {
                    haveBigDocumentIssue = true;
                    errors = errors | ZIPArchiveValidationErrors.PDFSizeMore5MB;
                }
                if (!haveBigDocumentSigIssue && (Path.GetExtension(f.Name).ToLower() == ".sig" || Path.GetExtension(f.Name).ToLower() == ".p7s") && f.Length > MaxSigSize)
                {
                    haveBigDocumentSigIssue = true;
                    errors = errors | ZIPArchiveValidationErrors.SIGSizeMore1MB;
                }

                if (haveBigDocumentIssue & haveBigDocumentSigIssue) break;
            }

            return errors;
        }

        /// <summary>
        /// Opens the archive without extracting it and returns DuplicateNameFiles at the first
        /// entry whose full path, compared exactly, repeats. The given encoding decides how entry
        /// names are decoded and so which names count as equal.
        /// </summary>
        public static ZIPArchiveValidationErrors ValidateDuplicateFiles(string zipFilePath, Encoding zipEncoding)
        {
            using (var archive = ZipFile.Open(zipFilePath, ZipArchiveMode.Read, zipEncoding))
            {
                HashSet<string> archivedPathFiles = new HashSet<string>();
                foreach (var entry in archive.Entries)
                {
                    if (!archivedPathFiles.Contains(entry.FullName))
                    {
                        archivedPathFiles.Add(entry.FullName);
                    }
                    else
                    {
                        return ZIPArchiveValidationErrors.DuplicateNameFiles;
                    }
                }
            }

            return ZIPArchiveValidationErrors.None;
        }

        /// <summary>
        /// Delete directory with all files
        /// </summary>
        /// <param name="dirPath"></param>
        private static void SafeDeleteDirectory(string dirPath)
        {
            // Any exception while deleting is swallowed, so a failed cleanup in ValidateZIP's
            // finally block never replaces its result or an exception already leaving it.
            try
            {
                if (Directory.Exists(dirPath))
                {
                    Directory.Delete(dirPath, true);
                }
            }
            catch { }
        }
    }
}
