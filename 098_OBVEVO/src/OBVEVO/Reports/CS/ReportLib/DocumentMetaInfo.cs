using System.Collections;

namespace OBVEVO.Reports.CS.ReportLib
{
    using log4net;

    /// <summary>
    /// Метаинформация о документе
    /// </summary>
    public class DocumentMetaInfo : IDocumentMetaInfo
    {
        /// <summary>
        /// A single logger is shared by all documents.
        /// </summary>
        protected static ILog _log = LogManager.GetLogger("Document");

        protected internal const string _pfx = "DOC\t\t";

        /// <summary>
        /// Ключ документа
        /// </summary>
        public string Id => _id;

        /// <summary>
        /// Наименование документа
        /// </summary>
        public string Name => _name;

        /// <summary>
        /// Печатный движок документа
        /// </summary>
        public string Engine => _engine;

        /// <summary>
        /// Путь к форме документа
        /// </summary>
        public string Form => _form;

        /// <summary>
        /// Путь к бланку документа
        /// </summary>
        public string Blank => _blank;

        /// <summary>
        /// Список ключей элементов документа.
        /// </summary>
        public ArrayList ElementIdList => _elemIds;

        /// <summary>
        /// These defaults apply to a document that is built without meta info.
        /// </summary>
        protected internal string _id = "generic";
        protected internal string _name = "Новый документ";
        protected internal string _engine = "WORD_XSLT";
        protected internal string _blank = "";
        protected internal string _form = "";
        protected internal string _desc = "";

        /// <summary>
        /// Ids are kept in the order of the form's element file and are not de-duplicated.
        /// </summary>
        protected internal ArrayList _elemIds;

        internal DocumentMetaInfo() 
		{
            _elemIds = new ArrayList();
		}

        /// <summary>
        /// Добавляется элемент в коллекцию ключей
        /// </summary>
        /// <param name="id">ключ</param>
        internal void AddElementId(string id)
        {
            _elemIds.Add(id);
        }
    }
}
