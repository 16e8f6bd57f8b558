/*
 * Wraps Lucene documents that describe indexed files and folders, and builds such documents from
 * the file system. SearchResultGroupConverter maps group values to lowercase keys and back.
 * DocumentBase reads the stored group, name and path fields. Its Create method picks FileDocument
 * or FolderDocument by DirectoryIndex.GetIsFile of the group. The static CreateDocument methods
 * build new documents with the group stored as a number and the path stored relative to the root.
 * For files, LoadContent then adds extracted text before the document is written, and IsModify
 * compares stored time and size to decide on reindexing.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Diagnostics;

namespace OBVEVO.Search
{
    public static class SearchResultGroupConverter
    {
        /// <summary>
        /// Перевести из перечисления в строку
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        public static string EnumToString(SearchResultGroup group)
        {
            // Each listed member maps to a fixed lowercase key, and any other value, All included,
            // falls to "all". Finanalyze maps to "finanalize", and StringToEnum expects that same
            // spelling, so the pair round-trips.
            switch (group)
            {
                case SearchResultGroup.Contacts:
                    return "contact";
                case SearchResultGroup.Manager:
                    return "manager";
                case SearchResultGroup.Action:
                    return "action";
                case SearchResultGroup.Procedure:
                    return "procedure";
                case SearchResultGroup.MailIn:
                    return "mailin";
                case SearchResultGroup.MailOut:
                    return "mailout";
                case SearchResultGroup.Item:
                    return "item";
                case SearchResultGroup.DocTemplate:
                    return "doctemplate";
                case SearchResultGroup.Registry:
                    return "registry";
                case SearchResultGroup.CurrRegistry:
                    return "currregistry";
                case SearchResultGroup.Finanalyze:
                    return "finanalize";
                case SearchResultGroup.Agreement:
                    return "agreement";
                case SearchResultGroup.Order:
                    return "order";
                case SearchResultGroup.OtherDoc:
                    return "otherdoc";
                case SearchResultGroup.Account:
                    return "account";
                case SearchResultGroup.Transaction:
                    return "transaction";
                case SearchResultGroup.Transfer:
                    return "transfer";
                case SearchResultGroup.Assembly:
                    return "assembly";
                case SearchResultGroup.Analytics:
                    return "analytics";
                default:
                    return "all";
            }
        }

        /// <summary>
        /// Перевести из строки в перечисление
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static SearchResultGroup StringToEnum(string value)
        {
            // ToLower makes matching case-insensitive, so "MailIn" gives MailIn. An unknown or
            // empty string gives All, while a null value throws NullReferenceException at the
            // ToLower call.
            switch (value.ToLower())
            {
                case "contact":
                    return SearchResultGroup.Contacts;
                case "manager":
                    return SearchResultGroup.Manager;
                case "action":
                    return SearchResultGroup.Action;
                case "procedure":
                    return SearchResultGroup.Procedure;
                case "mailin":
                    return SearchResultGroup.MailIn;
                case "mailout":
                    return SearchResultGroup.MailOut;
                case "item":
                    return SearchResultGroup.Item;
                case "doctemplate":
                    return SearchResultGroup.DocTemplate;
                case "registry":
                    return SearchResultGroup.Registry;
                case "currregistry":
                    return SearchResultGroup.CurrRegistry;
                case "finanalize":
                    return SearchResultGroup.Finanalyze;
                case "agreement":
                    return SearchResultGroup.Agreement;
                case "order":
                    return SearchResultGroup.Order;
                case "otherdoc":
                    return SearchResultGroup.OtherDoc;
                case "account":
                    return SearchResultGroup.Account;
                case "transaction":
                    return SearchResultGroup.Transaction;
                case "transfer":
                    return SearchResultGroup.Transfer;
                case "assembly":
                    return SearchResultGroup.Assembly;
                case "analytics":
                    return SearchResultGroup.Analytics;
                default:
                    return SearchResultGroup.All;
            }
        }
    }

    /// <summary>
    /// Документ (папка или файл)
    /// </summary>
    public abstract class DocumentBase : ISearchResult
    {
        /// <summary>
        /// These field names are shared by the CreateDocument methods that write fields and by the
        /// constructor that reads them. FileIndexer and IndexFile also use PATH to build the Term
        /// for deleting a document by exact path.
        /// </summary>
        internal const string GROUP = "group";
        internal const string NAME = "name";
        internal const string PATH = "path";

        /// <summary>
        /// документ
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Lucene.Net.Documents.Document _document;
        /// <summary>
        /// рейтинг
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float _score;
        /// <summary>
        /// имя
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _name;
        /// <summary>
        /// текущая директория
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _path;
        /// <summary>
        /// текущая директория
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _pathLower;
        /// <summary>
        /// группа
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SearchResultGroup _group;

        /// <summary>
        /// документ
        /// </summary>
        public Lucene.Net.Documents.Document Document
        {
            get { return _document; }
            protected set { _document = value; }
        }
        /// <summary>
        /// рейтинг
        /// </summary>
        public float Score
        {
            get { return _score; }
            protected set { _score = value; }
        }
        /// <summary>
        /// имя
        /// </summary>
        public string Name
        {
            get { return _name; }
            protected set { _name = value; }
        }
        /// <summary>
        /// текущая директория
        /// </summary>
        public string Path
        {
            get { return _path; }
            protected set { _path = value; }
        }
        /// <summary>
        /// текущая директория(в запросе)
        /// </summary>
        public string PathLower
        {
            get { return _pathLower; }
            protected set { _pathLower = value; }
        }
        /// <summary>
        /// тип папки (файл или папка)
        /// </summary>
        public SearchResultGroup Group
        {
            get { return _group; }
            protected set { _group = value; }
        }

        /// <summary>
        /// Создание базового обьекта
        /// </summary>
        /// <param name="document"></param>
        public DocumentBase(Lucene.Net.Documents.Document document)
        {
            // The document is kept whole, so FileDocument.LoadFields and LoadContent can later
            // read from it and add fields to it.
            Document = document;

            // Document.Get yields null for a missing field, and ToString turns that into an empty
            // string, so Name and Path are never null.
            Name = ToString(Document.Get(NAME));
            Path = ToString(Document.Get(PATH));
            // PathLower is the key FileIndexer and IndexDocument use in their hashtables to match
            // indexed entries against paths found on disk.
            PathLower = Path.ToLower();
            // CreateDocument stores the group as its numeric byte value, and Enum.Parse accepts
            // numeric strings, so "3" becomes the member whose value is 3. A document with no
            // group field makes Enum.Parse throw ArgumentNullException.
            Group = (SearchResultGroup)Enum.Parse(typeof(SearchResultGroup), Document.Get(GROUP));
        }

        /// <summary>
        /// Загрузка данных
        /// </summary>
        protected virtual void LoadFields()
        {
        }

        /// <summary>
        /// Преобразование строки в обьект типа <see cref="string"/>
        /// </summary>
        /// <param name="st"></param>
        /// <returns></returns>
        protected string ToString(string st)
        {
            // Null and empty both collapse to String.Empty, so callers never need a null check on
            // the result.
            if (String.IsNullOrEmpty(st))
                return String.Empty;
            return st;
        }

        /// <summary>
        /// Преобразование строки в обьект типа <see cref="int"/>
        /// </summary>
        /// <param name="st"></param>
        /// <returns></returns>
        protected int ToInt(string st)
        {
            // Empty input returns 0 at once, and TryParse leaves i at 0 on failure. So "1024"
            // gives 1024, while "abc" or a number beyond the int range gives 0.
            if (String.IsNullOrEmpty(st))
                return 0;

            int i;
            int.TryParse(st, out i);
            return i;
        }

        /// <summary>
        /// Преобразование строки в обьект типа <see cref="DateTime"/>
        /// </summary>
        /// <param name="st"></param>
        /// <returns></returns>
        protected DateTime ToDate(string st)
        {
            // When TryParse fails it leaves d at default(DateTime), which equals
            // DateTime.MinValue. So empty and unparseable input give the same result. Parsing uses
            // the current culture, as does the ToString that writes the modify field.
            if (String.IsNullOrEmpty(st))
                return DateTime.MinValue;

            DateTime d;
            DateTime.TryParse(st, out d);
            return d;
        }

        /// <summary>
        /// Относительный путь файла(без разднйней папки )
        /// </summary>
        /// <param name="file"></param>
        /// <param name="dir"></param>
        /// <returns></returns>
        public static string GetRelativePath(string file, string dir)
        {
            // Every occurrence of dir is removed, case-sensitively, and then the leading and
            // trailing backslashes are trimmed. For example, file "C:\Root\A\b.txt" with dir
            // "C:\Root" gives "\A\b.txt" and then "A\b.txt".
            return file.Replace(dir, "").Trim('\\');
        }

        /// <summary>
        /// Создание документа
        /// </summary>
        /// <param name="document"></param>
        /// <param name="loadFields"></param>
        /// <param name="score"></param>
        /// <returns></returns>
        public static DocumentBase Create(Lucene.Net.Documents.Document document, bool loadFields, float score = 0)
        {
            // The group is parsed here as well as in the constructor because the subclass must be
            // chosen before any object exists.
            DocumentBase doc;
            SearchResultGroup group = (SearchResultGroup)Enum.Parse(typeof(SearchResultGroup), document.Get(GROUP));
            // Only groups for which GetIsFile is true become FileDocument, and every other group
            // becomes FolderDocument.
            if (DirectoryIndex.GetIsFile(group))
                doc = new FileDocument(document);
            else doc = new FolderDocument(document);

            // Score has a protected setter, so it is assigned here after construction.
            doc.Score = score;
            // LoadFields is virtual and is called only after construction has finished.
            // FileDocument overrides it to read content, modify and size, while FolderDocument
            // keeps the empty base method.
            if (loadFields) doc.LoadFields();
            return doc;
        }
    }

    /// <summary>
    /// Обьект файла
    /// </summary>
    public class FileDocument : DocumentBase
    {
        // Не удается найти указанный файл
        private static string _NO_FILE_ = "0x8004170C";
        /// <summary>
        /// These extra field names exist only on file documents, and modify and size are written
        /// only for extensions that FilterReader.IsRead accepts.
        /// </summary>
        internal const string MODIFY = "modify";
        internal const string SIZE = "size";
        internal const string CONTENT = "content";

        /// <summary>
        /// время изменения
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime _modify;
        /// <summary>
        /// размер
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _size;
        /// <summary>
        /// содержимое
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _content;
        /// <summary>
        /// Set only by the constructor that takes a FileInfo. Documents rebuilt from the index
        /// through Create leave it null, so LoadContent needs one built by CreateDocument.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FileInfo _file;

        /// <summary>
        /// время изменения
        /// </summary>
        public DateTime Modify
        {
            get { return _modify; }
            protected set { _modify = value; }
        }
        /// <summary>
        /// размер
        /// </summary>
        public int Size
        {
            get { return _size; }
            protected set { _size = value; }
        }
        /// <summary>
        /// содержимое
        /// </summary>
        public string Content
        {
            get { return _content; }
            protected set { _content = value; }
        }
        /// <summary>
        /// путь к файлу
        /// </summary>
        public FileInfo File
        {
            get { return _file; }
            protected set { _file = value; }
        }

        /// <summary>
        /// создание обьекта
        /// </summary>
        /// <param name="document"></param>
        public FileDocument(Lucene.Net.Documents.Document document)
            : base(document)
        {
        }

        /// <summary>
        /// создние обьекта
        /// </summary>
        /// <param name="document"></param>
        /// <param name="file"></param>
        public FileDocument(Lucene.Net.Documents.Document document, FileInfo file)
            : this(document)
        {
            // This constructor runs LoadFields on the freshly built document. At that point
            // content is still absent, so Content is empty, and Modify and Size come from the new
            // fields or stay MinValue and 0 when those fields were skipped.
            File = file;
            LoadFields();
        }

        /// <summary>
        /// загрузка данных
        /// </summary>
        protected override void LoadFields()
        {
            // The field values are read as strings and converted with the null-tolerant helpers,
            // so missing fields become "", DateTime.MinValue and 0.
            Content = ToString(Document.Get(CONTENT));
            Modify = ToDate(Document.Get(MODIFY));
            Size = ToInt(Document.Get(SIZE));
        }

        /// <summary>
        /// Проверка файла на обновление в индексе
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        public bool IsModify(FileDocument doc)
        {
            // The method is called on the indexed copy with the document just built from disk, and
            // a difference in either value means reindexing. If both sides lack the modify and
            // size fields, both hold MinValue and 0, so the result is false.
            if (Modify != doc.Modify)
                return true;
            if (Size != doc.Size)
                return true;
            return false;
        }

        /// <summary>
        /// Создание документа
        /// </summary>
        /// <param name="dirRoot"></param>
        /// <param name="f"></param>
        /// <returns></returns>
        public static FileDocument CreateDocument(DirectoryIndex dirRoot, FileInfo f)
        {
            // A new document is built from the file system rather than read from the index.
            var doc = new Lucene.Net.Documents.Document();
            // The group is written as its byte value, for example "3", which the Enum.Parse calls
            // in DocumentBase read back. NOT_ANALYZED keeps it as one exact token.
            doc.Add(new Lucene.Net.Documents.Field(GROUP, ((byte)dirRoot.Group).ToString(), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));
            // The name is ANALYZED so that its words can be searched with the shared analyzer.
            doc.Add(new Lucene.Net.Documents.Field(NAME, f.Name, Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.ANALYZED));
            // The path is relative to the root's full name and NOT_ANALYZED, so a Term on PATH
            // matches it exactly when an entry is deleted for reindexing.
            doc.Add(new Lucene.Net.Documents.Field(PATH, GetRelativePath(f.FullName, dirRoot.Info.FullName), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));

            // Time and size are written only for readable extensions. For other files IsModify
            // then compares MinValue and 0 on both sides and never reports a change.
            if (FilterReader.IsRead(f.Extension))
            {
                // The UTC last-write time is formatted with the current culture, and ToDate parses
                // it back with that same culture.
                doc.Add(new Lucene.Net.Documents.Field(MODIFY, f.LastWriteTimeUtc.ToString(), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));
                doc.Add(new Lucene.Net.Documents.Field(SIZE, f.Length.ToString(), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));
            }
            return new FileDocument(doc, f);
        }

        /// <summary>
        /// загрузка сожержимого файла
        /// </summary>
        /// <param name="doc"></param>
        public static void LoadContent(FileDocument doc)
        {
            try
            {
                // This stays empty when neither reader branch applies, and an empty content field
                // is still added.
                string content = string.Empty;

                // Names containing "~$" followed by a doc or docx suffix skip extraction. Throwing
                // the marker string lands in the outer catch, which swallows it, so no content
                // field is added.
                if (Regex.IsMatch(doc.File.Name, @"\~\$.+.docx?", RegexOptions.IgnoreCase))
                    throw new Exception(_NO_FILE_);

                // The same skip applies to xls and xlsx names of the same shape.
                if (Regex.IsMatch(doc.File.Name, @"\~\$.+.xlsx?", RegexOptions.IgnoreCase))
                    throw new Exception(_NO_FILE_);

                try
                {
                    // Extensions that IsReadDoc accepts go through FilterReader with the file's
                    // own extension, and the reader is disposed by using.
                    if (FilterReader.IsReadDoc(doc.File.Extension))
                    {
                        using (var reader = new FilterReader(doc.File.FullName, doc.File.Extension))
                        {
                            content = reader.ReadToEnd();
                        }
                    }
                    else if (FilterReader.IsReadTxt(doc.File.Extension))
                    {
                        // Plain-text extensions are read with Encoding.Default, the system's
                        // default encoding.
                        using (var sr = new StreamReader(doc.File.FullName, System.Text.Encoding.Default))
                        {
                            content = sr.ReadToEnd();
                        }
                    }
                }

                catch (Exception exee)
                {
                    // A failed read is retried only for extensions containing "doc", by opening
                    // the same file through FilterReader as ".html". Any other failure is rethrown
                    // unchanged.
                    if (doc.File.Extension.Contains("doc"))
                    {
                        using (var reader = new FilterReader(doc.File.FullName, ".html"))
                        {
                            content = reader.ReadToEnd();
                        }
                    }
                    else throw exee;
                }

                // The content field is both stored and ANALYZED, so it can be searched and also
                // read back by LoadFields.
                doc.Document.Add(new Lucene.Net.Documents.Field(CONTENT, content, Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.ANALYZED));
            }
            catch (Exception e)
            {
                // Only exceptions whose message holds the marker are swallowed, and all others
                // propagate. In that case IndexFile.AddIndex never reaches AddDocument, and
                // IndexDocument.Index catches the error.
                if (!e.Message.Contains(_NO_FILE_)) throw e;
            }
        }
    }


    /// <summary>
    /// Обьект папки
    /// </summary>
    public class FolderDocument : DocumentBase
    {
        /// <summary>
        /// путь
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DirectoryInfo _folder;

        /// <summary>
        /// путь
        /// </summary>
        public DirectoryInfo Folder
        {
            // Set only by the constructor that takes a DirectoryInfo. Folders rebuilt through
            // Create leave it null.
            get { return _folder; }
            protected set { _folder = value; }
        }

        /// <summary>
        /// Создание обьекта
        /// </summary>
        /// <param name="document"></param>
        public FolderDocument(Lucene.Net.Documents.Document document)
            : base(document)
        {
        }

        /// <summary>
        /// Создание обьекта
        /// </summary>
        /// <param name="document"></param>
        /// <param name="folder"></param>
        public FolderDocument(Lucene.Net.Documents.Document document, DirectoryInfo folder)
            : this(document)
        {
            // No LoadFields call is needed here, because folder documents carry no fields beyond
            // those the base constructor already read.
            Folder = folder;
        }

        /// <summary>
        /// Создание документа
        /// </summary>
        /// <param name="dirRoot"></param>
        /// <param name="f"></param>
        /// <returns></returns>
        public static FolderDocument CreateDocument(DirectoryIndex dirRoot, DirectoryInfo f)
        {
            // A folder document gets the same three fields as a file but no time, size or content.
            // It therefore cannot be detected as changed, and IndexFolder only adds it when it is
            // new.
            var doc = new Lucene.Net.Documents.Document();
            doc.Add(new Lucene.Net.Documents.Field(GROUP, ((byte)dirRoot.Group).ToString(), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));
            doc.Add(new Lucene.Net.Documents.Field(NAME, f.Name, Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.ANALYZED));
            doc.Add(new Lucene.Net.Documents.Field(PATH, GetRelativePath(f.FullName, dirRoot.Info.FullName), Lucene.Net.Documents.Field.Store.YES, Lucene.Net.Documents.Field.Index.NOT_ANALYZED));

            // The path is computed with the same relative rule as for files, so folder and file
            // entries share one key space on PATH.
            return new FolderDocument(doc, f);
        }
    }
}
