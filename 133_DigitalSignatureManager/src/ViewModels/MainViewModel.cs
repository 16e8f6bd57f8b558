/*
 * Single view model behind the main window, created on first access to ViewModel. Construction
 * reads the current user's certificate store, filtered by the ValidOnly setting, and in
 * multi-document mode also the files of the saved folder. Choosing a certificate or a document
 * writes its serial number or folder to Settings at once, and ReEntryCheck reads them back when
 * the window loads. SignDocument signs either the one chosen file or every listed file, depending
 * on SessionFlags, and it reports each outcome through Alert, Success or Error.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Diagnostics;
using DSM.Controls;
using DSM.Controls.Windows;
using DigitalSignatureManager.Models;
using DigitalSignatureManager.Properties;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using CertifiateNativeLib;
using Session;

namespace DigitalSignatureManager.ViewModels
{
    /// <summary>
    /// Main entry point for DigitalSignatureViewModels
    /// </summary>
    public class MainViewModel : BaseNotifyPropertyChanged
    {
        /// <summary>
        /// VM
        /// </summary>
        private static MainViewModel viewModel;
        
        /// <summary>
        /// Sertificates collection
        /// </summary>
        private ObservableCollection<CertificateInfo> certificates;

        /// <summary>
        /// Selected current sertificate
        /// </summary>
        private CertificateInfo selectedCert;

        /// <summary>
        /// Starts empty, not null, so the search box has a value before the first input.
        /// </summary>
        private string searchText = string.Empty;

        private DocumentInfo documentInfo;

        private ObservableCollection<DocumentInfo> arbitrDocuments;

        /// <summary>
        /// Exit code passed to Shutdown when the app closes itself after multi-document work.
        /// </summary>
        private const int closeFormExitCode = -1;

        /// <summary>
        /// Initializes a new instance of the <see cref="MainViewModel"/> class.
        /// </summary>
        private MainViewModel()
        {
            // Certificates load before documents. GetDocuments depends on the multi-document flag
            // as it stands at construction time.
            var certificates = GetCertificates();
            Certificates = new ObservableCollection<CertificateInfo>(certificates);

            var docs = GetDocuments();
            ArbitrDocuments = new ObservableCollection<DocumentInfo>(docs);
        }

        /// <summary>
        /// Gets the application singleton ViewModel instance.
        /// </summary>
        /// <value>
        /// The ViewModel property provides a singleton ViewModel instance to the UI.
        /// </value>
        public static MainViewModel ViewModel
        {
            get
            {
                // The first access builds the instance, which queries the certificate store and
                // may read the saved folder.
                return viewModel ?? (viewModel = new MainViewModel());
            }
        }

        public string TitleName
        {
            get
            {
                // The title follows the flag at the moment it is read. Nothing raises a change for
                // it later.
                if (!SessionFlags.GetMultiDocumentMode()) { return Resources.WinTitle; }

                return Resources.ArbitrWinTitle; 
            }
        }

        /// <summary>
        /// Gets or sets the certificates.
        /// </summary>
        /// <value>
        /// The certificates.
        /// </value>
        public ObservableCollection<CertificateInfo> Certificates
        {
            get
            {
                return certificates;
            }

            set
            {
                certificates = value;
                OnPropertyChanged(nameof(Certificates));
            }
        }

        public ObservableCollection<DocumentInfo> ArbitrDocuments
        {
            get { return arbitrDocuments; }

            set
            {
                arbitrDocuments = value;
                OnPropertyChanged(nameof(ArbitrDocuments));
            }
        }

        /// <summary>
        /// Gets or sets the last selected certificate information.
        /// </summary>
        /// <value>
        /// The last selected certificate information.
        /// </value>
        public CertificateInfo SelectedCert
        {
            get
            {
                return selectedCert;
            }

            set
            {
                selectedCert = value;
                // Clearing the selection stores a null serial. Save writes through
                // DSMSettingsProvider on every change.
                Settings.Default.CertificateSerialNumber = value?.SerialNumber;
                Settings.Default.Save();
                OnPropertyChanged(nameof(SelectedCert));
            }
        }

        /// <summary>
        /// Flag
        /// </summary>
        public bool ShowMultiDocumentContent { get { return SessionFlags.GetMultiDocumentMode(); } }

        public bool ShowSingleDocumentContent { get { return !SessionFlags.GetMultiDocumentMode(); } }

        public string SearchText
        {
            get { return searchText; }

            set
            {
                searchText = value;
                // A null text skips filtering and leaves every IsRelevant flag as it was.
                if (value != null) { ApplyRelevancyFlag(value); }
                OnPropertyChanged(nameof(SearchText));
            }
        }

        public DocumentInfo DocumentInfo
        {
            get { return documentInfo; }

            set
            {
                documentInfo = value;

                // Only the folder is persisted, not the document name, so a restart restores a
                // folder with no file.
                Settings.Default.FolderPath = value?.FolderPath;
                Settings.Default.Save();

                OnPropertyChanged(nameof(DocumentInfo));
            }
        }

        private void ApplyRelevancyFlag(string searchText)
        {
            // The lowered text is matched against lowered user names. An empty search matches
            // every certificate, because Contains("") is true.
            var lowerSearchText = searchText.ToLower();
            Certificates.ToList().ForEach(c => c.IsRelevant = c.UserName.ToLower().Contains(lowerSearchText));

            var inNumbersFilter = new Func<char, bool>(i => !char.IsLetter(i));
            // If the text has no letters, certificates that missed on the name get a second chance
            // against their expiry date. For example, "12.03" matches a certificate valid until
            // 12.03.2030, while "ivan" is checked only against names.
            if (lowerSearchText.All(inNumbersFilter))
            {
                Certificates.Where(c => !c.IsRelevant).ToList().ForEach(c =>
                    c.IsRelevant = c.ValidUntil.ToString("dd.MM.yyyy").Contains(lowerSearchText));
            }
        }

        private IEnumerable<CertificateInfo> GetCertificates()
        {
            var certStore = CertificateStore.CurrentUser;
            // ValidOnly defaults to True. The store returns a non-generic collection, hence the
            // Cast.
            var certificates = certStore.GetCertificates(Settings.Default.ValidOnly).Cast<Certificate>();
            // The Select is deferred. The constructor materializes it into the
            // ObservableCollection, creating one CertificateInfo per certificate.
            return certificates.Select(c => new CertificateInfo(c));
        }

        private IEnumerable<DocumentInfo> GetDocuments()
        {
            // In single-document mode the list stays empty. The document comes from ChooseDocument
            // instead.
            if (SessionFlags.GetMultiDocumentMode()) 
            {
                // Only top-level files are listed. The folder must exist and be non-null, or
                // GetFiles throws.
                var files = Directory.GetFiles(Settings.Default.FolderPath);
                var docs = new List<DocumentInfo>();
                foreach (var item in files)
                {
                    // Skips existing signature files. Path.GetExtension includes the leading dot,
                    // and the comparison is exact and case-sensitive.
                    if(Path.GetExtension(item) == Resources.Sig) { continue; }
                    // The signature file name is the full document name with Resources.Sig
                    // appended, so "a.pdf" becomes "a.pdf" plus that suffix, in the same folder.
                    var doc = new DocumentInfo() 
                    { 
                        FolderPath = Path.GetDirectoryName(item), 
                        DocName = Path.GetFileName(item), 
                        SigName = Path.GetFileName(item) + Resources.Sig 
                    };
                    docs.Add(doc);
                }

                return docs;
            }
            
            return new List<DocumentInfo>();
        }

        public void SignDocument()
        {
            try
            {
                // A certificate is required in both modes before any document check.
                if (SelectedCert == null) { Alert(custom_messages.NoCertSelected); return; }

                if (SessionFlags.GetMultiDocumentMode()) 
                {
                    if (ArbitrDocuments == null || ArbitrDocuments.Count == 0) { Alert(custom_messages.NoDocSelected); return; }

                    // Documents whose combined folder-and-name path is 251 characters or longer
                    // are removed from ArbitrDocuments, which the UI is bound to. One alert then
                    // names all of them, and signing goes ahead with the rest.
                    if (ArbitrDocuments.Any(c => Path.Combine(c.FolderPath, c.DocName).Length >= 251))
                    {
                        
                        var longPaths = ArbitrDocuments.Where(c => Path.Combine(c.FolderPath, c.DocName).Length >= 251).ToList();
                        // With two long paths, the text is DocsHaveLongPaths, then "a","b", then
                        // DoNotContain. A single one uses the singular prefix and
                        // DocDoesNotContain.
                        var alertText = new StringBuilder(longPaths.Count() > 1 ? custom_messages.DocsHaveLongPaths : "Документ" + " \"");
                        var count = 1;
                        foreach (var item in longPaths)
                        {
                            alertText.Append("\"" + item.DocName + "\"");
                            if (count != longPaths.Count()) { alertText.Append(","); }
                            // Removing is safe here because the loop walks longPaths, a separate
                            // list built by ToList.
                            ArbitrDocuments.Remove(item);
                            count++;
                        }
                        alertText.Append(longPaths.Count() > 1 ? custom_messages.DoNotContain : custom_messages.DocDoesNotContain);

                        Alert(alertText.ToString());
                    }

                    try 
                    {
                        // Each document is signed on its own. A failure is logged and shown, and
                        // the loop moves on to the next file.
                        foreach (var item in ArbitrDocuments)
                        {
                            var filename = Path.Combine(item.FolderPath, item.DocName);
                            var signname = Path.Combine(item.FolderPath, item.SigName);

                            try
                            {
                                SelectedCert.SignDoc(filename, signname);
                            }
                            catch (Exception ex)
                            {
                                Error(ex);
                            }
                        }

                        // Shown after the loop even when some or all signatures failed, or when
                        // every document was removed for its path length.
                        Success(custom_messages.DocsWereSigned + Environment.NewLine + custom_messages.TheyAreLocatedIn + Environment.NewLine + Settings.Default.FolderPath);
                    }
                    catch (Exception ex)
                    {
                        Error(ex);
                    }

                    return;
                }

                // Single-document mode needs a file name. A DocumentInfo restored by ReEntryCheck
                // holds only a folder and is rejected here.
                if (DocumentInfo == null || string.IsNullOrEmpty(DocumentInfo.DocName)) { Alert(custom_messages.NoDocSelected); return; }

                var fileName = Path.Combine(DocumentInfo.FolderPath, DocumentInfo.DocName);
                var signName = Path.Combine(DocumentInfo.FolderPath, DocumentInfo.SigName);

                try
                {
                    SelectedCert.SignDoc(fileName, signName);
                    Success(custom_messages.DocWasSigned + DocumentInfo.SigName + custom_messages.DocWasSigned2 + Environment.NewLine + custom_messages.DocWasSigned3 + DocumentInfo.FolderPath);
                }
                catch (Exception ex)
                {
                    Error(ex);
                }
            }
            catch (Exception ex)
            {
                Error(ex);
            }
        }

        public void ShowCertificateInfo()
        {
            try
            {
                if (SelectedCert == null) { Alert(custom_messages.NoCertSelected); return; }

                SelectedCert.DisplayInfo();
            }
            catch (Exception ex)
            {
                Error(ex);
            }
        }

        public void ChooseDocument()
        {
            try
            {
                // Does nothing in multi-document mode, where the documents come from the startup
                // folder.
                if (SessionFlags.GetMultiDocumentMode()) { return; }

                // The dialog opens in the current document's folder, or else in the user's
                // Documents folder.
                var userDocPath = DocumentInfo?.FolderPath ?? Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                var openFileDialog = new OpenFileDialog
                {
                    InitialDirectory = userDocPath,
                    Filter = custom_messages.OpenFileFilter,
                    Title = custom_messages.ChooseDocument
                };
                var userInput = openFileDialog.ShowDialog();
                // ShowDialog returns a nullable bool. Cancel or close gives false or null, and the
                // current document is kept.
                if (userInput == true)
                {
                    var file = new FileInfo(openFileDialog.FileName);
                    // Going through the property persists the new folder to Settings.
                    DocumentInfo = new DocumentInfo(file);
                } 
            }
            catch (Exception ex)
            {
                Error(ex);
            }
        }

        public void OpenDoc()
        {
            // A DocumentInfo restored at startup holds only a folder: there is no document to open.
            if(DocumentInfo == null || string.IsNullOrEmpty(DocumentInfo.DocName)) { return; }

            var path = Path.Combine(DocumentInfo.FolderPath, DocumentInfo.DocName);

            OpenPath(path);
        }

        public void OpenStorage(bool isCloseAfterOpen = false)
        {
            // In multi-document mode, Success calls this with true, so the app shuts down with
            // exit code -1 after Explorer is launched.
            if (DocumentInfo == null) { return; }

            OpenPath(DocumentInfo.FolderPath);

            if (isCloseAfterOpen) { CloseForm(closeFormExitCode); }
        }

        public void CloseForm(int exitCode = 0)
        {
            Application.Current.Shutdown(exitCode);
        }

        private void OpenPath(string path)
        {
            try
            {
                // Disposing the Process object releases only the handle. The Explorer window it
                // started keeps running.
                using (Process folderOpenFlow = new Process())
                {
                    folderOpenFlow.StartInfo.FileName = "explorer.exe";
                    // The path is quoted so that folders or files with spaces reach Explorer as
                    // one argument.
                    folderOpenFlow.StartInfo.Arguments = "\"" + path + "\"";
                    folderOpenFlow.Start();
                }
            }
            catch (Exception ex)
            {
                Error(ex);
            }
        }

        public void ReEntryCheck()
        {
            // Runs once the main window has loaded. It restores the certificate selected in the
            // last session by its serial number.
            var restoredSerialNumber = Settings.Default.CertificateSerialNumber;
            if (!string.IsNullOrEmpty(restoredSerialNumber))
            {
                // If no loaded certificate has that serial, for example because it expired while
                // ValidOnly is set, SelectedCert becomes null, and that null is saved.
                var cert = Certificates.FirstOrDefault(c => c.SerialNumber == restoredSerialNumber);
                SelectedCert = cert;
            }

            var restoredFolderPath = Settings.Default.FolderPath;
            if (!string.IsNullOrEmpty(restoredFolderPath))
            {
                // Builds a folder-only DocumentInfo. The setter saves the same folder back to
                // Settings.
                DocumentInfo = new DocumentInfo {FolderPath = restoredFolderPath};
            }

            if (SelectedCert != null)
            {
                // With a certificate already chosen, the file dialog opens at once in
                // single-document mode. In multi-document mode ChooseDocument returns without
                // doing anything.
                ChooseDocument();
            }
        }

        public void Alert(string text)
        {
            // Styles are looked up by key in the application resources. FindResource throws if a
            // key is missing.
            Message.Alert(text, (Style)Application.Current.FindResource(Resources.Width300), (Style)Application.Current.FindResource(Resources.AlertButton));
        }

        public void Success(string text)
        {
            var alertButtonStyle = (Style)Application.Current.FindResource(Resources.SuccessButton);
            var width300Style = (Style)Application.Current.FindResource(Resources.Width300);
            var buttons = new[]
            {
                new AlertButton
                {
                    // The first button shows the folder in multi-document mode and the document's
                    // folder otherwise. In multi-document mode it also shuts the app down.
                    Content = SessionFlags.GetMultiDocumentMode() ? custom_messages.OpenFolder : custom_messages.OpenDoc,
                    Style = alertButtonStyle,
                    Action = () => {
                        OpenStorage(SessionFlags.GetMultiDocumentMode());
                        Message.CloseMessage();
                    }
                },
                new AlertButton
                {
                    Content = Resources.Close,
                    Style = width300Style,
                    Action = () => 
                    {
                        // The close button ends the app only in multi-document mode. In
                        // single-document mode its action does nothing.
                        if (SessionFlags.GetMultiDocumentMode()) { CloseForm(closeFormExitCode); return; }
                        return;
                    }
                }
            };
            Message.Alert(text, buttons, (Style)Application.Current.FindResource(Resources.WrapButton));
        }

        public void Error(Exception ex)
        {
            // The exception is logged through App.Logger before the error dialog is shown.
            App.Logger.Error(ex);
            Message.Error(ex, (Style)Application.Current.FindResource(Resources.Width300), (Style)Application.Current.FindResource(Resources.ErrorButton));
        }
    }
}
