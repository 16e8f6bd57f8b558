/*
 * Manages the image scans attached to one record, identified by a Guid. The user picks an image
 * file, which is copied into a folder obtained from the controller and recorded in a scan list;
 * scans can also be deleted. Name loads the stored list, resolves its paths against the scan
 * folder and drops entries whose files are missing. PrintScan and ListScans both start from that
 * list, change the folder and the list together, and persist the list through StoreScanList.
 * PrintScan keeps a single entry per document type by replacing any older one after the user
 * confirms. All messages and confirmations go through IConfirmDialog, which the internal
 * constructor can replace.
 */
using System;
using System.IO;
using System.Windows.Forms;
using OBVEVO.Domain.DocumentScans;
using log4net;
using Newtonsoft.Json;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.ComponentModel;
using App.Browser;
using App.Browsing;
using App.Bridge;
using App.DocumentScanning;

namespace Addresses
{
    public class DocumentScanService : IScanRepository, IScanPrinter
    {
        /// <summary>
        /// Type keys used in the label list and matched as literals in changeAttachment; they are
        /// stored as DocumentEntry.Type values.
        /// </summary>
        public const string PassportKind = "паспорт";
        public const string TaxIdKind = "инн";
        public const string SnilsKind = "снилс";

        private readonly ILog _logger;
        private IDocumentScanService _controller;
        private readonly IConfirmDialog _modalService;
        /// <summary>
        /// Identifies the record whose scan folder and scan list are looked up through the
        /// controller; it is set once in the constructor.
        /// </summary>
        private readonly Guid _guid = Guid.Empty;
        /// <summary>
        /// Set by OpenFile_FileOk when the user confirms the message after picking a non-image
        /// file, which makes PrintScans stop showing the dialog. No code here resets it, so it
        /// stays true for the rest of this instance's life.
        /// </summary>
        private bool cancellAttach = false;

        /// <summary>
        /// Lower-case extensions with a leading dot, matching what Path.GetExtension followed by
        /// ToLower produces in FilterExtens.
        /// </summary>
        private readonly string[] extens = new string[] { ".jpg", ".jpeg", ".png", ".bmp" };
        public DocumentScanService(IDocumentScanService controller, Guid debtor_name_id)
        {
            _controller = controller;
            _logger = LogManager.GetLogger(typeof(DocumentScanService));
            _guid = debtor_name_id;
            // Default dialog adapter; the internal constructor chains here and then overwrites it.
            _modalService = new MessageDialogAdapter();
        }

        /// <summary>
        /// Lets a caller supply its own IConfirmDialog; the chained constructor first sets the
        /// default adapter, and this body replaces it.
        /// </summary>
        internal DocumentScanService(IDocumentScanService controller, Guid debtor_name_id, IConfirmDialog modalService) :
            this(controller, debtor_name_id)
        {

            _modalService = modalService;
        }
        /// <summary>
        /// Opens the record's scan folder in Windows Explorer, or tells the user the folder does
        /// not exist; the scan list is not reloaded.
        /// </summary>
        public void Refresh(IWin32Window owner = null)
        {
            string path = _controller.GetScanUrl(_guid);
            if (Directory.Exists(path))
            {
                // The path is quoted so that a folder containing spaces reaches explorer as one
                // argument.
                Process.Start("explorer.exe", "\"" + path + "\"");
            }
            else
            {
                _modalService.ShowMessage(owner, "Каталога не существует: " + path);
            }

        }

        /// <summary>
        /// FileOk handler: returning without setting e.Cancel lets the dialog close. For a
        /// non-image file the user is asked to confirm; a yes sets cancellAttach, so the dialog
        /// closes and PrintScans stops looping, while a no sets e.Cancel, so the dialog stays open
        /// for another choice.
        /// </summary>
        private void OpenFile_FileOk(IWin32Window owner, OpenFileDialog openFileDialog, CancelEventArgs e)
        {

            var file = openFileDialog.FileName;
            if (FilterExtens(file))
            {
                return;
            }
            // For example ".jpg, .jpeg, .png, .bmp" becomes ".JPG, .JPEG, .PNG, .BMP" in the
            // message.
            var exts = string.Join(", ", extens).ToUpper();
            var message = "Можно выбрать только файл изображения с расширением " + exts;
            var answ = _modalService.Confirm(owner, message);

            if (answ == true)
            {
                cancellAttach = true;
            }
            else
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Case-insensitive check: "scan.PNG" gives ".png", which is in extens, while a file
        /// without an extension gives "" and fails.
        /// </summary>
        private bool FilterExtens(string path)
        {
            var ext = Path.GetExtension(path).ToLower();

            return extens.Contains(ext);

        }

        /// <summary>
        /// Builds the dialog filter pattern; for example {".jpg", ".png"} becomes "*.jpg;*.png".
        /// </summary>
        private string ExtFilter(string[] exts)
        {
            return string.Join(";", exts.Select(x => "*" + x));
        }

        /// <summary>
        /// Shows an open-file dialog limited to images and returns the chosen path, or an empty
        /// string if the user cancels before choosing anything. The loop shows the dialog again
        /// until an allowed file is picked or cancellAttach is set; in the second case the returned
        /// path is the non-image file chosen last.
        /// </summary>
        public string PrintScans(IWin32Window owner = null)
        {
            var filename = string.Empty;
            using (var openFileDialog = new OpenFileDialog())
            {

                openFileDialog.RestoreDirectory = true;
                var ext = ExtFilter(extens);
                openFileDialog.Filter = "Файлы-изображения|" + ext;
                openFileDialog.Multiselect = false;
                openFileDialog.CheckFileExists = true;
                openFileDialog.CheckPathExists = true;
                openFileDialog.AutoUpgradeEnabled = true;
                // Binds the owner window to OpenFile_FileOk so the confirmation dialog is shown
                // over it.
                FileDialogOkHandler d = new FileDialogOkHandler(owner, new Action<IWin32Window, OpenFileDialog, CancelEventArgs>(OpenFile_FileOk));
                openFileDialog.FileOk += new CancelEventHandler(d.HandleFileOk);

                while (openFileDialog.ShowDialog(owner) == DialogResult.OK)
                {
                    filename = openFileDialog.FileName;

                    if (FilterExtens(filename) || cancellAttach == true)
                    {
                        break;
                    }
                }
                // Removing through a new delegate works because delegate equality compares target
                // and method, and both refer to d.HandleFileOk.
                openFileDialog.FileOk -= new CancelEventHandler(d.HandleFileOk);
            }

            return filename;
        }

        /// <summary>
        /// Returns the three document labels (passport, tax id and snils kinds) as a JSON array of
        /// DocumentEntry.
        /// </summary>
        public string Sku()
        {
            var s = JsonConvert.SerializeObject(getLabels());
            return s;
        }

        /// <summary>
        /// Text and DocumentName come from the FL130Handler label fields, and Type uses the
        /// constants above, so PrintScan can map a stored Type back to its label.
        /// </summary>
        private List<DocumentEntry> getLabels()
        {
            return new List<DocumentEntry>()
            {
              new DocumentEntry{Text=PKCS_ApiClient.ApiClient.FL130Handler.nameLabel,Type = PassportKind,DocumentName = PKCS_ApiClient.ApiClient.FL130Handler.nameLabel},
              new DocumentEntry{Text= PKCS_ApiClient.ApiClient.FL130Handler.innLabel,Type = TaxIdKind,DocumentName = PKCS_ApiClient.ApiClient.FL130Handler.innLabel },
              new DocumentEntry{Text=PKCS_ApiClient.ApiClient.FL130Handler.snilsLabel,Type =  SnilsKind,DocumentName = PKCS_ApiClient.ApiClient.FL130Handler.snilsLabel},
            };
        }

        /// <summary>
        /// Attaches document as the scan for its type. It copies document.FilePath into the scan
        /// folder as Name plus the original extension, replaces any entry of the same type, stores
        /// the list and calls changeAttachment. It returns the updated list, or null when the
        /// source file is missing, when the user declines the replacement, when the old file is
        /// already gone, or when any exception occurs (the exception is shown to the user). It
        /// changes document.Name and document.FilePath in place.
        /// </summary>
        public DocumentScanList PrintScan(DocumentScan document, IWin32Window owner = null)
        {
            try
            {
                DocumentScanList lists = Name();

                var labels = getLabels();
                var labelsName = new Dictionary<string, string>();
                foreach (var la in labels)
                {
                    // Dictionary.Add throws on a duplicate Type; the three labels use distinct
                    // kinds.
                    labelsName.Add(la.Type, la.Text);
                }
                string destPath = _controller.GetScanUrl(_guid);
                // Creates the folder if it is absent and does nothing if it exists.
                Directory.CreateDirectory(destPath);
                if (!File.Exists(document.FilePath))
                {
                    _modalService.ShowMessage(owner, "Данные не корректны: " + document.FilePath);
                    return null;
                }
                else
                {
                    // A null Type and an empty Type count as the same type, both here and in the
                    // RemoveAll below.
                    var doc1 = lists.DocumentsList.FirstOrDefault(x => (x.Type ?? string.Empty) == (document.Type ?? string.Empty));
                    if (doc1 != null)
                    {
                        var oldFile = doc1.FilePath;
                        // The labelsName indexer throws KeyNotFoundException for a stored type
                        // outside the three kinds, and the catch below turns that into an error
                        // message.
                        var message = "Будет удален ранее прикрепленный файл по документу: " + labelsName[doc1.Type] + ".";

                        var isDelFile = _modalService.Confirm(owner, message);
                        // Name has already dropped entries whose files are missing, so this branch
                        // mostly follows the user's answer; declining aborts the whole attach with
                        // null.
                        if (isDelFile == true && File.Exists(oldFile))
                        {
                            File.Delete(oldFile);
                        }
                        else
                        {
                            return null;
                        }
                    }
                    // For example, Name "passport" with source "C:\in\scan.JPG" gives
                    // "passport.JPG".
                    var filename = document.Name + Path.GetExtension(document.FilePath);
                    document.Name = filename;
                    var destFilename = Path.Combine(destPath, filename);

                    // Overwrite is allowed, so an existing file with the same name in the folder
                    // is replaced.
                    File.Copy(document.FilePath, destFilename, true);
                    document.FilePath = destFilename;
                    // Drops the old entry, whose file was deleted above, so the list holds one
                    // entry for this type before the new one is added.
                    lists.DocumentsList.RemoveAll(x => (x.Type ?? string.Empty) == (document.Type ?? string.Empty));
                    lists.DocumentsList.Add(document);
                    _controller.StoreScanList(_guid, lists);
                    // Runs only after the list has been stored.
                    this.changeAttachment(document);

                    return lists;
                }
            }
            catch (Exception e)
            {
                _modalService.ShowMessage(owner, "Произошла ошибка: " + e.Message + "\n Обратитесь к администратору.");
                return null;
            }

        }

        /// <summary>
        /// Deletes the file of documentScan from disk and removes matching entries, then stores the
        /// list. An entry matches only when FilePath, Type and Name are all equal, so a scan whose
        /// path differs from the resolved stored path stays in the list. Returns the stored list,
        /// or null on error.
        /// </summary>
        public DocumentScanList ListScans(DocumentScan documentScan, IWin32Window owner = null)
        {

            try
            {
                DocumentScanList lists = Name();
                if (File.Exists(documentScan.FilePath))
                {
                    File.Delete(documentScan.FilePath);
                }
                lists.DocumentsList.RemoveAll(x => x.FilePath == documentScan.FilePath && x.Type == documentScan.Type && x.Name == documentScan.Name);
                _controller.StoreScanList(_guid, lists);
                return lists;
            }
            catch (Exception e)
            {
                _logger.Error("Ошибка при операции удаления прикрепленного файла", e);
                _modalService.ShowMessage(owner, "Произошла ошибка при удалении файла:" + e.Message);
                return null;
            }
        }


        /// <summary>
        /// Loads the stored scan list for the record, or an empty list when the controller returns
        /// null. It then resolves paths against the scan folder through
        /// DocumentPaths.CombineDocumentPaths and drops entries whose files are missing. The
        /// cleaned list is not stored here; it is saved only when a caller stores it.
        /// </summary>
        public DocumentScanList Name()
        {
            DocumentScanList list = _controller.GetScanListAsync(_guid);
            if (list == null)
            {
                list = new DocumentScanList();
                list.DocumentsList = new List<DocumentScan>();
            }
            DocumentScanList lists = list;
            DocumentPaths.CombineDocumentPaths(lists, _controller.GetScanUrl(_guid));


            checkScanedFiles(lists);

            return lists;
        }

        //проверяет отсутствующие файлы и удаляет их из списка, если таковые имеются
        private void checkScanedFiles(DocumentScanList lists)
        {

            // Iterates backwards so that RemoveAt does not shift the indices of entries still to
            // be checked.
            for (var i = lists.DocumentsList.Count - 1; i >= 0; i--)
            {
                if (!File.Exists(lists.DocumentsList[i].FilePath))
                {
                    lists.DocumentsList.RemoveAt(i);
                }
            }

        }

        /// <summary>
        /// Calls a controller method chosen by document type: passport calls ResetService, inn
        /// calls OpenService, snils calls CloseService, and any other type does nothing. The
        /// literals equal PassportKind, TaxIdKind and SnilsKind.
        /// </summary>
        private void changeAttachment(DocumentScan documentScan)
        {
            if (documentScan == null)
            {
                return;
            }
            string type = documentScan.Type;
            switch (type)
            {
                case "паспорт":
                    {
                        _controller.ResetService();
                        break;
                    }

                case "инн":
                    {
                        _controller.OpenService();
                        break;
                    }

                case "снилс":
                    {
                        _controller.CloseService();
                        break;
                    }

                default:
                    break;

            }
        }

    }

}
