using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using MIRENOR.API.Models;
using System.Text;
using Newtonsoft.Json;
using log4net;
using MIRENOR.API.Service;
using MIRENOR.API.Service.DigitalSignature.Utils;
using MIRENOR.API.Enums;
using System.Windows.Forms;

namespace MIRENOR.API.Service
{
    /// <summary>
    /// Builds the upload archive for the mail batch.
    /// </summary>
    public static class MIRENORZipService
    {
        /// <summary>
        /// Create archive for Postal
        /// </summary>
        /// <param name="mails"></param>
        /// <param name="dirWithFilesToZip">Working directory with files to zip</param>
        /// <param name="resultZipPath">Full name of ZIP file</param>
        public static void MakePostalArchive(
             IEnumerable<DeliveryDetails> mails,
             string dirWithFilesToZip,
            string resultZipPath)
        {
            var exelService = new ExcelService();

            //Имя создаваемого Excel
            var excelFilePath = Path.Combine(dirWithFilesToZip, "Postal.xlsx");
           //Кодировка файлов в архиве UTF-8
            var zipEncoding = Encoding.UTF8;
          
            // The Excel list is written into the directory before zipping, so it ends up inside
            // the archive. Any existing Postal.xlsx is overwritten.
            ExcelService.ExportDeliveryDetailsToExcelSafe(mails, excelFilePath);

            // The archive is created with UTF-8 entry names. The result path must lie outside the
            // source directory, or the new archive would be picked up during zipping.
            ZipFile.CreateFromDirectory(dirWithFilesToZip, resultZipPath, CompressionLevel.Optimal,
            false, zipEncoding);
        }
    }
}
