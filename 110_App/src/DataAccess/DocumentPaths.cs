/*
 * Builds file-system paths for a manager's data folder and for the debtor, procedure and document
 * folders beneath it, creating directories along the way where asked. The manager folder name
 * comes from Column42 of the first ManagerDataSet row, or from BuildUniqueName when that is blank,
 * and is placed under AppConfig.ActiveFolder(). DebtorRepository2, DebtorRepository,
 * ProcedureService and RecordQueries supply the rows each path step needs, many of them taking an
 * optional caller transaction. GetDocumentFolder is the hub for the Ensure* and Get*Subfolder
 * methods: it turns a procedure record into a manager folder, an optional files subfolder and a
 * name built by GetSpecialAccountPath. Some methods return paths relative to the data folder,
 * which GetRootedPath anchors to ActiveFolder.
 */
using System;
using System.Linq;
using System.IO;
using System.Data;
using System.Runtime.InteropServices;
using System.Reflection;
using Microsoft.VisualBasic;
using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace DataAccess
{
    /// <summary>
    /// ComVisible exposes the type to COM, but COM clients cannot call static members, and every
    /// member of this class is static.
    /// </summary>
    [ComVisible(true)]
    public class DocumentPaths
    {
        // Максимальная длина пути 260 - 1 (нулевой символ) - 12 (имя файла 8 символов, точка, 3 символа расширения) = 247
        private const int MaxPathLength = 247;
        private const int MaxNameLength = 100;
        private const int MinNameLength = 3; // Не может быть меньше этого значения

        // Названия папок 
        private const string FilesFolderName = "Файлы";
        private const string SpecAccountFolderName = "Заявки на открытие спецсчетов";

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(DocumentPaths));

        /// <summary>
        /// Получить имя папки; если оно не задано, сформировать и запомнить его в строке
        /// </summary>
        /// <param name="pDataClaim"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetOrCreateFileName(ManagerDataSet pDataClaim, IDbTransaction argtran = null)
        {
            string DirPath2;
            // An empty manager set yields an empty name, which GetFullFilePath turns into
            // ActiveFolder itself, because Path.Combine returns the first part when the second is
            // empty.
            if (pDataClaim.Managers.Count == 0)
            {
                DirPath2 = string.Empty;
            }
            else
            {
                // Only the first manager row is read; any other rows are ignored.
                ManagerDataSet.ManagerRow ClaimRow = pDataClaim.Managers[0];
                if ((ClaimRow.IsColumn42Null()) ||
                    (string.IsNullOrEmpty(ClaimRow.Column42)))
                {
                    // A blank Column42 is filled with a generated name on the in-memory row only;
                    // nothing here saves it, so unless the caller persists the set, the name is
                    // rebuilt after the next load.
                    ClaimRow.Column42 = BuildUniqueName(ClaimRow, argtran);
                }
                DirPath2 = ClaimRow.Column42;
            }
            return DirPath2;
        }

        /// <summary>
        /// Получить имя папки по коду
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetFileNameById(Guid pClaimId, IDbTransaction argtran = null)
        {
            // The manager set is loaded inside argtran, but GetOrCreateFileName is called without
            // it, so the NameExists lookup in BuildUniqueName runs with a null transaction.
            return GetOrCreateFileName(DebtorRepository2.LoadById(pClaimId, argtran));
        }

        /// <summary>
        /// Получить полное имя папки данных
        /// </summary>
        /// <param name="pDataClaim"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetFullFilePath(ManagerDataSet pDataClaim, IDbTransaction argtran = null)
        {
            // The name is put under ActiveFolder as it stands; following Path.Combine, a rooted
            // Column42 value would replace ActiveFolder entirely.
            return Path.Combine(AppConfig.Instance().ActiveFolder(), GetOrCreateFileName(pDataClaim, argtran));
        }

        /// <summary>
        /// Получить полное имя корневой папки данных
        /// </summary>
        /// <returns></returns>
        public static string GetRootFolderPath()
        {
            return Path.Combine(AppConfig.Instance().ActiveFolder(), StringTable.RootFolderName());
        }

        /// <summary>
        /// Получить полное имя папки данных по коду
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetFullFilePathById(Guid pClaimId, IDbTransaction argtran = null)
        {
            // As in GetFileNameById, argtran is used only for loading the manager set.
            return GetFullFilePath(DebtorRepository2.LoadById(pClaimId, argtran));
        }

        public static string GetSubfolderPathById(Guid pClaimId, IDbTransaction argtran = null)
        {
            // Appends the letters folder name to the manager folder; nothing is created on disk.
            return Path.Combine(GetFullFilePathById(pClaimId, argtran), StringTable.LettersFolderName());
        }

        /// <summary>
        /// Получить полное имя папки данных, при отсутствии создать её
        /// </summary>
        /// <param name="pDataClaim"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string EnsureDirectory(ManagerDataSet pDataClaim, IDbTransaction argtran = null)
        {
            string partialdirpath = GetFullFilePath(pDataClaim, argtran);
            // Directory.CreateDirectory also creates any missing parent folders, ActiveFolder
            // included.
            if ((!Directory.Exists(partialdirpath)))
            {
                Directory.CreateDirectory(partialdirpath);
            }
            return partialdirpath;
        }

        /// <summary>
        /// Получить полное имя папки с файлами по коду
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <returns></returns>
        public static string GetNamedFolderPath(Guid pClaimId)
        {
            // Creates the files subfolder under the manager folder when needed, resets its
            // attributes and returns its full path.
            return GetDirOrDirInfo(pClaimId, StringTable.FilesFolderName(), FileAttributes.Normal).FullName;
        }

        /// <summary>
        /// Builds the manager folder plus subdir without a transaction and creates it when missing.
        /// It then sets the folder's attributes to attr on every call, replacing flags such as
        /// ReadOnly or Hidden that were set on it.
        /// </summary>
        private static DirectoryInfo GetDirOrDirInfo(Guid pClaimId, string subdir, FileAttributes attr)
        {
            DirectoryInfo dirInfo = new DirectoryInfo(DirByID(pClaimId, subdir, null));
            if (dirInfo.Exists == false)
                dirInfo.Create();
            dirInfo.Attributes = attr;
            return dirInfo;
        }

        /// <summary>
        /// Получить полное имя папки заявок по коду
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <returns></returns>
        public static string GetOtherFolderPath(Guid pClaimId)
        {
            // Same as GetNamedFolderPath, but for the special-account documents subfolder.
            return GetDirOrDirInfo(pClaimId, StringTable.SpecAccountDocsFolderName(), FileAttributes.Normal).FullName;
        }

        /// <summary>
        /// Joins the manager folder for pClaimId with subdir; the disk is not touched.
        /// </summary>
        private static string DirByID(Guid pClaimId, string subdir, IDbTransaction argtran = null)
        {
            return Path.Combine(GetFullFilePathById(pClaimId, argtran), subdir);
        }

        /// <summary>
        ///  Получить полный путь к документу по коду записи процедуры
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <returns></returns>
        public static string GetFirstAccountPath(Guid pClaimId)
        {
            // Looks up procedure records by pClaimId and uses the manager, debtor and document ids
            // of the first one; if no procedure matches, ArgumentException is thrown.
            ManagerProcedureDataSet result = ProcedureService.LoadByIdentifier(pClaimId);
            if (result.Procedures.Count > 0)
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedureRow = result.Procedures[0];
                return GetDocumentPath(procedureRow.ManagerId, procedureRow.DebtorId, procedureRow.DocumentId, null);
            }
            else
                throw new ArgumentException(StringTable.ProcedureNotFoundMessage());
        }

        /// <summary>
        ///  Получить полный путь к документу, при отсутствии папки создать её
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <param name="pDebtorId"></param>
        /// <param name="pDocumentId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetDocumentPath(Guid pClaimId, Guid pDebtorId, Guid pDocumentId, IDbTransaction argtran = null)
        {
            // The booking lookup receives pDocumentId before pDebtorId, the reverse of this
            // method's parameter order.
            ManagerProcedureDataSet procedures = ProcedureService.LoadBookingInTransaction(pClaimId, pDocumentId, pDebtorId, argtran);
            // GetSpecialAccountPath throws when the debtor or the record is missing and returns
            // empty only when both ids are empty; in that case the result is the folder itself.
            string fileName = GetSpecialAccountPath(pDebtorId, pDocumentId, argtran);
            string dirPath = GetFullFilePathById(pClaimId, argtran);
            // The files subfolder is inserted only when a booking row exists and its FlagValue1 is
            // true; with no row, the document sits directly in the manager folder.
            if (procedures.Procedures.Count > 0 && procedures.Procedures[0].FlagValue1)
            {
                dirPath = Path.Combine(dirPath, StringTable.FilesFolderName());
            }
            // Only the folder is created; the returned document path may not exist yet.
            if (!Directory.Exists(dirPath))
            {
                Directory.CreateDirectory(dirPath);
            }
            return Path.Combine(dirPath, fileName);
        }

        public static string GetResolvedPath(Guid pClaimId, IDbTransaction argtran = null)
        {
            // The relative result of GetFirstDocumentPath is anchored to ActiveFolder; when no
            // procedure is found, the empty string makes this return ActiveFolder itself.
            return GetRootedPath(GetFirstDocumentPath(pClaimId, argtran));
        }

        public static string GetResolvedDefaultPath(Guid pClaimId, IDbTransaction argtran = null)
        {
            // Same anchoring applied to GetFirstItemPath, whose lookup is by procedure identifier.
            return GetRootedPath(GetFirstItemPath(pClaimId, argtran));
        }

        public static string GetResolvedDocumentPath(Guid pDebtorId, Guid pClaimId, IDbTransaction argtran = null)
        {
            return GetRootedPath(GetDocumentFilePath(pDebtorId, pClaimId, argtran));
        }

        public static string GetCombinedRootedPath(string argpLast, string argpLine)
        {
            // BuildSafePath throws for an empty part, so both arguments must be non-empty.
            return GetRootedPath(BuildSafePath(argpLast, argpLine));
        }

        /// <summary>
        ///  Получить полный путь; относительный путь отсчитывается от рабочей папки
        /// </summary>
        /// <param name="argpLast"></param>
        /// <returns></returns>
        public static string GetRootedPath(string argpLast)
        {
            // Absolute paths pass through unchanged; anything else, the empty string included, is
            // resolved against ActiveFolder, e.g. the relative a\b becomes ActiveFolder\a\b.
            if (Path.IsPathRooted(argpLast))
            {
                return argpLast;
            }
            else
            {
                return Path.Combine(AppConfig.Instance().ActiveFolder(), argpLast);
            }
        }

        /// <summary>
        ///  Получить путь к папке для первой записи процедуры
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetFirstDocumentPath(Guid pClaimId, IDbTransaction argtran = null)
        {
            // Takes the debtor and manager of the first procedure row loaded for pClaimId; the
            // result is relative, as GetDocumentFilePath builds it.
            ManagerProcedureDataSet result = ProcedureService.LoadInTransaction(pClaimId, argtran, null);
            if (result.Procedures.Any())
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedureRow = result.Procedures[0];
                return GetDocumentFilePath(procedureRow.DebtorId, procedureRow.ManagerId, argtran);
            }
            else
                return string.Empty;
        }

        /// <summary>
        ///  Получить путь к папке для записи процедуры по коду
        /// </summary>
        /// <param name="pClaimId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetFirstItemPath(Guid pClaimId, IDbTransaction argtran = null)
        {
            // Differs from GetFirstDocumentPath only in its lookup,
            // ProcedureService.LoadByIdentifierInTransaction.
            ManagerProcedureDataSet result = ProcedureService.LoadByIdentifierInTransaction(pClaimId, argtran);
            if (result.Procedures.Any())
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedureRow = result.Procedures[0];
                return GetDocumentFilePath(procedureRow.DebtorId, procedureRow.ManagerId, argtran);
            }
            else
                return string.Empty;
        }

        /// <summary>
        ///  Получить путь к папке должника внутри папки данных
        /// </summary>
        /// <param name="pDebtorId"></param>
        /// <param name="pClaimId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetDocumentFilePath(Guid pDebtorId, Guid pClaimId, IDbTransaction argtran = null)
        {
            // The manager folder name is resolved before the debtor is checked; an empty name (no
            // manager row) makes BuildSafePath throw ArgumentNullException instead of this method
            // returning empty.
            string dirName = GetFileNameById(pClaimId, argtran);
            DebtorTable debtors = DebtorRepository.LoadDebtorInTransaction(pDebtorId, argtran);
            if (debtors.Debtors.Any())
            {
                DebtorTable.DebtorRow debtorRow = debtors.Debtors[0];
                DebtorRepository.IsIndividualDebtor(debtorRow);
                // The result is relative: dirName, the procedures folder name and the sanitized
                // debtor code, not anchored to ActiveFolder.
                string debtorCode = debtorRow.Code;
                return BuildSafePath(dirName, debtorCode);
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Сформировать путь из префикса и кода, заменив недопустимые символы
        /// </summary>
        /// <param name="argprefix"></param>
        /// <param name="argPrefix"></param>
        /// <returns></returns>
        public static string BuildSafePath(string argprefix, string argPrefix)
        {
            // Both parts must be non-empty; null and the empty string throw ArgumentNullException,
            // with the StringTable message passed as the parameter name.
            if (string.IsNullOrEmpty(argprefix))
                throw new ArgumentNullException(StringTable.PrefixNullMessage());
            if (string.IsNullOrEmpty(argPrefix))
                throw new ArgumentNullException(StringTable.CodeNullMessage());

            // The prefix is cleaned only of the characters in Path.GetInvalidPathChars, which
            // excludes separators and the colon, so it may keep nested or rooted path parts; e.g.
            // A|B becomes A, the replacement text, then B.
            char[] invalidchars = Path.GetInvalidPathChars();
            for (int i = 0; i < invalidchars.Length; i++)
            {
                char invalidchar = invalidchars[i];
                argprefix = argprefix.Replace(invalidchar.ToString(), StringTable.InvalidCharReplacement());
            }

            // The code, by contrast, is treated as a single file name and passed through
            // SanitizeFileName.
            argPrefix = CommonHelpers.SanitizeFileName(argPrefix);

            // Path.Combine with three parts: the prefix, then the procedures folder, then the
            // cleaned code.
            return Path.Combine(argprefix, StringTable.ProceduresFolderName(), argPrefix);
        }

        /// <summary>
        ///  Получить полное имя папки документа с учетом должника
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <param name="pDebtorId"></param>
        /// <param name="pClaimDocId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetDocumentFilePathWithOwner(Guid pGuidClaimDoc, Guid pDebtorId, Guid pClaimDocId, IDbTransaction argtran = null)
        {
            // Unlike GetDocumentFilePath, this starts from the full manager path under
            // ActiveFolder, and a missing debtor raises ArgumentException instead of giving an
            // empty string.
            string dirClaim = GetFullFilePathById(pGuidClaimDoc, argtran);
            string debtorCode = null;
            DebtorTable debtors = DebtorRepository.LoadDebtorInTransaction(pDebtorId, argtran);
            if (debtors.Debtors.Count > 0)
            {
                debtorCode = debtors.Debtors[0].Code;
            }
            else
                throw new ArgumentException(StringTable.DebtorNotFoundMessage());
            return CombineWithId(dirClaim, debtorCode, pClaimDocId);
        }

        /// <summary>
        ///  Получить полное имя папки документа
        /// </summary>
        /// <param name="argDirClaim"></param>
        /// <param name="argCode"></param>
        /// <param name="pClaimId"></param>
        /// <returns></returns>
        public static string CombineWithId(string argDirClaim, string argCode, Guid pClaimId)
        {
            // Result: the manager path, the procedures folder, the sanitized code, and a folder
            // named by formatting the id with StringTable.GuidFormat() into
            // StringTable.IdFolderFormat().
            return Path.Combine(argDirClaim, StringTable.ProceduresFolderName(), CommonHelpers.SanitizeFileName(argCode), String.Format(StringTable.IdFolderFormat(), pClaimId.ToString(StringTable.GuidFormat())));
        }

        public static string CombineWithIdString(string argDirClaim, Guid pClaimId)
        {
            // Same id folder as CombineWithId, but placed directly under argDirClaim without the
            // procedures and code levels.
            return Path.Combine(argDirClaim, String.Format(StringTable.IdFolderFormat(), pClaimId.ToString(StringTable.GuidFormat())));
        }

        /// <summary>
        /// Получить имя файла из кода должника и имени записи
        /// </summary>
        /// <param name="pDebtorId"></param>
        /// <param name="pClaimDocId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetSpecialAccountPath(Guid pDebtorId, Guid pClaimDocId, IDbTransaction argtran = null)
        {
            string result;
            // The empty name is returned only when both ids are Guid.Empty; a single empty id
            // still goes through the lookups.
            if (pDebtorId == Guid.Empty && pClaimDocId == Guid.Empty)
            {
                result = string.Empty;
            }
            else
            {
                DebtorTable debtors = DebtorRepository.LoadDebtorInTransaction(pDebtorId, argtran);
                // Every outcome other than a found debtor and a found record ends at the
                // document-not-found exception below.
                if (debtors.Debtors.Count > 0)
                {
                    RecordSet2 records = RecordQueries.LoadByIdInTransaction(pClaimDocId, argtran, null);
                    if (records.Records.Count > 0)
                    {
                        // The debtor code is cut to 147 minus the length of ActiveFolder: an
                        // ActiveFolder of 40 characters leaves 107, so a 120-character code keeps
                        // its first 107 characters, while Strings.Left keeps a shorter code whole.
                        int len = 147 - AppConfig.Instance().ActiveFolder().Length;
                        // len must be greater than 3, which also keeps Strings.Left from getting a
                        // negative length, which it rejects with ArgumentException.
                        if (len <= 3)
                            throw new Exception(StringTable.LocalText525());
                        // Only the code is shortened; the separator and the record's FileName are
                        // appended in full before the whole name is sanitized.
                        return CommonHelpers.SanitizeFileName(Strings.Left(debtors.Debtors[0].Code, len) + StringTable.LocalText487() + records.Records[0].FileName);
                    }
                }
                throw new Exception(StringTable.DocumentNotFoundMessage());
            }
            return result;
        }

        /// <summary>
        /// Получить имя файла из заданного имени и имени записи
        /// </summary>
        /// <param name="pName"></param>
        /// <param name="pClaimDocId"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetSpecialAccountFolder(string pName, Guid pClaimDocId, IDbTransaction argtran = null)
        {
            // Same naming rule as GetSpecialAccountPath, with pName in place of the debtor code
            // and no debtor lookup; a missing record raises an exception with the record-not-found
            // text.
            RecordSet2 records = RecordQueries.LoadByIdInTransaction(pClaimDocId, argtran, null);
            string result;
            if (records.Records.Count > 0)
            {
                int len = 147 - AppConfig.Instance().ActiveFolder().Length;
                if (len <= 3)
                    throw new Exception(StringTable.LocalText525());
                result = CommonHelpers.SanitizeFileName(Strings.Left(pName, len) + StringTable.LocalText487() + records.Records[0].FileName);
            }
            else
                throw new Exception(StringTable.RecordNotFoundMessage());
            return result;
        }

        /// <summary>
        /// Сформировать имя папки из фамилии и инициалов; при совпадении с существующим использовать полное имя
        /// </summary>
        /// <param name="pRow"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string BuildUniqueName(ManagerDataSet.ManagerRow pRow, IDbTransaction argtran = null)
        {
            // Short form: the prefix, Column03, the separator, the upper-cased first letter of
            // trimmed Column02, plus the first letter of Column04 when that is not blank; e.g.
            // Column03 Abc, Column02 def and Column04 ghi give prefix + Abc + separator + DG.
            string name = pRow.Column03;
            // Column02 must hold a non-blank value, since indexing [0] on an empty trimmed string
            // throws IndexOutOfRangeException.
            name = name + StringTable.NameSeparator() + pRow.Column02.Trim().ToUpper()[0].ToString();
            if (!pRow.IsColumn04Null() && !string.IsNullOrWhiteSpace(pRow.Column04))
            {
                name += pRow.Column04.Trim().ToUpper()[0].ToString();
            }
            name = CommonHelpers.SanitizeFileName(StringTable.FolderNamePrefix() + name);
            // NameExists receives Column01 along with the name. On a match the long form is used:
            // the prefix, Column03, the separator, the whole Column02, the separator and the first
            // character of Column04 as stored, neither trimmed nor upper-cased; e.g. prefix + Abc
            // + separator + def + separator + g.
            if (DebtorRepository2.NameExists(name, pRow.Column01, argtran))
            {
                name = CommonHelpers.SanitizeFileName(StringTable.FolderNamePrefix() + pRow.Column03 + StringTable.NameSeparator() + pRow.Column02 + StringTable.NameSeparator() + (pRow.IsColumn04Null() || string.IsNullOrWhiteSpace(pRow.Column04) ? string.Empty : pRow.Column04.Substring(0, 1)));
            }
            return name;
        }

        /// <summary>
        ///  Получить папку документа по коду записи процедуры, при отсутствии создать её
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string GetDocumentFolder(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            // The first procedure row is read without a count check, so an identifier with no
            // procedure throws from the row indexer.
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifierInTransaction(pGuidClaimDoc, argtran);
            // The ids come from the procedure row itself: DebtorId and DocumentId give the
            // document name, and ManagerId picks the manager folder.
            string fileName = GetSpecialAccountPath(procedures.Procedures[0].DebtorId, procedures.Procedures[0].DocumentId, argtran);
            string dirPath = GetFullFilePathById(procedures.Procedures[0].ManagerId, argtran);
            if (procedures.Procedures[0].FlagValue1)
            {
                dirPath = Path.Combine(dirPath, StringTable.FilesFolderName());
            }
            // Only the parent folder is created. Callers such as EnsureStandardFolders turn the
            // returned path, which ends in the document name, into a folder: their CreateDirectory
            // call creates it as a parent.
            if (!Directory.Exists(dirPath))
            {
                Directory.CreateDirectory(dirPath);
            }
            return Path.Combine(dirPath, fileName);
        }

        /// <summary>
        ///  Папка документа с вложенными папками, недостающие создаются
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <param name="argtran"></param>
        /// <returns></returns>
        public static string EnsureStandardFolders(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            string dirPath = GetDocumentFolder(pGuidClaimDoc, argtran);

            string outdirname = System.IO.Path.Combine(dirPath, StringTable.LocalText442());

            // When the output folder is missing, it is created along with its three subfolders;
            // otherwise each subfolder is checked and only the missing ones are made, so a partly
            // deleted tree is completed.
            if ((!Directory.Exists(Path.Combine(dirPath, StringTable.LocalText442()))))
            {
                Directory.CreateDirectory(outdirname);
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName1()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName2()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName3()));
            }
            else
            {
                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName1()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName1()));
                }
                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName2()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName2()));
                }
                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName3()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName3()));
                }
            }
            // Returns the output folder, not one of its subfolders.
            return outdirname;
        }


        public static string EnsureSecondaryFolders(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            string dirPath = GetDocumentFolder(pGuidClaimDoc, argtran);

            string outdirname = System.IO.Path.Combine(dirPath, StringTable.SubfolderName4());

            // Same pattern as EnsureStandardFolders, with five subfolders under the SubfolderName4
            // folder.
            if ((!Directory.Exists(Path.Combine(dirPath, StringTable.SubfolderName4()))))
            {
                Directory.CreateDirectory(outdirname);
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName5()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName6()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName7()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName8()));
                Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName9()));
            }
            else
            {
                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName5()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName5()));
                }

                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName6()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName6()));
                }

                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName7()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName7()));
                }

                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName8()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName8()));
                }

                if ((!Directory.Exists(Path.Combine(outdirname, StringTable.SubfolderName9()))))
                {
                    Directory.CreateDirectory(Path.Combine(outdirname, StringTable.SubfolderName9()));
                }
            }

            return outdirname;
        }

        public static string EnsureSingleSubfolder(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            string dirPath = GetDocumentFolder(pGuidClaimDoc, argtran);

            string outdirname = System.IO.Path.Combine(dirPath, StringTable.SubfolderName10());

            // Creates only this one subfolder; the document folder above it comes into being with
            // it, since CreateDirectory builds missing parents.
            if ((!Directory.Exists(Path.Combine(dirPath, StringTable.SubfolderName10()))))
            {
                Directory.CreateDirectory(outdirname);
            }

            return outdirname;
        }

        /// <summary>
        /// Проверка существования папок документа и создание недостающих
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <param name="pGuidClaim"></param>
        /// <param name="pNameSender"></param>
        /// <returns></returns>
        public static bool EnsureAllSubfolders(Guid pGuidClaimDoc, Guid pGuidClaim, Guid pNameSender)
        {
            // Eleven names, each created directly under the document path when missing.
            string[] tListDir = { StringTable.SubfolderName11(), StringTable.SubfolderName4(), StringTable.SubfolderName7(), StringTable.SubfolderName8(), StringTable.SubfolderName12(), StringTable.SubfolderName13(), StringTable.SubfolderName14(), StringTable.SubfolderName15(), StringTable.SubfolderName16(), StringTable.SubfolderName17(), StringTable.SubfolderName18() };

            // The three ids go to GetDocumentPath as its manager, debtor and document ids, in that
            // order; that call also creates the parent folder.
            string outdirname = GetDocumentPath(pGuidClaimDoc, pGuidClaim, pNameSender, null);

            if ((!Directory.Exists(outdirname)))
            {
                Directory.CreateDirectory(outdirname);
            }

            for (int i = 0; i <= tListDir.Length - 1; i++)
            {
                string mListDir = Path.Combine(outdirname, tListDir[i]);
                if ((!Directory.Exists(mListDir)))
                {
                    Directory.CreateDirectory(mListDir);
                }
            }

            // Every path that does not throw returns true; failures surface as exceptions from the
            // lookups or from CreateDirectory.
            return true;
        }

        public static void EnsureRootFolder()
        {
            string dirStruct = GetConfiguredRootPath();
            if ((!Directory.Exists(dirStruct)))
            {
                Directory.CreateDirectory(dirStruct);
            }
        }


        public static string GetConfiguredRootPath()
        {
            // A relative DataRootFolder is resolved against the folder of the executing assembly,
            // not against ActiveFolder.
            string dirpath = AppConfig.Instance().DataRootFolder;

            if (!System.IO.Path.IsPathRooted(dirpath))
            {
                dirpath = System.IO.Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), dirpath);
            }

            // The service folder name is appended whether the configured root was relative or
            // rooted.
            string serviceDir = StringTable.ServiceFolderName();
            return Path.Combine(dirpath, serviceDir);
        }

        /// <summary>
        /// Создает папку файлов внутри папки документа по коду
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <param name="argtran"></param>
        public static void EnsureDocumentFolder(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            // GetDocumentFolderObject is called with a null transaction, so argtran plays no part
            // here; its object result is a string and is turned back into one by Convert.ToString.
            string dirCreateFilesByGuid = Convert.ToString(GetDocumentFolderObject(pGuidClaimDoc, null));
            if ((!Directory.Exists(dirCreateFilesByGuid)))
            {
                Directory.CreateDirectory(dirCreateFilesByGuid);
            }
        }

        /// <summary>
        /// Returns the files subfolder path under GetDocumentFolder, typed as object; nothing is
        /// created.
        /// </summary>
        public static object GetDocumentFolderObject(Guid pGuidClaimDoc, IDbTransaction argtran = null)
        {
            string serviceDir = GetDocumentFolder(pGuidClaimDoc, argtran);
            string filesDir = StringTable.SubfolderName19();
            return System.IO.Path.Combine(serviceDir, filesDir);
        }

        public static void SaveRecord(Guid pGuidClaimDoc, string pInDirPath, string pOutDirPath, IDbTransaction argtran = null)
        {
            // Passes all four arguments to FolderRelocator.Run unchanged.
            FolderRelocator.Run(pGuidClaimDoc, pInDirPath, pOutDirPath, argtran);
        }

        public static string GetFirstSubfolder(Guid pGuidClaimDoc)
        {
            // Makes sure the SubfolderName4 folder of the document and its SubfolderName6 child
            // exist, then returns the child; no transaction is used.
            string filesDir = System.IO.Path.Combine(GetDocumentFolder(pGuidClaimDoc, null), StringTable.SubfolderName4());

            if ((!Directory.Exists(filesDir)))
            {
                Directory.CreateDirectory(filesDir);
                Directory.CreateDirectory(Path.Combine(filesDir, StringTable.SubfolderName6()));
            }
            else if ((!Directory.Exists(Path.Combine(filesDir, StringTable.SubfolderName6()))))
            {
                Directory.CreateDirectory(Path.Combine(filesDir, StringTable.SubfolderName6()));
            }

            return System.IO.Path.Combine(filesDir, StringTable.SubfolderName6());
        }

        public static string GetSecondSubfolder(Guid pGuidClaimDoc)
        {
            // Same as GetFirstSubfolder, for the SubfolderName8 folder and its SubfolderName20
            // child.
            string wayDir = System.IO.Path.Combine(GetDocumentFolder(pGuidClaimDoc, null), StringTable.SubfolderName8());

            if ((!Directory.Exists(wayDir)))
            {
                Directory.CreateDirectory(wayDir);
                Directory.CreateDirectory(Path.Combine(wayDir, StringTable.SubfolderName20()));
            }
            else if ((!Directory.Exists(Path.Combine(wayDir, StringTable.SubfolderName20()))))
            {
                Directory.CreateDirectory(Path.Combine(wayDir, StringTable.SubfolderName20()));
            }

            return System.IO.Path.Combine(wayDir, StringTable.SubfolderName20());
        }
    }
}
