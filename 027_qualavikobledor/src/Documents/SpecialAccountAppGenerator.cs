using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;

namespace qualavik.obledor.Documents
{
    /// <summary>
    /// The application to open special accounts as the bank receives it: a ZIP with the register
    /// (one spreadsheet row per procedure, columns of ProcedureAppMapper) and, in a folder per
    /// practitioner and debtor, the attached documents.
    /// </summary>
    internal static class SpecialAccountAppGenerator
    {
        internal const string REGISTER_NAME = "Реестр.xlsx";
        internal const string DATE_COLUMN = "Дата заявки";

        internal static IList<string> Header
            => new[] { DATE_COLUMN }.Concat(ProcedureAppMapper.ColumnMappings.Keys).ToList();

        /// <summary>
        /// Builds the archive in the temp folder and returns its path; null when there is no
        /// procedure to apply for.
        /// </summary>
        internal static string CreateZipForApplication(SpecialAccoutAppModel model)
        {
            if (model?.Procedures == null || model.Procedures.Count == 0)
                return null;

            var zipPath = Path.Combine(Path.GetTempPath(), $"Заявка на открытие спецсчетов {model.ApplicationDate} {Path.GetRandomFileName()}.zip");
            using (var zip = ZipFile.Open(zipPath, ZipArchiveMode.Update, System.Text.Encoding.UTF8))
            {
                // the spreadsheet package needs a seekable stream; the entry's is not
                using (var buffer = new MemoryStream())
                using (var register = zip.CreateEntry(REGISTER_NAME).Open())
                {
                    WriteRegister(buffer, model);
                    buffer.Position = 0;
                    buffer.CopyTo(register);
                }

                foreach (var p in model.Procedures)
                {
                    var managerFolder = p.Manager.FullName + "/";
                    var debtorFolder = managerFolder + p.DebtorProcedure.FullName + "/";
                    Add(zip, managerFolder, p.Manager.PassportFileName, p.Manager.PassportPath);
                    Add(zip, managerFolder, p.Manager.AppDocFileName, p.Manager.AppDocPath);
                    Add(zip, debtorFolder, p.DebtorProcedure.PassportFileName, p.DebtorProcedure.PassportPath);
                    Add(zip, debtorFolder, p.DebtorProcedure.ProcedureActFileName, p.DebtorProcedure.ProcedureActPath);
                    Add(zip, debtorFolder, p.DebtorProcedure.AccountAgreementFileName, p.DebtorProcedure.AccountAgreementPath);
                }
            }
            return zipPath;
        }

        /// <summary>
        /// Last names of the practitioners whose procedures an archive holds (the names of its
        /// top folders), read in the encoding the archive was written in.
        /// </summary>
        internal static string[] ReadManagersFromZip(string path)
        {
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Read, ZipEncodingDetector.Detect(path)))
            {
                return zip.Entries
                    .Select(e => e.FullName.Replace('\\', '/'))
                    .Where(n => n.Contains('/'))
                    .Select(n => n.Substring(0, n.IndexOf('/')).Split(' ').First())
                    .Distinct().ToArray();
            }
        }

        /// <summary>
        /// A document is added once per folder (a practitioner's documents serve all his
        /// procedures); a missing file is left out.
        /// </summary>
        private static void Add(ZipArchive zip, string folder, string name, string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
                return;
            var entryName = folder + (string.IsNullOrEmpty(name) ? Path.GetFileNameWithoutExtension(path) : name) + Path.GetExtension(path);
            if (zip.GetEntry(entryName) == null)
                zip.CreateEntryFromFile(path, entryName);
        }

        private static void WriteRegister(Stream stream, SpecialAccoutAppModel model)
        {
            using (var doc = SpreadsheetDocument.Create(stream, SpreadsheetDocumentType.Workbook))
            {
                var workbook = doc.AddWorkbookPart();
                workbook.Workbook = new Workbook();
                var sheetPart = workbook.AddNewPart<WorksheetPart>();
                var data = new SheetData();
                sheetPart.Worksheet = new Worksheet(data);
                workbook.Workbook.AppendChild(new Sheets()).AppendChild(new Sheet { Id = workbook.GetIdOfPart(sheetPart), SheetId = 1, Name = "Заявка" });

                var header = Header;
                data.AppendChild(Row(header.Cast<object>()));
                foreach (var p in model.Procedures)
                    data.AppendChild(Row(p.GetRowByHeaders(header, model.ApplicationDate)));
                workbook.Workbook.Save();
            }
        }

        private static Row Row(IEnumerable<object> values)
        {
            return new Row(values.Select(v => new Cell { DataType = CellValues.InlineString, InlineString = new InlineString(new Text(v?.ToString() ?? string.Empty)) }));
        }
    }
}
