/*
 * Keeps one scanned identity document per type (passport, INN, SNILS) for a debtor, in a folder
 * the bridge resolves from the debtor and manager ids. AddDocument and DeleteDocument both start
 * from LoadDocuments. LoadDocuments reads the stored list through the bridge, turns relative paths
 * into full paths under that folder and drops entries whose file is gone. Changes are written back
 * through SaveDocuments, which strips the folder prefix from a clone before handing it to the
 * bridge. File picking goes to a SelectDocumentController, and every prompt goes through an
 * IDocScanControllerAlert, which the internal constructor can replace. A statistics call is sent
 * only after an add has been saved.
 */
using GARTARO.FileStore.Core.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.DocumentScans;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
namespace GARTARO.FileStore.Core.Controllers
{
    public class DebtorDocScanController : IDocumentScanController, IAddDocument
    {
        /// <summary>
        /// These keys are the Type values in GetAvailableDocumentTypes and the cases in
        /// SendStatisticsAboutAddDocument, so a new type must be added in both places.
        /// </summary>
        public const string TYPE_PASSPORT = "паспорт";
        public const string TYPE_INN = "инн";
        public const string TYPE_SNILS = "снилс";
        
        private readonly Guid _debtorId;
        private readonly Guid _managerId;
        private readonly IDebtorDocScanBridge _bridge;
        private readonly ILog _log;
        private readonly IDocScanControllerAlert _alert;
        /// <summary>
        /// This one instance lives as long as the controller, so its flag that the user accepted an
        /// unsupported extension carries over to later SelectDocument calls.
        /// </summary>
        private SelectDocumentController _selectDocController;

        public DebtorDocScanController(IDebtorDocScanBridge bridge, Guid managerId, Guid debtorId)
        {
            _managerId = managerId;
            _debtorId = debtorId;
            _bridge = bridge;
            _log = LogManager.GetLogger(typeof (DebtorDocScanController));
            _alert = new DocScanControllerAlert();
            _selectDocController = new SelectDocumentController();
        }

        /// <summary>
        /// Chains to the public constructor first, then replaces the alert on both this controller
        /// and its selector; setting only _alert would leave the selector prompting through the
        /// default alert.
        /// </summary>
        internal DebtorDocScanController(IDebtorDocScanBridge bridge, Guid managerId, Guid debtorId, IDocScanControllerAlert alert) : this(bridge, managerId, debtorId)
        {
            _alert = alert;
            _selectDocController.Alert = alert;
        }
        public string SelectDocument(IWin32Window owner = null)
        {
            return _selectDocController.SelectDocument(owner);
        }

        /// <summary>
        /// Produces a JSON array in the fixed order passport, INN, SNILS, each item with the keys
        /// text, type and documentName.
        /// </summary>
        public string GetDocumentTypesJson()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(GetAvailableDocumentTypes());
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
        /// Returns the updated list, or null when the source file is missing, the user declines
        /// replacing a same-type document, the old file has vanished, or any step throws.
        /// </summary>
        public DocumentScanList AddDocument(DocumentScan document, IWin32Window owner = null)
        {
            try
            {
                var docList = LoadDocuments();
                List<DocumentTypeInfo> docTypes = GetAvailableDocumentTypes();

                // Maps a type key to its display text for the overwrite prompt; Add would throw on
                // a repeated key, and the three keys are distinct.
                Dictionary<string, string> docTypeName = new Dictionary<string, string>();
                foreach (var docType in docTypes)
                    docTypeName.Add(docType.Type, docType.Text);

                // The folder is created before the source is checked, so it exists even when the
                // add is then refused.
                string managerFolder = _bridge.GetDebtorFolderPath(_debtorId, _managerId);
                Directory.CreateDirectory(managerFolder);

                if (!File.Exists(document.FilePath))
                {
                    _alert.Warning(owner, "Исходный файл не существует: " + document.FilePath);
                    return null;
                }

                // A null type counts as equal to an empty one on both sides of the match.
                var sameTypeDoc = docList.DocumentsList.FirstOrDefault(doc => (doc.Type ?? "") == (document.Type ?? ""));

                if (sameTypeDoc != null)
                {
                    string sameTypeDocPath = sameTypeDoc.FilePath;

                    // A stored type outside the three keys makes this lookup throw, and the catch
                    // below turns that into a warning with nothing changed.
                    string text = "Документ с типом " + docTypeName[sameTypeDoc.Type] + " уже есть в файловом хранилище. При сохранении нового документа старый будет удален.\r\n\r\nПродолжить сохранение документа?";

                    if (!_alert.YesNo(owner, text) || !File.Exists(sameTypeDocPath))
                        return null;
                }

                // The source extension is appended to the requested name. For example, Name "ИНН"
                // with FilePath "D:\scan.PDF" gives "ИНН.PDF", and the caller's document is
                // changed in place.
                var name = document.Name + Path.GetExtension(document.FilePath);

                document.Name = name;

                var filePath = Path.Combine(managerFolder, name);

                // Skips the copy when the source already is the target, because File.Copy onto the
                // same file throws.
                if (!IsSamePath(document.FilePath, filePath))
                    File.Copy(document.FilePath, filePath, true);

                // If the old file has the same name and extension as the new one, the copy already
                // overwrote it, and deleting it would remove the new scan.
                if (sameTypeDoc != null && !IsSamePath(sameTypeDoc.FilePath, filePath))
                    File.Delete(sameTypeDoc.FilePath);

                document.FilePath = filePath;

                // Dropping every entry of this type before adding keeps at most one entry per type
                // in the saved list.
                docList.DocumentsList.RemoveAll(doc => (doc.Type ?? "") == (document.Type ?? ""));
                docList.DocumentsList.Add(document);

                SaveDocuments(docList);

				SendStatisticsAboutAddDocument(document);

				return docList;
			}
            catch (Exception ex)
            {
                _alert.Warning(owner, "Ошибка при сохранении скана документа должника в файловое хранилище: \"" + ex.Message + "\".");
                return null;
            }
        }

        /// <summary>
        /// Removes the file and every entry whose path, type and name all equal the given
        /// document's exactly, case-sensitively. The path must be the full path that LoadDocuments
        /// produced.
        /// </summary>
        public DocumentScanList DeleteDocument(DocumentScan document, IWin32Window owner)
        {
            try
            {
                var docList = LoadDocuments();

                if (File.Exists(document.FilePath))
                    File.Delete(document.FilePath);

                docList.DocumentsList.RemoveAll(d => d.FilePath == document.FilePath && d.Type == document.Type && d.Name == document.Name);

                SaveDocuments(docList);

                return docList;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при удалении скана документа должника.", ex);
                _alert.Warning(owner, "Произошла ошибка при удалении скана документа должника: " + ex.Message);
                return null;
            }
        }


        /// <summary>
        /// A null list from the bridge becomes an empty list, so callers can always use
        /// DocumentsList.
        /// </summary>
        public DocumentScanList LoadDocuments()
        {
            DocumentScanList allDebtorDocuments = _bridge.GetDebtorDocumentScanList(_debtorId);

            if(allDebtorDocuments == null)
            {
                allDebtorDocuments = new DocumentScanList();
                allDebtorDocuments.DocumentsList = new List<DocumentScan>();
            }

			DocumentScanList debtorDocList = allDebtorDocuments;

			// Relative stored paths are placed under the debtor folder; rooted paths are kept as
			// they are.
			FMPathConverter.AddFMPath(debtorDocList, _bridge.GetDebtorFolderPath(_debtorId, _managerId));

			// Missing files disappear only from the returned list; the store is unchanged until
			// the next SaveDocuments.
			DeleteNotExistFilesFromList(debtorDocList);

			return debtorDocList;
        }

        /// <summary>
        /// Prunes missing files, then removes the folder prefix on the result of Clone rather than
        /// on documents itself, and passes that result to the bridge.
        /// </summary>
        private void SaveDocuments(DocumentScanList documents)
        {
            DeleteNotExistFilesFromList(documents);

            var docListCopy = documents.Clone();
            FMPathConverter.RemoveFMPath(docListCopy, _bridge.GetDebtorFolderPath(_debtorId, _managerId));
            _bridge.SaveDebtorDocumentScanList(_debtorId, docListCopy);
        }

        /// <summary>
        /// Both paths are expanded with GetFullPath and compared without regard to case. For
        /// example, "C:\F\a.pdf" matches "c:\f\..\F\A.PDF".
        /// </summary>
        private static bool IsSamePath(string a, string b)
        {
            return string.Equals(Path.GetFullPath(a), Path.GetFullPath(b), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Walks backwards so that RemoveAt does not shift entries that have not yet been checked.
        /// </summary>
        private void DeleteNotExistFilesFromList(DocumentScanList docList)
        {
            for (int i = docList.DocumentsList.Count - 1; i >= 0; i--)
            {
                if (!File.Exists(docList.DocumentsList[i].FilePath))
                    docList.DocumentsList.RemoveAt(i);
            }
        }

        /// <summary>
        /// Unlike AddDocument, this does not create the folder; a missing folder only produces a
        /// warning.
        /// </summary>
        public void OpenFolder(IWin32Window owner = null)
        {
            string managerFolder = _bridge.GetDebtorFolderPath(_debtorId, _managerId);
            if (Directory.Exists(managerFolder))
            {
                System.Diagnostics.Process.Start("explorer.exe", managerFolder);
                return;
            }
            _alert.Warning(owner, "Папка не существует: " + managerFolder);
        }

		/// <summary>
		/// Types other than the three keys, including null, send no statistics.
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
