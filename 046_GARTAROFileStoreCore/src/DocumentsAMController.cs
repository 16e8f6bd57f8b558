/*
 * Routes document actions to an injected bridge, which does the actual work, while this controller
 * holds only the bridge and a documents cache. Delete and save pass that cache along with the
 * document and an optional owner form, so the bridge receives whichever cache is current at call
 * time.
 */
using GARTARO.FileStore.Core.Interfaces;
using OBVEVO.Domain.Manager;
using OBVEVO.Domain.Properties;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core
{
    public class DocumentsAMController: IDocumentsAMController
    {
        readonly IDocumentsAMBridge _bridge;
        /// <summary>
        /// Can be replaced through ManagerDocumentsCache after construction; later delete and save
        /// calls then use the new instance.
        /// </summary>
        private ManagerDocuments _managerDocumentsCache;
        public ManagerDocuments ManagerDocumentsCache
        {
            get => _managerDocumentsCache;
            set => _managerDocumentsCache = value;
        }
        
        public DocumentsAMController(IDocumentsAMBridge bridge, ManagerDocuments managerDocumentsCache)
        {
            _bridge = bridge;
            _managerDocumentsCache = managerDocumentsCache;
        }


        public void DeleteDocument(ManagerDocument document, Form owner = null) =>
            _bridge.DeleteDocument(document, _managerDocumentsCache, owner);

        public void OpenFolder()
        {
            _bridge.OpenFolder(null);
        }

        public bool SaveDocument(ManagerDocument document, Form owner = null)
        {
            return _bridge.SaveDocument(document, _managerDocumentsCache, owner, true, null);
        }

        public string SelectDocument() => _bridge.SelectDocument();

        /// <summary>
        /// Passes this controller to the bridge, giving the dialog a way back to these operations.
        /// </summary>
        public string ShowAddDocumentDialog(Form owner = null) => _bridge.ShowAddDocumentDialog(this as  IDocumentsAMController,owner);

        public bool ShowYesNo(string message, Form owner = null) => _bridge.ShowYesNo(message,owner);
    }
}
