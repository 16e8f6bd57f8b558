/*
 * Holds the process-wide registry of document types and their metadata. LoadDocumentMetainfo first
 * reads meta-inf.xml from the template directory, expanding XInclude directives. Each document
 * entry becomes a DocumentMetaInfo and registers the generic Document type under its id. Each
 * document's element ids are then read from the XML file that sits beside its form. Produce
 * creates documents by id, and the id-and-context overload lets a Document copy its metadata back
 * from this factory. GetDocumentElementKeys also scans Word or Excel templates for field names
 * through the editor classes.
 */
#region Using

using System;
using System.IO;
using System.Collections;
using log4net;

using System.Xml;
using Mvp.Xml.XInclude;

#endregion

namespace GALRIRIX.ReportLib
{
    public sealed class DocumentFactory : IDocumentFactory
    {
// private const
        private const string _metaFname = "meta-inf.xml";
        private static readonly ILog Log = LogManager.GetLogger("DocFactory");

// public static
        public readonly static DocumentFactory TheInstance = new DocumentFactory();

// private:
        private Hashtable _documents;
        
        /// <summary>
        /// _idLst keeps document ids in load order, and _metaInfoLst maps each id to its
        /// DocumentMetaInfo; AddMetaInfo fills both.
        /// </summary>
        private ArrayList _idLst;

        private Hashtable _metaInfoLst;

// public methods:

        public void Reset()
        {
            // Replaces all three tables with empty ones, dropping registered types and loaded
            // metadata. LoadDocumentMetainfo must run again before documents can be produced by
            // id.
            _documents = new Hashtable();
            _idLst = new ArrayList();
            _metaInfoLst = new Hashtable();
        }

        private DocumentFactory()
        {
            Reset();
        }

        public void Register(string key, Type documentType)
        {
            // A later registration under the same key replaces the earlier type.
            _documents[key] = documentType;
        }

        public IDocument Produce(string key)
        {
            Type docType = (Type) _documents[key];
            _CheckType(docType, key);

            // The registered type needs a public parameterless constructor.
            return (IDocument) Activator.CreateInstance(docType);
        }

        public IDocument Produce(string key, object context)
        {
            Type docType = (Type) _documents[key];
            _CheckType(docType, key);

            // The arguments (key, context) match Document(string id, object context), so the new
            // document reads its metadata back under the same key.
            return (IDocument) Activator.CreateInstance(docType, new object[] {key, context});
        }

        private void _CheckType(Type docType, string key)
        {
            // An unregistered key gives null from the Hashtable; it is logged and then reported as
            // an ApplicationException.
            if (docType == null)
            {
                Config.Log.ErrorFormat("Request for non existing document '{0}'" ,key);
                throw new ApplicationException( string.Format("Document '{0}' not registered in factory", key));
            }
        }

        public void LoadDocumentMetainfo()
        {
            // The list must be loaded first, because LoadDocMetainfo looks up the metadata that
            // LoadDocumentList added.
            LoadDocumentList();

            foreach (string str in DocumentIdList)
            {
                LoadDocMetainfo(str);
            }        
        }

        internal void LoadDocumentList()
        {		
            Log.Debug("loading document list ...");

            string fname = Path.Combine(Config.TheInstance.TplDir, _metaFname);

            if (!File.Exists(fname))
            {
                throw new NotFoundDocumentListException(
                    string.Format("Document list not found: file '{0}' don't exist", fname)
                    );
            }

			// XIncludingReader expands XInclude directives, so meta-inf.xml may pull in document
			// entries from other files before they are scanned.
			XmlReader reader = new XIncludingReader( new XmlTextReader(fname));

			XmlDocument dom = new XmlDocument();
			dom.Load(reader);

			foreach (XmlElement docElem in dom.GetElementsByTagName("document"))
			{
                DocumentMetaInfo meta = new DocumentMetaInfo();
				meta._id = docElem.GetAttribute("id");
				meta._name = docElem.GetAttribute("name");
				// Only form, blank and engine child nodes are read, with form and blank resolved
				// against TplDir; other children are ignored.
				foreach (XmlNode node in docElem.ChildNodes)
				{
					string val = node.InnerText.Trim();
					switch (node.Name)
					{
						case "form":
							meta._form = Path.Combine(Config.TheInstance.TplDir, val);
							break;
						case "blank":
							meta._blank = Path.Combine(Config.TheInstance.TplDir, val);
							break;
						case "engine":
							meta._engine = val;
							break;
					}
				}
                AddMetaInfo(meta);

                // Every listed document is produced by the generic Document class.
                TheInstance.Register(meta._id, typeof (Document));

			}
        }

        internal void LoadDocMetainfo(string documentId)
        {				
            // A document without a form gets no element ids. Otherwise the ids from the form's
            // companion XML file are appended to its metadata.
            DocumentMetaInfo meta = GetMetaInfo(documentId);
            
            /// открываем файл с информацией о документе 
            if (meta.Form != null && meta.Form.Length > 0)
            foreach (string elemId in GetDocumentElementKeys(documentId, meta.Form))
            {
                meta.AddElementId(elemId);
            }
        }

        public static ArrayList GetDocumentElementKeys(string documentId, string form)
        {
            ArrayList ret = new ArrayList();

            XmlDocument dom = new XmlDocument();
            // With no resolver, external DTDs or entities referenced by the element file are not
            // fetched.
            dom.XmlResolver = null;

            //           документ.xsl  -> документ.xml
            string fname = Path.Combine(Path.GetDirectoryName(form), Path.GetFileNameWithoutExtension(form) + ".xml");

            Log.DebugFormat("document_id = '{0}'; elements file name = {1}; exists = {2}", documentId, fname, File.Exists(fname));

            // A missing companion file is not an error and yields an empty list.
            if (File.Exists(fname))
            {
                dom.Load(fname);

                foreach (XmlElement element in dom.GetElementsByTagName("element"))
                {
                    // Ids are lower-cased, which matches ElementFactory lower-casing keys on
                    // Register and Produce.
                    string id = element.GetAttribute("id").ToLower();
                    ret.Add(id);
                    Log.DebugFormat("    * element id = '{0}'", id);
                }
            }
            return ret;
        }

        public static ArrayList GetDocumentElementKeys(IDocument doc)
        {
            return GetDocumentElementKeys(doc, null);
        }
        
        public static ArrayList GetDocumentElementKeys(IDocument doc, ArrayList fields)
        {
            Log.Debug("Scanning document for elements...");
            ArrayList elemNames = new ArrayList();
            // Word documents are scanned in both Form and Blank. The first pass fills elemNames
            // with the flag false; if fields is given, a second pass fills fields with the flag
            // true.
            if (doc.Engine == "WORD_DOC")
            {
                MSWordEditor editor = new MSWordEditor();
                try
                {
                    editor.ScanFields(doc.Form, elemNames, false);
                    editor.ScanFields(doc.Blank, elemNames, false);

                    if (fields != null)
                    {
                        editor.ScanFields(doc.Form, fields, true);
                        editor.ScanFields(doc.Blank, fields, true);
                    }
                }
                catch (Exception e)
                {
                    throw new ApplicationException("Не удалось получить параметры документа.", e);
                }
                finally
                {
                    // Quit runs in finally, so the editor is closed even when scanning fails.
                    // Failures are rethrown wrapped, with the original as the inner exception.
                    editor.Quit();
                }
                
                return elemNames;
            }
            
            if (doc.Engine == "EXCEL_XLS")
            {
                MSExcelEditor editor = new MSExcelEditor();
                try
                {
                    // For Excel only Blank is scanned. The flag false collects the part of each
                    // name after the application prefix, and true collects full defined names.
                    editor.ScanCells(doc.Blank, elemNames, false);

                    if (fields != null)
                    {
                        editor.ScanCells(doc.Blank, fields, true);
                    }
                }
                catch (Exception e)
                {
                    throw new ApplicationException("Не удалось получить параметры документа.", e);
                }
                finally
                {
                    editor.Quit();
                }


                return elemNames;
            }

            // Engines other than WORD_DOC and EXCEL_XLS give null, not an empty list.
            return null;
        }
        
        public void AddMetaInfo(DocumentMetaInfo meta)
        {
            // Ids must be unique, because Hashtable.Add throws ArgumentException for a duplicate
            // key.
            _idLst.Add(meta._id);

			_metaInfoLst.Add(meta._id, meta);
        }

        public DocumentMetaInfo GetMetaInfo(string documentId)
        {
            // Returns null for an unknown id.
            return (DocumentMetaInfo) _metaInfoLst[documentId];
        }
        
        public ArrayList DocumentIdList { get { return _idLst; } }
    }

    public class NotFoundDocumentListException: ApplicationException
    {
        public NotFoundDocumentListException(string message):base(message)
        {}
    }
}
