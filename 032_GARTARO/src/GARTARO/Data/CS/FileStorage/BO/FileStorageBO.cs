/*
 * Derives the names of storage folders for a manager, a debtor and a procedure, and combines them
 * under the configured file-storage root. The names come from values read through FileStorageDAO
 * on the shared connection and optional transaction, or from strings passed in. Each derived
 * manager or debtor segment goes through NormalizeFilePath so that it stays a single folder name.
 * A closed procedure is placed under an "Архив" subfolder of the manager folder.
 */
using System;
using System.Data;
using System.Text;

namespace GARTARO.Data.CS.FileStorage.BO
{
    public class FileStorageBO
    {
        /// <summary>
        /// Debtor names are cut to 247 − 100 − length of the root path; if that leaves fewer than 3
        /// characters, the debtor-folder methods throw. Example: a 20-character root allows 127
        /// characters.
        /// </summary>
        private const int MAX_FM_NAME_PATH = 247;
        private const int MAX_NAME_FOLDER_LENGTH = 100;
        private const int MIN_DEBTOR_NAME_COUNT = 3;

        private const string ARCHIVE_FOLDER = "Архив";

        private IDbConnection _Conn;
        private DAO.FileStorageDAO _FileStorageDAO;

        public FileStorageBO(IDbConnection conn)
        {
            this._Conn = conn;
            // The DAO works on the same connection the BO was given.
            this._FileStorageDAO = new DAO.FileStorageDAO(_Conn);
        }

        /// <summary>
        /// A saved folder and the built one are both normalized, as in the lookup by manager id
        /// below.
        /// </summary>
        public string GetManagerFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            // The saved filestorage value wins when it is non-empty; a null or empty value falls
            // through to the name built from the manager's full name.
            var folder = _FileStorageDAO.GetSavedManagerFolderByManprocId(manprocId, tr);

            if (!string.IsNullOrEmpty(folder))
            {
                return NormalizeFilePath(folder);
            }

            folder = _FileStorageDAO.GetManagerFolderFromFullnameByManprocId(manprocId, tr);

            return NormalizeFilePath(folder);
        }

        public string GetManagerFolderByManagerId(Guid managerId, IDbTransaction tr = null)
        {
            // Same lookup order as GetManagerFolderByManprocId, keyed by manager id.
            var folder = _FileStorageDAO.GetSavedManagerFolderByManagerId(managerId, tr);

            if (!string.IsNullOrEmpty(folder))
            {
                return NormalizeFilePath(folder);
            }

            folder = _FileStorageDAO.GetManagerFolderFromFullnameByManagerId(managerId, tr);

            return NormalizeFilePath(folder);
        }

        public string GetManagerFolder(string mLastname, string mFirstname, string mMiddlename)
        {
            return sGetManagerFolder(mLastname, mFirstname, mMiddlename);
        }

        /// <summary>
        /// firstname and middlename must not be null, since their Length is read. Example: "Ab",
        /// "Cd", "" gives "Документы Ab C"; three empty strings give "Документы " with a trailing
        /// space, which normalization trims to "Документы".
        /// </summary>
        public static string sGetManagerFolder(string mLastname, string mFirstname, string mMiddlename)
        {
            var returnValue = new StringBuilder();

            returnValue.Append("Документы");
            returnValue.AppendFormat(" {0}", mLastname);

            if (mFirstname.Length >= 1 || mMiddlename.Length >= 1)
            {
                returnValue.Append(" ");

                if (mFirstname.Length >= 1)
                {
                    returnValue.Append(mFirstname[0]);
                }

                if (mMiddlename.Length >= 1)
                {
                    returnValue.Append(mMiddlename[0]);
                }
            }

            return NormalizeFilePath(returnValue.ToString());
        }

        public string GetDebtorFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            // The limit is checked before any query, so a root path that is too long fails without
            // a database round trip; GetDebtorFolder repeats the check.
            var maxDebtorNameLength = MAX_FM_NAME_PATH - MAX_NAME_FOLDER_LENGTH - OBVEVO.Common.Settings.Instance.AConnectedFMRoot.Length;

            if (maxDebtorNameLength < MIN_DEBTOR_NAME_COUNT)
            {
                throw new Exception("Невозможно создать раздел в файловом хранилище");
            }

            var debtorName = _FileStorageDAO.GetDebtorNameByManprocId(manprocId, tr);
            var procedureShortname = _FileStorageDAO.GetProcedureTypeShortnameByManprocId(manprocId, tr);

            return GetDebtorFolder(debtorName, procedureShortname);
        }

        public string GetDebtorFolder(Guid debtorId, Guid procedureId, IDbTransaction tr = null)
        {
            var maxDebtorNameLength = MAX_FM_NAME_PATH - MAX_NAME_FOLDER_LENGTH - OBVEVO.Common.Settings.Instance.AConnectedFMRoot.Length;
                       
            if (maxDebtorNameLength < MIN_DEBTOR_NAME_COUNT)
            {
                throw new Exception("Невозможно создать раздел в файловом хранилище");
            }

            var debtorName = _FileStorageDAO.GetDebtorNameByDebtorId(debtorId, tr);
            var procedureShortname = _FileStorageDAO.GetProcedureTypeShortnameByProcedureId(procedureId, tr);

            return GetDebtorFolder(debtorName, procedureShortname);
        }

        public string GetDebtorFolder(string debtorName, string procType)
        {
            var maxDebtorNameLength = MAX_FM_NAME_PATH - MAX_NAME_FOLDER_LENGTH - OBVEVO.Common.Settings.Instance.AConnectedFMRoot.Length;

            if (maxDebtorNameLength < MIN_DEBTOR_NAME_COUNT)
            {
                throw new Exception("Невозможно создать раздел в файловом хранилище");
            }

            // Example: name "Alpha" with type "X" gives "Alpha, X"; a null name formats as empty
            // and gives ", X".
            return NormalizeFilePath(string.Format("{0}, {1}", getCut(debtorName, maxDebtorNameLength), procType));
        }

        public string GetProcedureFolder(Guid manprocId, IDbTransaction tr = null)
        {
            // All three reads share the caller's transaction.
            var isClosed = _FileStorageDAO.IsProcedureClosed(manprocId, tr);
            var debtorFolder = GetDebtorFolderByManprocId(manprocId, tr);
            var managerFolder = GetManagerFolderByManprocId(manprocId, tr);

            return GetProcedureFolder(managerFolder, debtorFolder, isClosed);
        }

        public string GetProcedureFolder(Guid managerId, Guid debtorId, Guid procedureId, IDbTransaction tr = null)
        {
            var isClosed = _FileStorageDAO.IsProcedureClosed(managerId, debtorId, procedureId, tr);
            var managerFolder = GetManagerFolderByManagerId(managerId, tr);
            var debtorFolder = GetDebtorFolder(debtorId, procedureId, tr);

            return GetProcedureFolder(managerFolder, debtorFolder, isClosed);
        }

        /// <summary>
        /// isClosed inserts "Архив" between the manager and debtor folders, giving
        /// root\manager\Архив\debtor instead of root\manager\debtor.
        /// </summary>
        public string GetProcedureFolder(string managerFolder, string debtorFolder, bool isClosed)
        {
            if (isClosed)
            {
                return System.IO.Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, managerFolder, ARCHIVE_FOLDER, debtorFolder);
            }
            return System.IO.Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, managerFolder, debtorFolder);
        }

        /// <summary>
        /// Returns at most Count leading characters; null and empty values pass through unchanged.
        /// </summary>
        private string getCut(string mValue, int Count)
        {
            if (String.IsNullOrEmpty(mValue))
                return mValue;
            if (mValue.Length < Count)
                return mValue;
            return mValue.Substring(0, Count);
        }

        /// <summary>
        /// Strips guillemets and double quotes, maps backslash, slash and '*' to '-', maps '&lt;',
        /// '&gt;', '|' and ':' to spaces and '?' to '_', then drops whatever
        /// Path.GetInvalidPathChars still lists. Mapping the slashes keeps the value one path
        /// segment. Example: " «Alpha» A/B: C?" becomes "Alpha A-B  C_". Null input throws because
        /// Trim is called on it.
        /// </summary>
        public static string NormalizeFilePath(string pathName)
        {
            StringBuilder returnValue = new StringBuilder();

            returnValue.Append(pathName.Trim());

            var left = '«';
            var right = '»';

            returnValue.Replace(left.ToString(), "" );
            returnValue.Replace(right.ToString(), "");
            returnValue.Replace('\\', '-');
            returnValue.Replace('/', '-');
            returnValue.Replace('<', ' ');
            returnValue.Replace('>', ' ');
            returnValue.Replace('?', '_');
            returnValue.Replace("\"", "");
            returnValue.Replace('|', ' ');
            returnValue.Replace(':', ' ');
            returnValue.Replace('*', '-');

            foreach (var pathChar in System.IO.Path.GetInvalidPathChars())
            {
                returnValue.Replace(pathChar.ToString(), string.Empty);
            }

            return returnValue.ToString();
        }

        public string GetAuctionFolder(Guid manprocId, IDbTransaction tr = null)
        {
            return System.IO.Path.Combine(GetProcedureFolder(manprocId, tr), "Торги");
        }

        /// <summary>
        /// Lots share the auction folder.
        /// </summary>
        public string GetLotsFolder(Guid manprocId, IDbTransaction tr = null)
        {
            return GetAuctionFolder(manprocId, tr);
        }
    }
}
