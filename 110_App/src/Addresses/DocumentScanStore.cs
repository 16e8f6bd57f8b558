/*
 * Keeps an account's list of document scans in step with the scan files on disk. Every read goes
 * through Name, which loads the list from the repository, turns stored relative paths into
 * absolute ones under the account's scan folder and drops entries whose files are gone. Every
 * write goes through SaveDocumentScanList, which stores the list with its paths made relative
 * again. PrintScan copies a chosen file into that folder, replaces any scan of the same type once
 * the user confirms, and then calls a repository method picked by the type. Messages and
 * confirmations go through one IConfirmDialog, which the FilePicker shares when one is injected.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using Newtonsoft.Json;
using log4net;
using App.Resources;
using App.Bridge;
using App.Browser;
using App.Browsing;
using App.DocumentScanning;
using OBVEVO.Domain.DocumentScans;

namespace Addresses
{
    public class DocumentScanStore : IScanRepository, IScanPrinter
    {
        public const string PassportType = "паспорт";

        public const string TaxpayerIdType = "инн";

        public const string PensionIdType = "снилс";

        private readonly Guid idUser;
        private readonly Guid idLicAccount;
        private readonly IDocumentScanRepository storageReferences;
        private readonly ILog log;
        private readonly IConfirmDialog notifyProvider;
        /// <summary>
        /// Created in the constructor and reused by every PrintScans call, so any state the picker
        /// keeps carries over from one pick to the next.
        /// </summary>
        private FilePicker typeFileSelector;

        ///<summary>Конструктор.</summary>
        ///<param name="storageReference">Хранилище путей к хранилищам.</param>
        ///<param name="idUser">Идентификатор пользователя.</param>
        ///<param name="idLicAccount">Идентификатор лицевого счета.</param>
        public DocumentScanStore(IDocumentScanRepository storageReference, Guid idUser, Guid idLicAccount)
        {
            this.idLicAccount = idLicAccount;
            this.idUser = idUser;
            storageReferences = storageReference;
            log = LogManager.GetLogger(typeof(DocumentScanStore));
            // The internal constructor runs this one first and then overwrites both this notifier
            // and the picker's, so all dialogs go through the injected implementation.
            notifyProvider = new MessageDialogAdapter();
            typeFileSelector = new FilePicker();
        }

        ///<summary>Конструктор.</summary>
        ///<param name="storageReference">Хранилище путей к хранилищам.</param>
        ///<param name="idUser">Идентификатор пользователя.</param>
        ///<param name="idLicAccount">Идентификатор лицевого счета.</param>
        ///<param name="notify">Имплементация UI-инструментов.</param>
        internal DocumentScanStore(IDocumentScanRepository storageReference, Guid idUser, Guid idLicAccount, IConfirmDialog notify) : this(storageReference, idUser, idLicAccount)
        {
            this.notifyProvider = notify;
            typeFileSelector.Notifier = notify;
        }

        /// <summary>
        /// Builds a fresh list on each call. The Type values are the keys PrintScan uses to look up
        /// display text, and the values UpdateFilePathFlag compares against.
        /// </summary>
        private List<DocumentEntry> GetDocumentTypes()
        {
            return new List<DocumentEntry>()
      {
        new DocumentEntry() { Text = StringTable.EtP(), Type = StringTable.CGv(), DocumentName = StringTable.Etp() },
        new DocumentEntry() { Text = StringTable.Bwl(), Type = StringTable.EtQ(), DocumentName = StringTable.Bwl() },
        new DocumentEntry() { Text = StringTable.Etq(), Type = StringTable.EtR(), DocumentName = StringTable.Etq() }
      };
        }

        ///<summary>Метод используется для выбора локального файла.</summary>
        ///<param name="watermark">Указатель на окно для отображения сообщений в виде всплывающих окон.</param>
        public string PrintScans(IWin32Window watermark = null)
        {
            // Returns the picker's result unchanged, which is an empty string when the user
            // cancels the first dialog.
            return typeFileSelector.PickFile(watermark);
        }
        public string Sku()
        {
            // Serialized with DocumentEntry's JsonProperty names, so each item becomes an object
            // with text, type and documentName fields.
            return JsonConvert.SerializeObject(GetDocumentTypes());
        }

        ///<summary>Метод используется для добавления нового документа.</summary>
        ///<param name="selectedFile">Добавляемый документ.</param>
        ///<param name="watermark">Указатель на окно для отображения сообщений в виде всплывающих окон.</param>
        ///<returns>Сведения о документе.</returns>
        public DocumentScanList PrintScan(DocumentScan selectedFile, IWin32Window watermark = null)
        {
            try
            {
                // Name has already resolved absolute paths and dropped entries whose files are
                // missing, so any entry found below pointed at an existing file when it was
                // loaded.
                DocumentScanList scanDocumentList = Name();
                List<DocumentEntry> documentDataList = GetDocumentTypes();
                Dictionary<string, string> documentTypeDict = new Dictionary<string, string>();
                foreach (DocumentEntry docdata in documentDataList)
                {
                    // Add throws on a repeated Type; the catch below turns that into an error
                    // message and a null result.
                    documentTypeDict.Add(docdata.Type, docdata.Text);
                }
                string ppaFolder = storageReferences.GetScanPath(idLicAccount, idUser);
                Directory.CreateDirectory(ppaFolder);

                if (!File.Exists(selectedFile.FilePath))
                {
                    notifyProvider.ShowMessage(watermark, StringTable.Etr() + selectedFile.FilePath);
                    return null;
                }

                // A null Type on either side is replaced by the same fallback value, so two
                // untyped scans count as the same type. Only the first match is used here, but
                // every match is removed further down.
                DocumentScan oldDocument = scanDocumentList.DocumentsList.FirstOrDefault(dm => (dm.Type ?? StringTable.ao()) == (selectedFile.Type ?? StringTable.ao()));
                string oldPath = null;
                if (oldDocument != null)
                {
                    var path = oldDocument.FilePath;
                    //Если да - запрос пользователю на подтверждение замены.
                    var documentType = StringTable.bfW() + documentTypeDict[oldDocument.Type] + StringTable.bfw();
                    // The old file is deleted only when the user confirms and it still exists,
                    // after the new one is copied; otherwise nothing is replaced.
                    if (notifyProvider.Confirm(watermark, documentType) && File.Exists(path))
                    {
                        oldPath = path;
                    }
                    else
                    {
                        return null;
                    }
                }

                // The stored name is the user's name plus the source file's extension. For
                // example, Name "scan1" and source "C:\in\a.PDF" give "scan1.PDF".
                var filename = selectedFile.Name + Path.GetExtension(selectedFile.FilePath);
                selectedFile.Name = filename;
                var fullFileName = Path.Combine(ppaFolder, filename);
                // Copying a file onto itself throws, so the copy is skipped when the chosen file
                // already is the target. Otherwise an existing target is overwritten.
                if (!string.Equals(Path.GetFullPath(selectedFile.FilePath), Path.GetFullPath(fullFileName), StringComparison.OrdinalIgnoreCase))
                {
                    File.Copy(selectedFile.FilePath, fullFileName, true);
                }
                // Without this check, replacing a scan with a file of the same name would delete
                // the file that was just copied.
                if (oldPath != null && !string.Equals(Path.GetFullPath(oldPath), Path.GetFullPath(fullFileName), StringComparison.OrdinalIgnoreCase))
                {
                    File.Delete(oldPath);
                }

                selectedFile.FilePath = fullFileName;
                // Removes every entry of this type, not only the one found above, so after the add
                // this type has exactly one entry.
                scanDocumentList.DocumentsList.RemoveAll(d => (d.Type ?? StringTable.ao()) == (selectedFile.Type ?? StringTable.ao()));
                scanDocumentList.DocumentsList.Add(selectedFile);
                // The list is saved first, which again drops entries with missing files. Only then
                // is the repository method for the new scan's type called.
                SaveDocumentScanList(scanDocumentList);
                UpdateFilePathFlag(selectedFile);
                return scanDocumentList;
            }
            catch (Exception ex)
            {
                // Any failure, including a failed copy or a missing type key, is shown to the user
                // and returned as null instead of being thrown. Unlike ListScans, nothing is
                // logged.
                notifyProvider.ShowMessage(watermark, StringTable.EtS() + ex.Message + StringTable.CQA());
                return null;
            }

        }

        ///<summary>Метод используется для удаления документа.</summary>
        ///<param name="watermark">Указатель на окно для отображения сообщений в виде всплывающих окон.</param>
        ///<param name="docForDeleting">Удаляемый документ.</param>
        ///<returns>Сведения о документах.</returns>
        public DocumentScanList ListScans(DocumentScan docForDeleting, IWin32Window watermark)
        {
            try
            {
                DocumentScanList scanDocumentList = Name();

                // The file is deleted before the list changes; if the delete throws, the stored
                // list stays as it was.
                if (File.Exists(docForDeleting.FilePath))
                {
                    File.Delete(docForDeleting.FilePath);
                }

                // An entry is removed only when its path, type and name all match. The save below
                // would drop any entry whose file no longer exists anyway.
                scanDocumentList.DocumentsList.RemoveAll(m => m.FilePath == docForDeleting.FilePath && m.Type == docForDeleting.Type && m.Name == docForDeleting.Name);
                SaveDocumentScanList(scanDocumentList);
                return scanDocumentList;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.Ets(), ex);
                notifyProvider.ShowMessage(watermark, StringTable.EtT() + ex.Message);
                return null;
            }
        }

        ///<summary>Метод используется для получения списка документов.</summary>
        ///<returns>Список документов.</returns>
        public DocumentScanList Name()
        {
            // The list is looked up by account only, while the scan folder below depends on both
            // the account and the user.
            DocumentScanList scanDocumentList = storageReferences.GetScanList(idLicAccount);
            if (scanDocumentList == null)
            {
                scanDocumentList = new DocumentScanList
                {
                    DocumentsList = new List<DocumentScan>()
                };
            }

            DocumentPaths.CombineDocumentPaths(scanDocumentList, storageReferences.GetScanPath(idLicAccount, idUser));
            // Entries whose files were removed outside the program disappear from the returned
            // list here. The stored list keeps them until the next save.
            CheckScanExisting(scanDocumentList);
            return scanDocumentList;
        }

        private void SaveDocumentScanList(DocumentScanList dsl)
        {
            // Drops entries with missing files before storing, so the stored list names only files
            // that exist at save time.
            CheckScanExisting(dsl);
            // Paths are made relative on the result of Clone, and that result is what gets stored.
            DocumentScanList dslCopy = dsl.Clone();
            DocumentPaths.MakePathsRelative(dslCopy, storageReferences.GetScanPath(idLicAccount, idUser));
            storageReferences.SaveScanList(idLicAccount, dslCopy);
        }

        private void CheckScanExisting(DocumentScanList dsListToCheck)
        {
            // Walks backward so that RemoveAt does not shift entries that still have to be
            // checked.
            for (int iterator = dsListToCheck.DocumentsList.Count - 1; iterator >= 0; iterator--)
            {
                if (!File.Exists(dsListToCheck.DocumentsList[iterator].FilePath))
                {
                    dsListToCheck.DocumentsList.RemoveAt(iterator);
                }
            }
        }

        ///<summary>Метод используется для открытия папки с файлами.</summary>
        ///<param name="watermark">Указатель на окно для отображения сообщений в виде всплывающих окон.</param>
        public void Refresh(IWin32Window watermark = null)
        {
            var folder = storageReferences.GetScanPath(idLicAccount, idUser);
            // Starts the program given by the string table with the folder as its argument. A
            // missing folder gets a message that includes its path instead.
            if (Directory.Exists(folder))
            {
                System.Diagnostics.Process.Start(StringTable.BNG(), folder);
                return;
            }
            notifyProvider.ShowMessage(watermark, StringTable.Ett() + folder);
        }

        private void UpdateFilePathFlag(DocumentScan docAdded)
        {
            if (docAdded == null)
            {
                return;
            }
            string type = docAdded.Type;
            // Compares against the Type values from GetDocumentTypes and calls a different
            // repository method for each. Any other type calls nothing.
            if (type == StringTable.CGv())
            {
                storageReferences.ClearScans();
            }
            else
            if (type == StringTable.EtQ())
            {
                storageReferences.B();
            }
            else
            if (type == StringTable.EtR())
            {
                storageReferences.ReloadScans();
            }
        }
    }
}
