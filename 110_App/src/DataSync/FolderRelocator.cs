/*
 * Renames the document folders of a managed procedure's objects, and of the procedures themselves,
 * from the loan folder name to the archive folder name. Run builds an instance, and Change loads
 * the procedure's rows in the given transaction. ProcedureDirs and ProcedureArcDirs then collect
 * source-to-target pairs and their reverse in two shared dictionaries, refusing paths that clash,
 * and LoanProcedureObjDirs performs the renames. If any rename fails, the completed ones are moved
 * back in reverse order and a DocumentException is thrown. ProcedureArcDirs reads the
 * per-procedure folder cache that ProcedureDirs fills, so the call order in Change must stay.
 */
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace DataSync
{
    internal class FolderRelocator
    {
        private readonly Guid manProcedureId;

        private readonly string loanDirNameTemplate;

        private readonly string loanArcDirNameTemplate;

        private IDbTransaction transaction;

        /// <summary>
        /// Cache from procedure id to its document folder, filled in ProcedureDirs and read in
        /// ProcedureArcDirs.
        /// </summary>
        private Dictionary<Guid, string> proceduresDirDic;

        private ManagerProcedureDataSet tableAdapter;

        private ILog eventLog;

        public static void Run(Guid manProcedureId, string loanDirNameTemplate, string loanArcDirNameTemplate, IDbTransaction transaction = null)
        {
            FolderRelocator procObjDirChanger = new FolderRelocator(manProcedureId, loanDirNameTemplate, loanArcDirNameTemplate, transaction);
            procObjDirChanger.Change();
        }

        private FolderRelocator(Guid manProcedureId, string loanDirNameTemplate, string loanArcDirNameTemplate, IDbTransaction transaction = null)
        {
            this.tableAdapter = null;
            this.eventLog = LogManager.GetLogger(typeof(FolderRelocator));
            this.manProcedureId = manProcedureId;
            // Both templates are sanitized once here, so every folder name built from them later
            // uses the sanitized form.
            this.loanDirNameTemplate = CommonHelpers.SanitizeFileName(loanDirNameTemplate);
            this.loanArcDirNameTemplate = CommonHelpers.SanitizeFileName(loanArcDirNameTemplate);
            this.transaction = transaction;
        }

        private void Change()
        {
            // dirPaths maps each existing source folder to its target; arcDirPaths holds the same
            // pairs reversed and serves both the clash checks and the undo of renames.
            Dictionary<string, string> dirPaths = new Dictionary<string, string>();
            Dictionary<string, string> arcDirPaths = new Dictionary<string, string>();
            this.proceduresDirDic = new Dictionary<Guid, string>();
            this.tableAdapter = ProcedureService.LoadInTransaction(this.manProcedureId, this.transaction, null);
            this.ProcedureDirs(dirPaths, arcDirPaths);
            this.ProcedureArcDirs(dirPaths, arcDirPaths);
            this.LoanProcedureObjDirs(dirPaths, arcDirPaths);
        }

        private void ProcedureDirs(Dictionary<string, string> dirPaths, Dictionary<string, string> arcDirPaths)
        {
            IEnumerator<ManagerProcedureDataSet.ManagerProcedureRow> enumerator = default;
            try {
                enumerator = this.tableAdapter.ManagerProcedure.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    ManagerProcedureDataSet.ManagerProcedureRow current = enumerator.Current;
                    string eRMProcedureObjsDir = null;
                    // Resolves each procedure folder once per procedure id, even when many rows
                    // share it.
                    if (this.proceduresDirDic.ContainsKey(current.ProcedureId))
                    {
                        eRMProcedureObjsDir = this.proceduresDirDic[current.ProcedureId];
                    }
                    else
                    {
                        eRMProcedureObjsDir = DocumentPaths.GetFullFilePathById(current.ProcedureId, this.transaction);
                        this.proceduresDirDic.Add(current.ProcedureId, eRMProcedureObjsDir);
                    }
                    string str = Path.Combine(eRMProcedureObjsDir, DocumentPaths.GetSpecialAccountFolder(this.loanDirNameTemplate, current.ObjectId, this.transaction));
                    string str1 = Path.Combine(eRMProcedureObjsDir, DocumentPaths.GetSpecialAccountFolder(this.loanArcDirNameTemplate, current.ObjectId, this.transaction));
                    // Only folders that exist become pairs; objects without a loan folder are
                    // skipped.
                    if (Directory.Exists(str))
                    {
                        // Rejects a source that is already another pair's target, and a target
                        // that is already another pair's source, so no rename lands on a folder
                        // that another rename moves. A second row producing the same source or
                        // target also makes Dictionary.Add throw ArgumentException.
                        if (arcDirPaths.ContainsKey(str))
                        {
                            throw new InvalidOperationException(string.Format(StringTable.DuplicateLoanDirMessage(), str));
                        }
                        if (dirPaths.ContainsKey(str1))
                        {
                            throw new InvalidOperationException(string.Format(StringTable.DuplicateLoanArcDirMessage(), str1));
                        }
                        dirPaths.Add(str, str1);
                        arcDirPaths.Add(str1, str);
                    }
                }
            } finally {
                if (enumerator != null) {
                    enumerator.Dispose();
                }
            }
        }

        private void ProcedureArcDirs(Dictionary<string, string> dirPaths, Dictionary<string, string> arcDirPaths)
        {
            // Gathers each distinct procedure id once, however many object rows refer to it.
            HashSet<Guid> guids = new HashSet<Guid>();
            ManagerProcedureDataSet.ManagerProcedureRow exp = null;

            IEnumerator<ManagerProcedureDataSet.ManagerProcedureRow> iEnumerator = default;
            try
            {
                iEnumerator = this.tableAdapter.ManagerProcedure.GetEnumerator();
                while (iEnumerator.MoveNext())
                {
                    exp = iEnumerator.Current;
                    if (guids.Contains(exp.ProcedureId))
                    {
                        continue;
                    }
                    guids.Add(exp.ProcedureId);
                }
            }
            finally
            {
                if (iEnumerator != null)
                {
                    iEnumerator.Dispose();
                }
            }
            foreach (Guid current in guids)
            {
                // Every id here comes from the same rows ProcedureDirs walked, so the cache
                // already holds it.
                string item = this.proceduresDirDic[current];
                // Procedure-level folders are the procedure folder combined with each template,
                // then turned into rooted paths.
                string str = DocumentPaths.BuildSafePath(item, this.loanDirNameTemplate);
                str = DocumentPaths.GetRootedPath(str);
                string str1 = DocumentPaths.BuildSafePath(item, this.loanArcDirNameTemplate);
                str1 = DocumentPaths.GetRootedPath(str1);
                if (!Directory.Exists(str))
                {
                    continue;
                }
                // Here the checks are that the source is not already a source and the target not
                // already a target, unlike the pair of checks in ProcedureDirs.
                if (dirPaths.ContainsKey(str))
                {
                    throw new InvalidOperationException(string.Format(StringTable.DuplicateProcedureLoanDirMessage(), str));
                }
                if (arcDirPaths.ContainsKey(str1))
                {
                    throw new InvalidOperationException(string.Format(StringTable.DuplicateProcedureLoanArcDirMessage(), str1));
                }
                dirPaths.Add(str, str1);
                arcDirPaths.Add(str1, str);
            }
        }

        private void LoanProcedureObjDirs(Dictionary<string, string> dirPaths, Dictionary<string, string> arcDirPaths)
        {
            Stack<string> strs = new Stack<string>();

            string key = null;
            string item = null;
            try
            {
                // Each target is pushed only after its rename returns, so the stack holds exactly
                // the completed renames, newest on top.
                foreach (string dirPath in dirPaths.Keys)
                {
                    key = dirPath;
                    item = dirPaths[key];
                    this.ChangeDirName(key, item);
                    strs.Push(item);
                }
            }
            catch (Exception exception2)
            {
                ProjectData.SetProjectError(exception2);
                Exception exception1 = exception2;
                // Undo runs newest first, moving each target back to the source found in
                // arcDirPaths. A failed undo is logged and the remaining ones still run.
                while (strs.Any<string>())
                {
                    string str = strs.Pop();
                    string item1 = arcDirPaths[str];
                    try
                    {
                        this.ChangeDirName(str, item1);
                    }
                    catch (Exception exception3)
                    {
                        ProjectData.SetProjectError(exception3);
                        Exception exception = exception3;
                        this.eventLog.Error(string.Format(StringTable.RestoreDirNameFailedMessage(), str, item1), exception);
                        ProjectData.ClearProjectError();
                    }
                }
                // key and item still hold the pair whose rename failed, and the original exception
                // is kept as the inner exception.
                throw new DocumentException(key, item, StringTable.ChangeDirNamesFailedMessage(), exception1);
            }
        }

        private void ChangeDirName(string oldDirFullPath, string newDirFullPath)
        {
            // Full paths make the comparisons below independent of relative forms.
            oldDirFullPath = Path.GetFullPath(oldDirFullPath);
            newDirFullPath = Path.GetFullPath(newDirFullPath);
            // A source that does not exist is skipped without error.
            if (!Directory.Exists(oldDirFullPath))
            {
                return;
            }
            // Example: from C:\D\loan to C:\D\LOAN the paths match ignoring case but not exactly,
            // so the move goes through a free temporary name in two steps. Every other pair is
            // moved directly.
            bool flag = string.Equals(oldDirFullPath, newDirFullPath);
            if (!string.Equals(oldDirFullPath, newDirFullPath, StringComparison.OrdinalIgnoreCase) || flag)
            {
                Directory.Move(oldDirFullPath, newDirFullPath);
                return;
            }
            object tempPath = this.GetTempPath(oldDirFullPath);
            Directory.Move(oldDirFullPath, Conversions.ToString(tempPath));
            Directory.Move(Conversions.ToString(tempPath), newDirFullPath);
        }

        /// <summary>
        /// Starts from the source path, which exists, so at least one numbered candidate is built.
        /// It returns the first TempDirPathFormat result, with counter 1, 2 and so on, that does
        /// not exist; the checked addition throws OverflowException instead of wrapping.
        /// </summary>
        private string GetTempPath(string oldDirFullPath)
        {
            int num = 0;
            string str = oldDirFullPath;
            while (Directory.Exists(str))
            {
                num = checked(num + 1);
                str = string.Format(StringTable.TempDirPathFormat(), oldDirFullPath, num);
            }
            return str;
        }
    }
}
