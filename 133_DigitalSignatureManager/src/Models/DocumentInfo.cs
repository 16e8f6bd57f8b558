/*
 * Holds a document's folder, file name and signature file name as bindable properties whose
 * setters raise PropertyChanged.
 */
using DigitalSignatureManager.ViewModels;
using System.IO;
using System.Security.Cryptography.X509Certificates;

namespace DigitalSignatureManager.Models
{
    public class DocumentInfo : BaseNotifyPropertyChanged
    {
        private const string _signatureSFX = ".sig";
        private string _folderPath;
        public string FolderPath
        {
            get => _folderPath;
            set
            {
                _folderPath = value;
                OnPropertyChanged(nameof(FolderPath));
            }
        }

        private string _docName;
        public string DocName
        {
            get => _docName;
            set
            {
                _docName = value;
                OnPropertyChanged(nameof(DocName));
            }
        }

        private string _sigName;
        public string SigName
        {
            get => _sigName;
            set
            {
                _sigName = value;
                OnPropertyChanged(nameof(SigName));
            }
        }

        /// <summary>
        /// Leaves all three names null until they are set.
        /// </summary>
        public DocumentInfo() { }
        /// <summary>
        /// Fills the backing fields directly, so no change notifications fire during construction;
        /// a null file throws NullReferenceException. The signature name appends .sig to the full
        /// name, so report.pdf gives report.pdf.sig.
        /// </summary>
        public DocumentInfo(FileInfo file)
        {
            _folderPath = file.DirectoryName;
            _docName = file.Name;
            _sigName = file.Name + _signatureSFX;
        }
    }
}
