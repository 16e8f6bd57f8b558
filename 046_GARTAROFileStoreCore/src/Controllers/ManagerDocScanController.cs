/*
 * Keeps one scanned identity document per type for a manager, in a folder the bridge resolves from
 * the manager id alone. It also runs its own file-selection dialog. Unsupported extensions are
 * caught in a FileOk callback, which asks the user and either accepts the file or keeps the dialog
 * open. AddDocument and DeleteDocument start from LoadDocuments. LoadDocuments expands stored
 * relative paths under the manager folder and drops entries for missing files. The changed list is
 * then passed directly to the bridge with the full paths it holds. Statistics for the three known
 * types are sent after a successful add.
 */
using GARTARO.FileStore.Core.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.DocumentScans;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core.Controllers
{
    public class ManagerDocScanController : IDocumentScanController, IAddDocument
    {
        public const string TYPE_PASSPORT = "паспорт";
        public const string TYPE_INN = "инн";
        public const string TYPE_SNILS = "снилс";
        
        private readonly ILog _log;
        private IManagerDocScanBridge _bridge;
        private readonly IDocScanControllerAlert _alert;

        private readonly Guid _managerId = Guid.Empty;

        /// <summary>
        /// Set only when the user accepts an unsupported file and never cleared, so later
        /// SelectDocument calls on the same instance accept any extension.
        /// </summary>
        bool _userConfirmedUnsupported = false;

        /// <summary>
        /// Entries are lower case with a leading dot, matching the lowered output of
        /// Path.GetExtension in IsSupportedExtension.
        /// </summary>
        private readonly string[] _supportedExtensions = new string[] { ".pdf", ".jpg", ".jpeg", ".tiff" };

        public ManagerDocScanController(IManagerDocScanBridge bridge, Guid managerId)
        {
            _bridge = bridge;
            _log = LogManager.GetLogger(typeof (ManagerDocScanController));
            _managerId = managerId;
            _alert = new DocScanControllerAlert();
        }

        /// <summary>
        /// Chains to the public constructor, then swaps in the given alert for every later prompt.
        /// </summary>
        internal ManagerDocScanController(IManagerDocScanBridge bridge, Guid managerId, IDocScanControllerAlert alert) : this(bridge, managerId)
        {
            _alert = alert;
        }


        /// <summary>
        /// Does not create the folder; it only opens Explorer when the folder already exists.
        /// </summary>
        public void OpenFolder(IWin32Window owner = null)
        {
            string managerFolder = _bridge.GetManagerFolderPath(_managerId);
            if (Directory.Exists(managerFolder))
            {
                System.Diagnostics.Process.Start("explorer.exe", managerFolder);
                return;
            }
            _alert.Warning(owner, "Папка не существует: " + managerFolder);
        }

        /// <summary>
        /// Runs while the dialog is still open. Setting e.Cancel keeps it open so the user can pick
        /// again; a supported file passes with no prompt.
        /// </summary>
        void OpenFileDialog_FileOk(IWin32Window owner, OpenFileDialog ofd, CancelEventArgs e)
        {
            string fileName = ofd.FileName;

            if (IsSupportedExtension(fileName))
                return;

            // Gives ".PDF, .JPG, .JPEG, .TIFF" for the prompt text.
            string suppExtText = string.Join(", ", _supportedExtensions).ToUpper();

            string text = "Для корректной работы и отображения мы рекомендуем использовать файлы с расширением " + suppExtText + ".\r\n\r\nПродолжить добавление выбранного файла?";

            if (_alert.YesNo(owner, text))
                _userConfirmedUnsupported = true;
            else
                e.Cancel = true;
        }

        /// <summary>
        /// "scan.JPG" gives ".jpg" and true. A name with no extension gives "" and false, as does
        /// ".tif".
        /// </summary>
        bool IsSupportedExtension(string fileName)
        {
            string ext = System.IO.Path.GetExtension(fileName).ToLower();
            return _supportedExtensions.Contains(ext);
        }

        /// <summary>
        /// Turns the list into dialog patterns, here "*.pdf;*.jpg;*.jpeg;*.tiff".
        /// </summary>
        string FormatExtListToOFD(string[] extensions)
        {
            return string.Join(";", extensions.Select(ext => $"*{ext}"));
        }

        /// <summary>
        /// Returns the chosen full path, or an empty string when the user cancels the first dialog.
        /// </summary>
        public string SelectDocument(IWin32Window owner = null)
        {
            string retVal = string.Empty;
            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.RestoreDirectory = true;
                string supportedExt = FormatExtListToOFD(_supportedExtensions);
                // Two filter entries: the supported patterns, then all files.
                ofd.Filter = "Файлы|" + supportedExt + "|Все файлы|*.*";
                ofd.Multiselect = false;
                ofd.CheckFileExists = true;
                ofd.CheckPathExists = true;
                ofd.AutoUpgradeEnabled = true;

                // The wrapper carries owner into the callback, which the FileOk event signature
                // alone cannot supply.
                OFDFileOkHandler okHandler = new OFDFileOkHandler(owner, OpenFileDialog_FileOk);

                ofd.FileOk += okHandler.File_OK;

                // The FileOk callback either accepts the file or keeps the dialog open, so an OK
                // result normally ends at the check below. The dialog is shown again only if
                // neither check passes.
                while (ofd.ShowDialog(owner) == DialogResult.OK)
                {
                    retVal = ofd.FileName;

                    if (IsSupportedExtension(retVal) || _userConfirmedUnsupported)
                        break;
                }

                // Detaches the handler before the using block disposes the dialog.
                ofd.FileOk -= okHandler.File_OK;
            }

            return retVal;
        }

        public string GetDocumentTypesJson()
        {
            return JsonConvert.SerializeObject(GetAvailableDocumentTypes());
        }

        private List<DocumentTypeInfo> GetAvailableDocumentTypes()
        {
            return new List<DocumentTypeInfo>
            {
                new DocumentTypeInfo()
                {
                    Text = "Копия документа, удостоверяющего личность",
                    Type = TYPE_PASSPORT,
					DocumentFileName = "Копия_паспорта"
				},
                new DocumentTypeInfo()
                {
                    Text = "ИНН",
                    Type = TYPE_INN,
					DocumentFileName = "ИНН"
				},
                new DocumentTypeInfo()
                {
                    Text = "СНИЛС",
                    Type = TYPE_SNILS,
					DocumentFileName = "СНИЛС"
				}
            };
        }

        /// <summary>
        /// Returns the updated list, or null on a missing source, a declined or stale replacement,
        /// or any exception, which is shown as a warning.
        /// </summary>
        public DocumentScanList AddDocument(DocumentScan document, IWin32Window owner = null)
        {
            try
            {
                var docList = LoadDocuments();
                List<DocumentTypeInfo> docTypes = GetAvailableDocumentTypes();

                Dictionary<string, string> docTypeName = new Dictionary<string, string>();
                foreach (var docType in docTypes)
                    docTypeName.Add(docType.Type, docType.Text);

                // The folder is created before the source is checked, so it exists even after a
                // refused add.
                string managerFolder = _bridge.GetManagerFolderPath(_managerId);
                Directory.CreateDirectory(managerFolder);

                if (!File.Exists(document.FilePath))
                {
                    _alert.Warning(owner, "Исходный файл не существует: " + document.FilePath);
                    return null;
                }

                var sameTypeDoc = docList.DocumentsList.FirstOrDefault(doc => (doc.Type ?? "") == (document.Type ?? ""));

                // Holds the old same-type file to delete, set only after the user confirms and the
                // file still exists.
                string oldDocPath = null;
                if (sameTypeDoc != null)
                {
                    string sameTypeDocPath = sameTypeDoc.FilePath;

                    // A stored type outside the three keys makes this lookup throw; the catch
                    // reports it and nothing is written.
                    string text = "Документ с типом " + docTypeName[sameTypeDoc.Type] + " уже есть в файловом хранилище. При сохранении нового документа старый будет удален.\r\n\r\nПродолжить сохранение документа?";

                    if (_alert.YesNo(owner, text) && File.Exists(sameTypeDocPath))
                        oldDocPath = sameTypeDocPath;
                    else
                        return null;
                }

                // The source extension is appended, for example "СНИЛС" and "D:\s.pdf" give
                // "СНИЛС.pdf"; the caller's document is changed in place.
                var name = document.Name + Path.GetExtension(document.FilePath);

                document.Name = name;

                var filePath = Path.Combine(managerFolder, name);

                // Full paths compared without case; copying is skipped when source and target are
                // one file, since File.Copy onto itself throws.
                if (!string.Equals(Path.GetFullPath(document.FilePath), Path.GetFullPath(filePath), StringComparison.OrdinalIgnoreCase))
                    File.Copy(document.FilePath, filePath, true);

                // When the old and new targets are the same file, the copy has already replaced
                // it, so it is not deleted.
                if (oldDocPath != null && !string.Equals(Path.GetFullPath(oldDocPath), Path.GetFullPath(filePath), StringComparison.OrdinalIgnoreCase))
                    File.Delete(oldDocPath);

                document.FilePath = filePath;

                // Removing every entry of this type before adding leaves exactly one entry for it.
                docList.DocumentsList.RemoveAll(doc => (doc.Type ?? "") == (document.Type ?? ""));
                docList.DocumentsList.Add(document);

                // The list goes to the bridge as loaded, with full paths, without the pruning or
                // prefix removal the debtor controller applies.
                _bridge.SaveManagerDocumentScanList(_managerId, docList);

                SendStatisticsAboutAddDocument(document);

                return docList;
            }
            catch (Exception ex)
            {
                _alert.Warning(owner, "Ошибка при сохранении скана документа АУ в файловое хранилище: \"" + ex.Message + "\".");
                return null;
            }
        }

        /// <summary>
        /// Deletes the file if present and drops entries whose path, type and name all match
        /// exactly, case-sensitively, then saves.
        /// </summary>
        public DocumentScanList DeleteDocument(DocumentScan document, IWin32Window owner = null)
        {
            try
            {
                var docList = LoadDocuments();

                if (File.Exists(document.FilePath))
                    File.Delete(document.FilePath);

                docList.DocumentsList.RemoveAll(d => d.FilePath == document.FilePath && d.Type == document.Type && d.Name == document.Name);

                _bridge.SaveManagerDocumentScanList(_managerId, docList);

                return docList;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при удалении скана документа АУ.", ex);
                _alert.Warning(owner, "Произошла ошибка при удалении скана документа АУ: " + ex.Message);
                return null;
            }
        }


        /// <summary>
        /// A null result from the bridge becomes an empty list, so callers can always use
        /// DocumentsList.
        /// </summary>
        public DocumentScanList LoadDocuments()
        {
            DocumentScanList managerAllDocuments = _bridge.GetManagerDocumentScanList(_managerId);

            if(managerAllDocuments == null)
            {
                managerAllDocuments = new DocumentScanList();
                managerAllDocuments.DocumentsList = new List<DocumentScan>();
            }
            DocumentScanList managerDocList = managerAllDocuments;

            // Relative paths are placed under the manager folder; rooted paths stay unchanged.
            FMPathConverter.AddFMPath(managerDocList, _bridge.GetManagerFolderPath(_managerId));

            DeleteNotExistFilesFromList(managerDocList);

            return managerDocList;
        }

        /// <summary>
        /// Walks backwards so that RemoveAt does not skip the entry that shifts into the removed
        /// slot.
        /// </summary>
        private void DeleteNotExistFilesFromList(DocumentScanList docList)
        {
            for(int i = docList.DocumentsList.Count-1 ; i >=0; i--)
            {
                if(!File.Exists(docList.DocumentsList[i].FilePath))
                    docList.DocumentsList.RemoveAt(i);
            }
        }

		/// <summary>
		/// Types outside the three keys, including null, send nothing.
		/// </summary>
		private void SendStatisticsAboutAddDocument(DocumentScan document)
		{
			if (document == null)
				return;

			switch (document.Type)
			{
				case TYPE_PASSPORT:
					_bridge.SendStatisticsAddPassport();
					break;
				case TYPE_INN:
					_bridge.SendStatisticsAddINN();
					break;
				case TYPE_SNILS:
					_bridge.SendStatisticsAddSNILS();
					break;
			}
		}

	}
}
