using GARTARO.Domain;
using System;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.DataExchange.Events
{
    /// <summary>
    /// Event data listing the court documents available for download and the folder they are saved
    /// to.
    /// </summary>
    public class ActualDocumentsInfoEventArgs : EventArgs
    {
        /// <summary>
        /// Документы
        /// </summary>
        private IEnumerable<CourtDocInfo> availableDocs;
        /// <summary>
        /// Текущий каталог сохранения файлов
        /// </summary>
        private string saveDirectory;

        /// <summary>
        /// Документы
        /// </summary>
        public IEnumerable<CourtDocInfo> AvailableDocs { get => this.availableDocs; set => this.availableDocs = value; }
        /// <summary>
        /// Текущий каталог сохранения файлов
        /// </summary>
        public string SaveDirectory { get => this.saveDirectory; set => this.saveDirectory = value; }

        /// <summary>
        /// Количество доступных документов
        /// </summary>
        public int DocsCount
        {
            get
            {
                // A null document list counts as zero documents rather than throwing.
                if (AvailableDocs != null)
                    return AvailableDocs.Count();

                return 0;
            }
        }

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="docList">Документы</param>
        /// <param name="saveDir">Текущий каталог сохранения</param>
        public ActualDocumentsInfoEventArgs(IEnumerable<CourtDocInfo> docList, string saveDir)
        {
            // The sequence is kept as given; DocsCount enumerates it on every read.
            AvailableDocs = docList;
            SaveDirectory = saveDir;
        }
    }
}
